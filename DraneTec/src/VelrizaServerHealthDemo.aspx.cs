using System;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DraneTec
{
	/// <summary>
	/// Health panel demo; all behaviour lives in VelrizaServerHealth1 as declared in markup.
	/// </summary>
	public class VelrizaServerHealthDemo : System.Web.UI.Page
	{
		protected QualeNex.VelrizaServerHealth VelrizaServerHealth1;
	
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
			// Base initialisation follows designer wiring, matching the other pages in this site.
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
