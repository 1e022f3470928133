using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Lov
{
	[DesignerGenerated()]
	public class NCMB : ComboBox
	{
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
		[System.ComponentModel.Bindable(true)]
		public object DataValue1
		{
			get
			{
				return DV1;
			}

			set
			{
				DV1 = value;
			}
		}

		private object DV1;

		public NCMB()
		{

			//이 호출은 Windows Form 디자이너에 필요합니다.
			InitializeComponent();
		}
	}
}
