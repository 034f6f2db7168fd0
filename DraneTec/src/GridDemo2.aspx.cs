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
	/// <summary>
	/// Order search with paging and spreadsheet export, plus employee photos served through
	/// VelrizaImageManager1.
	/// </summary>
	public class GridDemo2 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label lblFound;
		protected System.Web.UI.WebControls.Label lblDisplayed;
		protected System.Web.UI.WebControls.Label lblFrom;
		protected System.Web.UI.WebControls.LinkButton lbtnExcelPage;
		protected System.Web.UI.WebControls.LinkButton lbtnExcelAll;
		protected System.Web.UI.WebControls.TextBox txtCountry;
		protected QualeNex.VelrizaImageManager VelrizaImageManager1;
		protected System.Web.UI.WebControls.TextBox txtName;
		protected QualeNex.VelrizaGrid VelrizaGrid1;
		protected System.Web.UI.WebControls.Label lblTo;
		protected System.Web.UI.WebControls.Button btnSearch;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			

			// Connection, query and parameters are set on every request, postbacks included,
			// because paging, sorting and export re-run the query.
			VelrizaGrid1.ConnectionString = ConfigurationSettings.AppSettings["ConnectionString"];

			VelrizaGrid1.QueryString = "SELECT o.OrderID,o.OrderDate,SUM(d.UnitPrice * d.Quantity * (1.0 - d.Discount)) as OrderAmount, " +
				"c.CompanyName,c.Country,e.EmployeeID,e.FirstName,e.LastName " + 
				" FROM Orders o " + 
				"INNER JOIN Customers c ON o.CustomerID = c.CustomerID " + 
				"INNER JOIN Employees e ON o.EmployeeID = e.EmployeeID " + 
				"INNER JOIN [Order Details] d ON d.OrderID = o.OrderID " + 
				"WHERE (c.Country LIKE @Country + '%') AND (c.CompanyName LIKE @CmpName + '%') " + 
				"GROUP BY o.OrderID,o.OrderDate,c.CompanyName,c.Country,e.EmployeeID,e.FirstName,e.LastName";

			// Sizes 15 and 40 bound the parameter lengths passed to the query.
			VelrizaGrid1.AddQueryParameter("@Country",SqlDbType.NVarChar,15, txtCountry.Text);
			VelrizaGrid1.AddQueryParameter("@CmpName",SqlDbType.NVarChar,40, txtName.Text);

			if (!IsPostBack)
			{
				// The default sort is applied only on the first visit so postbacks keep the user's
				// sort and page.
				VelrizaGrid1.SortByColumnsRestore(new string[]{"c.Country","c.CompanyName"});
				VelrizaGrid1.PopulateGrid();
			}

		}

		/// <summary>
		/// Runs whenever the grid binds, so counters and the export header always describe the page
		/// being shown.
		/// </summary>
		private void VelrizaGrid1_DataBinding(object sender, System.EventArgs e)
		{
	
			this.lblFound.Text = VelrizaGrid1.RecordsFound.ToString();
			this.lblDisplayed.Text = VelrizaGrid1.RecordsDisplayed.ToString();
			this.lblFrom.Text = VelrizaGrid1.FirstRecordNumber.ToString();
			this.lblTo.Text = VelrizaGrid1.LastRecordNumber.ToString();

            VelrizaGrid1.ExcelHeader = "Velriza Grid generated Excel spreadsheet<BR><FONT size=4>Northwind Custormer Orders</FONT><BR>" + "Total records " + VelrizaGrid1.RecordsFound.ToString()
				+ ". Displayed from " + VelrizaGrid1.FirstRecordNumber.ToString() + " to " + VelrizaGrid1.LastRecordNumber.ToString();

		}

		private void btnSearch_Click(object sender, System.EventArgs e)
		{
			// Search re-runs the query with the parameters just set in Page_Load from the current
			// text boxes.
			VelrizaGrid1.PopulateGrid();
		}

		private void lbtnExcelPage_Click(object sender, System.EventArgs e)
		{
			//Create an Excel spreadsheet from data in the currently displayed page.
			VelrizaGrid1.CreateExcelFile(false, "Orders.xls", false);
		}

		private void lbtnExcelAll_Click(object sender, System.EventArgs e)
		{
			//Create an Excel spreadsheet from data in all records satisfying search criteria. 
			//Prepend arbitrary HTML to the spreadsheet.
			VelrizaGrid1.CreateExcelFile(true, "Orders.xls", false, 
				"Velriza Grid generated Excel spreadsheet<BR><FONT size=4>Northwind Custormer Orders</FONT>", null);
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
			this.VelrizaGrid1.DataBinding += new System.EventHandler(this.VelrizaGrid1_DataBinding);
			this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
			this.lbtnExcelPage.Click += new System.EventHandler(this.lbtnExcelPage_Click);
			this.lbtnExcelAll.Click += new System.EventHandler(this.lbtnExcelAll_Click);
			this.VelrizaImageManager1 = new QualeNex.VelrizaImageManager();
			((System.ComponentModel.ISupportInitialize)(this.VelrizaImageManager1)).BeginInit();
			this.VelrizaImageManager1.ProvideImageBytes += new QualeNex.VelrizaImageManager.ProvideImageBytesEventHandler(this.VelrizaImageManager1_ProvideImageBytes);
			this.Load += new System.EventHandler(this.Page_Load);
			((System.ComponentModel.ISupportInitialize)(this.VelrizaImageManager1)).EndInit();

		}
		#endregion

		/// <summary>
		/// Only the dImgPhoto image inside the grid is answered; Parameters[0] carries its employee
		/// ID.
		/// </summary>
		private void VelrizaImageManager1_ProvideImageBytes(string sender, QualeNex.VelrizaImageData imageData)
		{
			if (sender == "dImgPhoto")
			{
				int emID = System.Convert.ToInt32(imageData.ImageParameters.Parameters[0]);

				//select a column from the database into a byte array
				byte[] parmPhotoBytes;


				string cnStr = ConfigurationSettings.AppSettings["ConnectionString"];
				SqlConnection cn = new SqlConnection(cnStr);
				SqlCommand cmd = new SqlCommand("SELECT Photo FROM Employees WHERE EmployeeID = @EmID", cn);
				cmd.Parameters.Add("@EmID", SqlDbType.Int).Value = emID;
						
				cn.Open();
				try
				{
					// No matching row gives null here and the Length use below then throws.
					parmPhotoBytes = (byte[])cmd.ExecuteScalar();				
				}
				finally
				{
					cn.Close();
				}

				//the Photo column in the byte array includes 78 bytes of header, strip this out first by 
				//copying the image from the array into a new one
				byte[] realImageBytes = new byte[parmPhotoBytes.Length - 78];
				Array.Copy(parmPhotoBytes, 78, realImageBytes, 0, parmPhotoBytes.Length - 78);
			
				imageData.ImageBytes = realImageBytes;
			}
        
		}


	}
}
