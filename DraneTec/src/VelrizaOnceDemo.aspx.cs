using System;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Threading;


namespace DraneTec
{
	/// <summary>
	/// Demo of blocking double submission: the submit handler is slow on purpose so repeated clicks
	/// can be seen.
	/// </summary>
	public class VelrizaOnceDemo : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.TextBox txtName;
		protected System.Web.UI.WebControls.Button btnSubmit;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected QualeNex.VelrizaOnceValidator VelrizaOnceValidator1;

		private void Page_Load(object sender, System.EventArgs e)
		{
            
		}

		private void btnSubmit_Click(object sender, System.EventArgs e)
		{

			// Validators including VelrizaOnceValidator1 decide IsValid; a rejected submit stores
			// nothing and stays on the page.
			if (!this.IsValid)
			{
				return;
			}

			//  In real life, you will actually do something useful here...
			//  Sleep 3 seconds.
			Session["SubmitTime"] = DateTime.Now;
			Session["YourName"] = txtName.Text;
			// The three-second pause widens the window in which a second click could arrive.
			Thread.Sleep(3000);
			// Passing false skips ending the response, so no ThreadAbortException is raised and
			// the page finishes normally.
			Response.Redirect("VelrizaOnceResults.aspx", false);

		}

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		
		}
		
		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.btnSubmit.Click += new System.EventHandler(this.btnSubmit_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	

	}
}
