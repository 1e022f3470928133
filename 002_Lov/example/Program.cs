using Lov;
using System;
using System.Data;
using System.Windows.Forms;

// A form with a company and a user picked from the database given as the first argument, a
// date, a number and a combo box that carries a second value.
static class Program
{
	[STAThread]
	static void Main(string[] args)
	{
		PublicMod.Cs = args[0];
		Form form = new Form { Text = "Lov example", Width = 560, Height = 260 };
		NBt company = Row(form, "Company", 10, ModLov.E_LovList.company);
		NBt user = Row(form, "User", 40, ModLov.E_LovList.username);
		company.Lov_NExtItem = user.Lov_CodeItem;
		company.LovSelected += row => PublicMod.Cid = Convert.ToString(row[0]);

		NTb date = new NTb { Left = 90, Top = 70, Lov_DataType = NTb.E_DataType.날짜M };
		NTb number = new NTb { Left = 90, Top = 100, Lov_DataType = NTb.E_DataType.숫자 };
		form.Controls.Add(new Label { Text = "Date", Left = 10, Top = 72, Width = 80 });
		form.Controls.Add(new Label { Text = "Number", Left = 10, Top = 102, Width = 80 });
		form.Controls.Add(date);
		form.Controls.Add(number);

		DataTable units = new DataTable();
		units.Columns.Add("code");
		units.Columns.Add("name");
		units.Columns.Add("rate", typeof(int));
		units.Rows.Add("EA", "each", 1);
		units.Rows.Add("BOX", "box", 12);
		BindingSource source = new BindingSource { DataSource = units };
		NCMB unit = new NCMB { Left = 90, Top = 130, DataSource = source, DisplayMember = "name", ValueMember = "code" };
		unit.DataBindings.Add("DataValue1", source, "rate");
		Label rate = new Label { Left = 240, Top = 132, Width = 200 };
		unit.SelectedIndexChanged += (sender, e) => rate.Text = "rate " + unit.DataValue1;
		form.Controls.Add(new Label { Text = "Unit", Left = 10, Top = 132, Width = 80 });
		form.Controls.Add(unit);
		form.Controls.Add(rate);
		Application.Run(form);
	}

	// A label, a code box, a name box and the button that fills them from the list of the given kind.
	static NBt Row(Form form, string caption, int top, ModLov.E_LovList type)
	{
		NTb code = new NTb { Left = 90, Top = top, Width = 100 };
		NTb name = new NTb { Left = 200, Top = top, Width = 200 };
		NBt button = new NBt { Left = 410, Top = top - 1, Width = 60, Text = "...", LovClass = new ModLov(), Lov_Type = type, Lov_CodeItem = code, Lov_DspItem = name, Lov_LikeSearch = true };
		code.Lov_Button = button;
		name.Lov_Button = button;
		form.Controls.Add(new Label { Text = caption, Left = 10, Top = top + 2, Width = 80 });
		form.Controls.AddRange(new Control[] { code, name, button });
		return button;
	}
}
