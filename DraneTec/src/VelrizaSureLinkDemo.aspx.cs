using System;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DraneTec
{
	/// <summary>
	/// Demonstrates fallback links and buttons; lblSorry is revealed only after every address has
	/// failed.
	/// </summary>
	public class VelrizaSureLinkDemo : System.Web.UI.Page
	{
		protected QualeNex.VelrizaSureLink VelrizaSureLink1;
		protected QualeNex.VelrizaSureButton VelrizaSureButton1;
		protected System.Web.UI.WebControls.Label lblSorry;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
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
			this.VelrizaSureLink1.AllUrlsFailed += new QualeNex.VelrizaSureLink.AllUrlsFailedEventHandler(this.VelrizaSureLink1_AllUrlsFailed);
			this.VelrizaSureButton1.AllUrlsFailed += new QualeNex.VelrizaSureButton.AllUrlsFailedEventHandler(this.VelrizaSureButton1_AllUrlsFailed);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void VelrizaSureLink1_AllUrlsFailed(object sender, QualeNex.SureLinkEventArgs e)
		{
			this.lblSorry.Visible = true;
		}

		/// <summary>
		/// Besides showing the notice, the button names a last address and asks the control to
		/// redirect there.
		/// </summary>
		private void VelrizaSureButton1_AllUrlsFailed(object sender, QualeNex.SureButtonEventArgs e)
		{
			this.lblSorry.Visible = true;
			e.ToUrl = "http://www.vendor.example";
			e.Redirect = true;
		}

	}
}
