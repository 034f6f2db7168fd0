/*
 * Shows a human-verification control and, when the submit button is clicked, compares what the
 * user typed with the text that control last displayed, then writes a pass or fail message to a
 * label. The constructor wires Page_Init and Page_Load. Page_Init runs the control's
 * BeginInit/EndInit pair. The button's Click handler is attached through its property setter.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using QualeNex;

namespace DraneTec
{
	public class HumanTestDemo : System.Web.UI.Page
	{
		protected virtual System.Web.UI.WebControls.TextBox txtCode
		{
			get
			{
				return _txtCode;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_txtCode = value;
			}
		}
		
		protected virtual System.Web.UI.WebControls.Button btnSubmit
		{
			get
			{
				return _btnSubmit;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				// Detaching from the old button before assigning keeps btnSubmit_Click attached
				// only to the current button, so replacing the control neither fires the handler
				// twice nor leaves it on a stale button.
				if (_btnSubmit != null)
				{
					_btnSubmit.Click -= new EventHandler(btnSubmit_Click);
				}
				_btnSubmit = value;
				if (_btnSubmit != null)
				{
					_btnSubmit.Click += new EventHandler(btnSubmit_Click);
				}
			}
		}
		
		protected virtual System.Web.UI.WebControls.Label lblResult
		{
			get
			{
				return _lblResult;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_lblResult = value;
			}
		}
		
		protected virtual QualeNex.VelrizaHumanTest VelrizaHumanTest1
		{
			get
			{
				return _VelrizaHumanTest1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_VelrizaHumanTest1 = value;
			}
		}

		public HumanTestDemo()
		{
			Init += new EventHandler(Page_Init);
			Load += new EventHandler(Page_Load);
		}

		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			((ISupportInitialize) VelrizaHumanTest1).BeginInit();
			((ISupportInitialize) VelrizaHumanTest1).EndInit();
		}

		private void Page_Init(object sender, EventArgs e)
		{
			InitializeComponent();
		}

		private void Page_Load(object sender, System.EventArgs e)
		{
			
		}

		private void btnSubmit_Click(object sender, System.EventArgs e){
			String sCode;
			sCode = this.VelrizaHumanTest1.GetTextLastDisplayed();

			// Both sides are lowercased, so the check ignores case: typed "AbC" against displayed
			// "abc" becomes "abc" == "abc" and passes.
			if (txtCode.Text.ToLower() == sCode.ToLower()){
				lblResult.Text = "Congratulations! You are a human being."; 
			}
			else{
				lblResult.Text = "Wrong answer. You are probably a machine..."; 
			}
		}

		private System.Web.UI.WebControls.TextBox _txtCode;
		private System.Web.UI.WebControls.Button _btnSubmit;
		private System.Web.UI.WebControls.Label _lblResult;
		private QualeNex.VelrizaHumanTest _VelrizaHumanTest1;
	}
}
