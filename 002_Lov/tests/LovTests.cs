/*
 * Drives NBt, NTb and NCMB on a shown form against a MySQL database that is reseeded before every
 * test. The constructor wires one button to code, name and next boxes, and records each event the
 * button raises in raised. Dialog answers the modal list from a timer while the click that opened
 * it is still blocked. Call and Press invoke protected key handlers by reflection. Tests run one
 * at a time because they share PublicMod's static values and one database.
 */
using Lov;
using Microsoft.VisualBasic.CompilerServices;
using MySqlConnector;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// Runs the controls on a shown form against the database named by LOV_TEST_CS, with Lov.sql loaded.
public class LovTests : IDisposable
{
	/// <summary>
	/// Shown in the constructor so that focus can move between its controls.
	/// </summary>
	private readonly Form host = new Form { StartPosition = FormStartPosition.CenterScreen };
	private readonly NTb code = new NTb();
	private readonly NTb name = new NTb();
	private readonly NTb next = new NTb();
	private readonly NBt button = new NBt();
	/// <summary>
	/// Each event the button raises, in the order raised, for tests to compare whole.
	/// </summary>
	private readonly List<string> raised = new List<string>();

	public LovTests()
	{
		PublicMod.Cs = Environment.GetEnvironmentVariable("LOV_TEST_CS");
		using (MySqlConnection con = new MySqlConnection(PublicMod.Cs))
		{
			con.Open();
			// Every row is removed first, so each test starts from the same seed rows below.
			foreach (string table in new[] { "common", "def_date", "company", "users", "btype" })
				new MySqlCommand("delete from " + table, con).ExecuteNonQuery();
			// Values are positional and must follow each table's column order.
			Insert(con, "company", "C1", "한국상사");
			Insert(con, "company", "C2", "Acme");
			Insert(con, "company", "C3", "Beta");
			Insert(con, "users", "C1", "u1", "김철수");
			Insert(con, "users", "C1", "u2", "이영희");
			Insert(con, "users", "C2", "u3", "John");
			Insert(con, "common", "G1", "A", "사과", "U1");
			Insert(con, "common", "G1", "B", "배", "U2");
			Insert(con, "common", "G2", "C", "감", "U1");
			// G1 holds a single def_date row, which is why L1 picks row 0 for that kind.
			Insert(con, "def_date", "G1", new DateTime(2026, 3, 1), "삼일절", "");
			Insert(con, "def_date", "G2", new DateTime(2026, 1, 1), "신정", "");
			Insert(con, "btype", "J1", "매입", "K1");
			Insert(con, "btype", "J2", "매출", "K2");
		}
		button.LovClass = new ModLov();
		button.Lov_CodeItem = code;
		button.Lov_DspItem = name;
		button.Lov_NExtItem = next;
		code.Lov_Button = button;
		button.LovSelected += row => raised.Add("selected " + Conversions.ToString(row[0]));
		button.LovNextItem += control => raised.Add(control == next ? "next" : "other");
		button.LovCancel += () => raised.Add("cancel");
		host.Controls.AddRange(new Control[] { code, name, button, next });
		host.Show();
	}

	public void Dispose()
	{
		host.Dispose();
	}

	private static void Insert(MySqlConnection con, string table, params object[] values)
	{
		// The three values for users give insert into users values (@p0, @p1, @p2).
		MySqlCommand cmd = new MySqlCommand("insert into " + table + " values (" + string.Join(", ", values.Select((v, i) => "@p" + i)) + ")", con);
		for (int i = 0; i < values.Length; i++)
			cmd.Parameters.AddWithValue("@p" + i, values[i]);
		cmd.ExecuteNonQuery();
	}

	// Runs the action; the dialog that it opens is read (its title, then the rows of its list) and
	// answered with Enter on row `pick`, or with Esc when pick is -1; a message is closed.
	private List<string> Dialog(Action action, int pick = 0)
	{
		List<string> seen = new List<string>();
		Timer timer = new Timer { Interval = 100 };
		// A modal dialog runs its own message loop, so this tick fires while action has not yet
		// returned.
		timer.Tick += (sender, e) =>
		{
			// The newest open form other than the host is taken to be the dialog.
			Form dialog = Application.OpenForms.Cast<Form>().LastOrDefault(f => f != host);
			if (dialog == null)
				return;
			// Stopping first means each call answers a single dialog.
			timer.Stop();
			seen.Add(dialog.Text);
			DataGridView grid = dialog.Controls.OfType<DataGridView>().FirstOrDefault();
			// A dialog without a grid is the message. Only its title is recorded before it is
			// closed.
			if (grid == null)
			{
				dialog.Close();
				return;
			}
			foreach (DataGridViewRow row in grid.Rows)
				seen.Add(row.Cells[0].Value + " " + row.Cells[1].Value);
			if (pick >= 0)
				grid.CurrentCell = grid.Rows[pick].Cells[0];
			// Enter or Esc then closes the dialog through LovForm's own key handling.
			Call(dialog, "ProcessCmdKey", new Message(), pick >= 0 ? Keys.Enter : Keys.Escape);
		};
		timer.Start();
		action();
		// The timer is disposed only after action returns, that is, after the dialog has closed.
		timer.Dispose();
		return seen;
	}

	private List<string> Click(ModLov.E_LovList type, int pick = 0, params string[] lovParams)
	{
		button.Lov_Type = type;
		button.Lov_Params = lovParams;
		return Dialog(button.PerformClick, pick);
	}

	// A key reaches a control through these protected methods; the test calls them as the keyboard would.
	private static void Call(Control control, string method, params object[] args)
	{
		// GetMethod also finds protected methods inherited from Control, such as OnKeyDown.
		control.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control, args);
	}

	private static void Press(Control control, Keys key)
	{
		// Focus is given first, as a real key press would, so that focus checks afterwards start
		// from this control.
		control.Focus();
		Call(control, "OnKeyDown", new KeyEventArgs(key));
	}

	[Fact]
	public void L1_EachListKindFillsTheItemsRaisesLovSelectedAndMovesOn()
	{
		PublicMod.Cid = "C1";
		var cases = new[]
		{
			Tuple.Create(ModLov.E_LovList.company, new string[0], "C2", "Acme"),
			Tuple.Create(ModLov.E_LovList.username, new string[0], "u2", "이영희"),
			Tuple.Create(ModLov.E_LovList.Common, new[] { "G1" }, "B", "배"),
			Tuple.Create(ModLov.E_LovList.def_date, new[] { "G1" }, Conversions.ToString(new DateTime(2026, 3, 1)), "삼일절"),
			Tuple.Create(ModLov.E_LovList.custom, new[] { "select jid, name", "from btype" }, "J2", "매출"),
			Tuple.Create(ModLov.E_LovList.사용자btype, new string[0], "J2", "매출"),
		};
		foreach (var c in cases)
		{
			raised.Clear();
			// Row 1 of a two-row list picks its second value, for example u2 among C1's users u1
			// and u2.
			Click(c.Item1, c.Item1 == ModLov.E_LovList.def_date ? 0 : 1, c.Item2);
			Assert.Equal(c.Item3 + " " + c.Item4, code.Text + " " + name.Text);
			// A pick both raises LovSelected with the code and moves on to next.
			Assert.Equal(new[] { "selected " + code.Text, "next" }, raised);
		}
	}

	[Fact]
	public void L1_CancellingRaisesLovCancelAndKeepsTheItems()
	{
		code.Text = "kept";
		// -1 answers with Esc.
		Click(ModLov.E_LovList.company, -1);
		Assert.Equal("kept", code.Text);
		Assert.Equal(new[] { "cancel" }, raised);
	}

	[Fact]
	public void L1_WithoutLovClassAMessageSaysSo()
	{
		button.LovClass = null;
		// Only the message's title is seen, and no event is raised, so no list opened.
		Assert.Equal(new[] { "확인" }, Click(ModLov.E_LovList.company));
		Assert.Empty(raised);
	}

	[Fact]
	public void L1_F5OrEnterOnAnEmptyCodeOpensTheList()
	{
		button.Lov_Type = ModLov.E_LovList.company;
		Dialog(() => Press(code, Keys.F5));
		Assert.Equal("C1", code.Text);
		code.Text = "";
		// Row 2 of the three company rows gives C3.
		Dialog(() => Press(code, Keys.Enter), 2);
		Assert.Equal("C3", code.Text);
	}

	[Fact]
	public void ListsAreNarrowedAndSortedAsTheButtonSays()
	{
		PublicMod.Cid = "C2";
		// Only users of the current company C2 are listed.
		Assert.Equal(new[] { "LOV", "u3 John" }, Click(ModLov.E_LovList.username, -1));

		button.Lov_Type = ModLov.E_LovList.company;
		button.Lov_Where = "cid <> 'C1'";
		button.Lov_order = "name desc";
		// Excluding C1 and sorting by name in descending order gives Beta before Acme.
		Assert.Equal(new[] { "LOV", "C3 Beta", "C2 Acme" }, Dialog(button.PerformClick, -1));

		button.Lov_LikeSearch = true;
		name.Text = "cm";
		// The name box text cm matches only Acme.
		Assert.Equal(new[] { "LOV", "C2 Acme" }, Dialog(button.PerformClick, -1));
		button.Lov_LikeSearch = false;

		button.Lov_UpperLovButton = new TextBox { Text = "U1" };
		// Group G1 together with upper code U1 leaves A, because B has upper code U2.
		Assert.Equal(new[] { "LOV", "A 사과" }, Click(ModLov.E_LovList.Common, -1, "G1"));

		button.Lov_BuyKid = new TextBox { Text = "K2" };
		Assert.Equal(new[] { "LOV", "J2 매출" }, Click(ModLov.E_LovList.사용자btype, -1));
		button.Lov_Where = "jid = 'J1'";
		// The extra clause on top of K2 leaves no rows, so only the title is seen.
		Assert.Equal(new[] { "LOV" }, Dialog(button.PerformClick, -1));
	}

	[Fact]
	public void L2_EnterCompletesTheTypedValueAndMovesOnUnlessTheHandlerObjects()
	{
		NTb box = new NTb { Lov_NExtItem = next };
		host.Controls.Add(box);
		bool err = false;
		// The handler's flag controls focus: when it is set, focus stays on the box.
		box.Key_Next_Item += (ref bool e) => e = err;

		box.Lov_DataType = NTb.E_DataType.날짜M;
		box.Text = "1216";
		Press(box, Keys.Enter);
		// Four digits give month and day in the current year.
		Assert.Equal(DateTime.Today.Year + "-12-16", box.Text);
		Assert.True(next.Focused);

		box.Lov_DataType = NTb.E_DataType.날짜O;
		box.Text = "261216";
		err = true;
		Press(box, Keys.Enter);
		// With err set, the value is still completed, but focus does not move to next.
		Assert.Equal("2026/12/16", box.Text);
		Assert.True(box.Focused);

		box.Lov_DataType = NTb.E_DataType.숫자;
		box.FormMask = "N2";
		box.Text = "1234";
		Assert.Equal("1,234.00", box.Text);
		box.Text = "x";
		// Text that is not a number shows as zero in the mask.
		Assert.Equal("0.00", box.Text);
	}

	[Fact]
	public void L3_NCMBCarriesItsSecondBoundValue()
	{
		DataTable units = new DataTable();
		units.Columns.Add("code");
		units.Columns.Add("rate", typeof(int));
		units.Rows.Add("EA", 1);
		units.Rows.Add("BOX", 12);
		BindingSource source = new BindingSource { DataSource = units };
		NCMB combo = new NCMB { DataSource = source, DisplayMember = "code" };
		combo.DataBindings.Add("DataValue1", source, "rate");
		host.Controls.Add(combo);
		combo.SelectedIndex = 1;
		// Selecting the second row brings its rate of 12 through the DataValue1 binding.
		Assert.Equal(12, combo.DataValue1);
	}
}
