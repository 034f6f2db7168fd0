using System;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace DraneTec
{
	/// <summary>
	/// Note demo page; VelrizaNote1 is configured entirely in markup, so the code-behind only runs
	/// designer initialisation.
	/// </summary>
	public class VelrizaNoteDemo : System.Web.UI.Page
	{
		protected QualeNex.VelrizaNote VelrizaNote1;
	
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
			// Calls base.OnInit after InitializeComponent so the wiring exists before the base
			// page raises its events.
			base.OnInit(e);
		}
		
		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			((System.ComponentModel.ISupportInitialize)(this.VelrizaNote1)).BeginInit();
			this.Load += new System.EventHandler(this.Page_Load);
			((System.ComponentModel.ISupportInitialize)(this.VelrizaNote1)).EndInit();
		}
		#endregion
	

	}
}
