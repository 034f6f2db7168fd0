using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DraneTec
{
	/// <summary>
	/// Shows what VelrizaOnceDemo stored in session before redirecting here.
	/// </summary>
	public class VelrizaOnceResults : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label lblName;
		protected System.Web.UI.WebControls.Label lblTime;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			// A missing SubmitTime converts from null to DateTime.MinValue, so a direct visit
			// shows midnight rather than failing.
			lblTime.Text = Convert.ToDateTime(Session["SubmitTime"]).ToLongTimeString();
			// A missing name converts to an empty string.
			lblName.Text = Convert.ToString(Session["YourName"]);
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
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	

	}
}
