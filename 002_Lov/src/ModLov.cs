/*
 * Builds a select for one list kind, narrows and sorts it, fills a table from the database at
 * PublicMod.Cs and shows it in a modal grid. Each public method sets the table and its two leading
 * columns, then hands off to Pick, which returns the chosen row view or null.
 */
using MySqlConnector;
using System.Data;
using System.Windows.Forms;

namespace Lov
{
	// The lists of values that NBt opens. Each reads its rows from the database at PublicMod.Cs,
	// key column first and display column second, shows them in a list and returns the row that
	// the user picks, or null when the user cancels.
	public class ModLov
	{
		public enum E_LovList
		{
			사용자btype,
			Common,
			def_date,
			company,
			custom,
			username
		}

		public DataRowView Common(string group, string search, string order, string where, string upper)
		{
			// An empty upper code drops the upcode filter. @upper is bound either way.
			return Pick("select code, name from common where grp = @group" + (upper == "" ? "" : " and upcode = @upper"),
				search, order, where, new MySqlParameter("@group", group), new MySqlParameter("@upper", upper));
		}

		public DataRowView Def_Date(string group, string search, string order, string where, string upper)
		{
			return Pick("select pdate, name from def_date where grp = @group" + (upper == "" ? "" : " and upcode = @upper"),
				search, order, where, new MySqlParameter("@group", group), new MySqlParameter("@upper", upper));
		}

		// NBt passes no upper code to company and Custom.
		public DataRowView company(string search, string order, string where, string upper)
		{
			// where 1 = 1 lets Pick add each of its clauses with a leading and.
			return Pick("select cid, name from company where 1 = 1", search, order, where);
		}

		public DataRowView Custom(string select, string order, string where, string upper)
		{
			// The given select becomes a derived table named lov, so the added clauses apply to
			// its columns. The search is passed empty, so no name filter is added.
			return Pick("select * from (" + select + ") lov where 1 = 1", "", order, where);
		}

		public DataRowView UserName(string cid, string search, string order, string where)
		{
			return Pick("select uid, name from users where cid = @cid", search, order, where, new MySqlParameter("@cid", cid));
		}

		public DataRowView 사용자btype(string search, string order, string where)
		{
			return Pick("select jid, name from btype where 1 = 1", search, order, where);
		}

		private DataRowView Pick(string sql, string search, string order, string where, params MySqlParameter[] args)
		{
			// For example, search cm, where cid <> 'C1' and order name desc on company give select
			// cid, name from company where 1 = 1 and name like @search and (cid <> 'C1') order by
			// name desc, with @search bound to %cm%.
			if (!string.IsNullOrEmpty(search))
				sql += " and name like @search";
			// The parentheses keep an or inside the caller's clause from breaking the and chain.
			if (!string.IsNullOrEmpty(where))
				sql += " and (" + where + ")";
			if (!string.IsNullOrEmpty(order))
				sql += " order by " + order;

			DataTable table = new DataTable();
			using (MySqlDataAdapter adapter = new MySqlDataAdapter(sql, PublicMod.Cs))
			{
				adapter.SelectCommand.Parameters.AddRange(args);
				adapter.SelectCommand.Parameters.AddWithValue("@search", "%" + search + "%");
				adapter.Fill(table);
			}

			using (LovForm form = new LovForm(table))
			{
				// Setting DialogResult closes this modal form. Esc or closing the window gives a
				// result other than OK, which yields null.
				return form.ShowDialog() == DialogResult.OK ? form.Picked : null;
			}
		}

		// The list: Enter or a double click picks the current row, Esc or closing cancels.
		private class LovForm : Form
		{
			private readonly DataGridView grid = new DataGridView
			{
				Dock = DockStyle.Fill,
				ReadOnly = true,
				AllowUserToAddRows = false,
				MultiSelect = false,
				SelectionMode = DataGridViewSelectionMode.FullRowSelect
			};

			public LovForm(DataTable table)
			{
				Text = "LOV";
				StartPosition = FormStartPosition.CenterParent;
				grid.DataSource = table;
				// RowIndex is -1 on the column header, so double-clicking the header picks
				// nothing.
				grid.CellDoubleClick += (sender, e) => { if (e.RowIndex >= 0) DialogResult = DialogResult.OK; };
				Controls.Add(grid);
			}

			public DataRowView Picked
			{
				// The grid is bound to a DataTable, so each bound item is a DataRowView.
				get { return (DataRowView)grid.CurrentRow.DataBoundItem; }
			}

			protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
			{
				if (keyData == Keys.Enter && grid.CurrentRow != null)
					DialogResult = DialogResult.OK;
				else if (keyData == Keys.Escape)
					DialogResult = DialogResult.Cancel;
				else
					return base.ProcessCmdKey(ref msg, keyData);
				// Returning true marks Enter and Esc as handled, so the grid does not act on them
				// as well.
				return true;
			}
		}
	}
}
