using System;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Configuration;
using QualeNex;

namespace DraneTec
{
	public class VelrizaImageDemo : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DropDownList ddlEmplID;
		protected System.Web.UI.WebControls.Button btnView;
		protected QualeNex.VelrizaImageManager VelrizaImageManager1;
		protected QualeNex.VelrizaImage VelrizaImage1;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			// ddlEmplID.SelectedValue must parse as an integer; an empty or non-numeric selection
			// throws here on every request.
			VelrizaImage1.Parameter0 = System.Convert.ToInt32(ddlEmplID.SelectedValue);
            VelrizaImage1.EncryptParameters = true;
			VelrizaImage1.MimeType = "image/bmp";
			VelrizaImage1.FileName = "myFile.bmp";

			//initialize additional properties as you see fit - DISPLAYALT, MOUSEOVER,MOUSEOUT, BORDERWIDTH etc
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
			this.VelrizaImageManager1 = new QualeNex.VelrizaImageManager();
			((System.ComponentModel.ISupportInitialize)(this.VelrizaImageManager1)).BeginInit();
			this.VelrizaImageManager1.ProvideImageBytes += new QualeNex.VelrizaImageManager.ProvideImageBytesEventHandler(this.VelrizaImageManager1_ProvideImageBytes);
			this.Load += new System.EventHandler(this.Page_Load);
			((System.ComponentModel.ISupportInitialize)(this.VelrizaImageManager1)).EndInit();

		}
		#endregion
	
		/// <summary>
		/// One handler serves every image control on the page; sender is the control ID, so only
		/// VelrizaImage1 is answered.
		/// </summary>
		private void VelrizaImageManager1_ProvideImageBytes(string sender, QualeNex.VelrizaImageData imageData)
		{
			if (sender == "VelrizaImage1")
			{
				// Parameter0 set in Page_Load comes back here as Parameters[0].
				int emID = System.Convert.ToInt32(imageData.ImageParameters.Parameters[0]);
				byte[] imageBytes = this.GetImageBytesFromDatabase(emID);
				imageData.ImageBytes = imageBytes;
			}		

		}

		/// <summary>
		/// Reads one employee photo and drops its leading 78 bytes, so a 1078-byte value yields
		/// 1000 image bytes.
		/// </summary>
		private byte[] GetImageBytesFromDatabase(int emID)
		{
			byte[] parmPhotoBytes;
			
			string cnStr = ConfigurationSettings.AppSettings["ConnectionString"];
			SqlConnection cn = new SqlConnection(cnStr);
			SqlCommand cmd = new SqlCommand("SELECT Photo FROM Employees WHERE EmployeeID = @EmID", cn);
			cmd.Parameters.Add("@EmID", SqlDbType.Int).Value = emID;
						
			cn.Open();
			try
			{
				// ExecuteScalar returns null when no row matches, so the cast gives null and the
				// Length use below throws.
				parmPhotoBytes = (byte[])cmd.ExecuteScalar();				
			}
			finally
			{
				// Closing in finally returns the connection even when the query fails.
				cn.Close();
			}


			// A value shorter than 78 bytes makes the length negative and throws.
			byte[] realImageBytes = new byte[parmPhotoBytes.Length - 78];
			Array.Copy(parmPhotoBytes, 78, realImageBytes, 0, parmPhotoBytes.Length - 78);			
			return realImageBytes;
		}


	
	}
}
