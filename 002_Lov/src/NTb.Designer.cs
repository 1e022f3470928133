using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Lov
{
	[DesignerGenerated()]
	public class NTb : TextBox
	{
		public enum E_DataType
		{
			문자 = 0,
			날짜M,
			날짜O,
			숫자
		}

		public delegate void Key_Next_ItemEventHandler(ref bool Err);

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
		public string FormMask
		{
			get
			{
				return vFormatMask;
			}

			set
			{
				vFormatMask = value;
			}
		}

		public NTb()
		{
			this.Click += new EventHandler(NTb_Click);
			this.GotFocus += new EventHandler(NTb_GotFocus);
			this.KeyDown += new KeyEventHandler(NTb_KeyDown);
			this.TextChanged += new EventHandler(NTb_TextChanged);

			Err = false;
			vFormatMask = "N0";

			//이 호출은 Windows Form 디자이너에 필요합니다.
			InitializeComponent();
		}

		private NBt LovButton;

		public NBt Lov_Button
		{
			get
			{
				return LovButton;
			}

			set
			{
				LovButton = value;
			}
		}

		private Control Ctl_NextItem;

		public Control Lov_NExtItem
		{
			get
			{
				return Ctl_NextItem;
			}

			set
			{
				Ctl_NextItem = value;
			}
		}

		private bool Err;
		private E_DataType vDataType;
		private string vFormatMask;

		public E_DataType Lov_DataType
		{
			get
			{
				return vDataType;
			}

			set
			{
				vDataType = value;
			}
		}

		private void TypeCheck()
		{
			switch (Lov_DataType)
			{
				case E_DataType.날짜M:
					switch (Text.Length)
					{
						case 1:
							Text = Strings.Format(DateAndTime.Today, "yyyy-MM") + "-0" + Text.Substring(0, 1);
							break;
						case 2:
							Text = Strings.Format(DateAndTime.Today, "yyyy-MM") + "-" + Text.Substring(0, 2);
							break;
						case 3:
							Text = Strings.Format(DateAndTime.Today, "yyyy") + "-0" + Text.Substring(0, 1) + "-" + Text.Substring(1, 2);
							break;
						case 4:
							Text = Strings.Format(DateAndTime.Today, "yyyy") + "-" + Text.Substring(0, 2) + "-" + Text.Substring(2, 2);
							break;
						case 6:
							Text = "20" + Text.Substring(0, 2) + "-" + Text.Substring(2, 2) + "-" + Text.Substring(4, 2);
							break;
						case 8:
							Text = Text.Substring(0, 4) + "-" + Text.Substring(4, 2) + "-" + Text.Substring(6, 2);
							break;
						case 10:
							break;
					}
					break;
				case E_DataType.날짜O:
					switch (Text.Length)
					{
						case 1:
							Text = Strings.Format(DateAndTime.Today, "yyyy-MM") + "-0" + Text.Substring(0, 1);
							break;
						case 2:
							Text = Strings.Format(DateAndTime.Today, "yyyy-MM") + "-" + Text.Substring(0, 2);
							break;
						case 3:
							Text = Strings.Format(DateAndTime.Today, "yyyy") + "-0" + Text.Substring(0, 1) + "-" + Text.Substring(1, 2);
							break;
						case 4:
							Text = Strings.Format(DateAndTime.Today, "yyyy") + "-" + Text.Substring(0, 2) + "-" + Text.Substring(2, 2);
							break;
						case 6:
							Text = "20" + Text.Substring(0, 2) + "-" + Text.Substring(2, 2) + "-" + Text.Substring(4, 2);
							break;
						case 8:
							Text = Text.Substring(0, 4) + "-" + Text.Substring(4, 2) + "-" + Text.Substring(6, 2);
							break;
						case 10:
							break;
					}
					Text = Text.Replace("-", "/");
					break;
				case E_DataType.숫자:
					if (!Information.IsNumeric(Text))
					{
						Interaction.MsgBox("숫자만 입력하세요", MsgBoxStyle.Critical, "입력오류");
					}
					break;
			}
		}

		private Key_Next_ItemEventHandler Key_Next_ItemEvent;

		public event Key_Next_ItemEventHandler Key_Next_Item
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { Key_Next_ItemEvent += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { Key_Next_ItemEvent -= value; }
		}

		private void NextItem()
		{
			if (Ctl_NextItem != null)
			{
				Ctl_NextItem.Focus();
			}
			else
			{
				SendKeys.Send("\t");
			}
		}

		private void NTb_Click(Object sender, EventArgs e)
		{
			this.SelectAll();
		}

		private void NTb_GotFocus(Object sender, EventArgs e)
		{
			this.SelectAll();
		}

		private void NTb_KeyDown(Object sender, KeyEventArgs e)
		{
			switch (e.KeyCode)
			{
				case Keys.Tab:
					TypeCheck();
					break;
				case Keys.F5:
					if (LovButton != null)
					{
						LovButton.PerformClick();
					}
					break;
				case Keys.Return:
					TypeCheck();
					Err = false;
					if (Key_Next_ItemEvent != null)
						Key_Next_ItemEvent(ref Err);
					if (LovButton != null)
					{
						if (Lov_Button.Lov_CodeItem != null)
						{
							if (Lov_Button.Lov_CodeItem.Text == "")
							{
								LovButton.PerformClick();
								return;
							}
							else if (!Err)
							{
								NextItem();
							}
						}
						else if (!Err)
						{
							NextItem();
						}
					}
					else if (!Err)
					{
						NextItem();
					}
					break;
				default:
					break;
			}
		}

		private void NTb_TextChanged(Object sender, EventArgs e)
		{
			if (Lov_DataType == E_DataType.숫자)
			{
				try
				{
					Text = Strings.Format(Conversions.ToLong(Text), vFormatMask);
					this.SelectionStart = Text.Length;
				}
				catch (Exception)
				{
					Text = "0";
				}
			}
		}
	}
}
