using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Lov
{
	[DesignerGenerated()]
	public class NBt : Button
	{
		public delegate void LovCancelEventHandler();

		public delegate void LovNextItemEventHandler(Control E);

		public delegate void LovSelectedEventHandler(DataRowView E);

		public NBt()
		{
			this.Click += new EventHandler(NBt_Click);

			//이 호출은 Windows Form 디자이너에 필요합니다.
			InitializeComponent();
		}

		//UserControl은 dispose를 재정의합니다. 구성 요소 목록을 정리합니다.
		[DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && components != null)
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		//Windows Form 디자이너에 필요합니다.
		private IContainer components;

		//참고: 아래 프로시저는 Windows Form 디자이너에 필요합니다.
		//Windows Form 디자이너를 사용하여 수정할 수 있습니다.  
		//코드 편집기를 사용하여 수정하지 마세요.
		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}

		public ModLov LovClass;

		private LovSelectedEventHandler LovSelectedEvent;
		private LovNextItemEventHandler LovNextItemEvent;
		private LovCancelEventHandler LovCancelEvent;

		public event LovSelectedEventHandler LovSelected
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { LovSelectedEvent += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { LovSelectedEvent -= value; }
		}

		public event LovNextItemEventHandler LovNextItem
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { LovNextItemEvent += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { LovNextItemEvent -= value; }
		}

		public event LovCancelEventHandler LovCancel
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { LovCancelEvent += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { LovCancelEvent -= value; }
		}

		private TextBox CodeItem;

		public TextBox Lov_CodeItem
		{
			get
			{
				return CodeItem;
			}

			set
			{
				CodeItem = value;
			}
		}

		private TextBox DspItem;

		public TextBox Lov_DspItem
		{
			get
			{
				return DspItem;
			}

			set
			{
				DspItem = value;
			}
		}

		private Control nextitem;
		private ModLov.E_LovList LovType;
		private string[] vParam;
		private bool LikeSearch;
		private string vWhereState;
		private string vOrderState;
		private TextBox vUpperCode;
		private TextBox vBuyKId;

		public TextBox Lov_BuyKid
        {
			get
            {
				return vBuyKId;
            }
			set
            {
				vBuyKId = value;
            }
        }

		public TextBox Lov_UpperLovButton
		{
			get
			{
				return vUpperCode;
			}

			set
			{
				vUpperCode = value;
			}
		}

		public bool Lov_LikeSearch
		{
			get
			{
				return LikeSearch;
			}

			set 
			{ 
				LikeSearch = value; 
			}
		}

		public string Lov_Where
		{
			get
			{
				return vWhereState;
			}

			set
			{
				vWhereState = value;
			}
		}

		public string Lov_order
		{
			get
			{
				return vOrderState;
			}

			set
			{
				vOrderState = value;
			}
		}

		public string[] Lov_Params
		{
			get
			{
				return vParam;
			}

			set
			{
				vParam = value;
			}
		}

		public Control Lov_NExtItem
		{
			get
			{
				return nextitem;
			}

			set
			{
				nextitem = value;
			}
		}

		public ModLov.E_LovList Lov_Type
		{
			get { return LovType; }
			set
			{
				LovType = value;
				Lov_order = "";
				Lov_Where = "";
			}
		}

		private string Get_UpperText()
		{
			string upperText = "";
			try
			{
				upperText = vUpperCode.Text;
			}
			catch (Exception)
			{
				upperText = "";
			}

			return upperText;
		}

		private void NBt_Click(Object sender, EventArgs e)
		{
			DataRowView tRow;

			if (LovClass == null)
			{
				Interaction.MsgBox("Lov_Class 가 지정되어있지않습니다\r\n개발자 메일을 송신합니다", MsgBoxStyle.Information, "확인");
				return;
			}
			string sSearch;
			tRow = null;
			sSearch = "";

			if (Lov_DspItem != null)
				Lov_DspItem.Focus();
			else if (Lov_CodeItem != null)
				Lov_CodeItem.Focus();

			if (LikeSearch && DspItem != null)
			{
				sSearch = DspItem.Text;
			}

			string sOrder;
			string sWhere;
			sWhere = Lov_Where;
			sOrder = Lov_order;

			switch (LovType)
			{
				case ModLov.E_LovList.사용자btype:
					if (string.IsNullOrEmpty(sOrder))
					{
						sOrder = "jid";
					}
					if (vBuyKId != null)
                    {
						if (sWhere.Trim() != "")
						{
							sWhere = sWhere + " and buykid like '%" + vBuyKId.Text.Replace("'", "''") + "%'";
						}
                        else
                        {
							sWhere = " buykid like '%" + vBuyKId.Text.Replace("'", "''") + "%'";
						}
					}
					tRow = LovClass.사용자btype(sSearch, sOrder, sWhere);
					break;
				case ModLov.E_LovList.Common:
					if (string.IsNullOrEmpty(sOrder))
					{
						sOrder = "code";
					}
					tRow = LovClass.Common(vParam[0], sSearch, sOrder, sWhere, Get_UpperText());
					break;
				
				case ModLov.E_LovList.def_date:
					if (string.IsNullOrEmpty(sOrder))
					{
						sOrder = "pdate";
					}
					tRow = LovClass.Def_Date(vParam[0], sSearch, sOrder, sWhere, Get_UpperText());
					break;
				
				case ModLov.E_LovList.company:
					if (string.IsNullOrEmpty(sOrder))
					{
						sOrder = "cid";
					}
					tRow = LovClass.company(sSearch, sOrder, sWhere, "");
					break;

				case ModLov.E_LovList.custom:
					if (string.IsNullOrEmpty(sOrder))
					{
						sOrder = "";
					}

					System.Text.StringBuilder tString = new System.Text.StringBuilder();
					foreach (var iVar in vParam)
					{
						tString.Append(iVar + " ");
					}
					tRow = LovClass.Custom(tString.ToString(), sOrder, sWhere, "");
					
					break;

				case ModLov.E_LovList.username:
					if (string.IsNullOrEmpty(sOrder))
					{
						sOrder = "uid";
					}
					tRow = LovClass.UserName(PublicMod.Cid, sSearch, sOrder, sWhere);
					break;
			}

			if (tRow != null)
			{
				switch (LovType)
				{
					case ModLov.E_LovList.Common:
						if (CodeItem != null)
							CodeItem.Text = Conversions.ToString(tRow["code"]);
						if (DspItem != null)
							DspItem.Text = Conversions.ToString(tRow["name"]);
						break;
					
					default:
						if (CodeItem != null)
							CodeItem.Text = Conversions.ToString(tRow[0]);
						if (DspItem != null)
							DspItem.Text = Conversions.ToString(tRow[1]);
						break;
				}

				if (LovSelectedEvent != null)
					LovSelectedEvent(tRow);

				if (nextitem != null)
				{
					if (nextitem is Button)
					{
						((Button)nextitem).PerformClick();
					}
					else
					{
						nextitem.Focus();
					}
					if (LovNextItemEvent != null)
						LovNextItemEvent(nextitem);
				}
				else
				{
					SendKeys.Send("\t");
				}
			}
			else
			{
				if (LovCancelEvent != null)
					LovCancelEvent();
			}
		}
	}
}
