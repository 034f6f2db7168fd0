/*
 * Binds a grid to a customers query and offers two link buttons that export it to a spreadsheet
 * file named Customers.xls. Page_Load sets the connection and query on every request and, on the
 * first request only, sorts by country then company name and fills the grid. The two buttons'
 * Click handlers are wired in their property setters and differ only in the boolean passed to
 * CreateExcelFile.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using QualeNex;

namespace DraneTec
{
	public class GridSimpleDemo : System.Web.UI.Page
	{
		protected virtual System.Web.UI.WebControls.LinkButton lbtnExcelThisPage
		{
			get
			{
				return _lbtnExcelThisPage;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				// Removing the handler from the previous button first keeps
				// lbtnExcelThisPage_Click attached once, and only to the current control.
				if (_lbtnExcelThisPage != null)
				{
					_lbtnExcelThisPage.Click -= new EventHandler(lbtnExcelThisPage_Click);
				}
				_lbtnExcelThisPage = value;
				if (_lbtnExcelThisPage != null)
				{
					_lbtnExcelThisPage.Click += new EventHandler(lbtnExcelThisPage_Click);
				}
			}
		}
	
		protected virtual System.Web.UI.WebControls.LinkButton lbtnExcelAllRecords
		{
			get
			{
				return _lbtnExcelAllRecords;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_lbtnExcelAllRecords != null)
				{
					_lbtnExcelAllRecords.Click -= new EventHandler(lbtnExcelAllRecords_Click);
				}
				_lbtnExcelAllRecords = value;
				if (_lbtnExcelAllRecords != null)
				{
					_lbtnExcelAllRecords.Click += new EventHandler(lbtnExcelAllRecords_Click);
				}
			}
		}
		
		protected virtual QualeNex.VelrizaGrid VelrizaGrid1
		{
			get
			{
				return _VelrizaGrid1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_VelrizaGrid1 = value;
			}
		}

		public GridSimpleDemo()
		{
			Load += new EventHandler(Page_Load);
			Init += new EventHandler(PageInit);
		}

		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
		}

		private void PageInit(object sender, EventArgs e)
		{
			InitializeComponent();
		}

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Set outside the IsPostBack check so the grid has its source on postbacks, such as an
			// export click, where PopulateGrid is not called here.
			VelrizaGrid1.ConnectionString = "Data Source=localhost;Initial Catalog=Northwind;user id=DbUser;password=DbPassword";
			VelrizaGrid1.QueryString = "SELECT CompanyName as [Company Name],Address,City,Region,PostalCode,Country FROM Customers";
			if (!IsPostBack)
			{
				// Sort keys are the query's column aliases; "Company Name" orders the rows within
				// each country.
				VelrizaGrid1.SortByColumns(new string[] {"Country", "Company Name"});
				VelrizaGrid1.PopulateGrid();
			}
		}

		private void lbtnExcelThisPage_Click(object sender, System.EventArgs e)
		{
			VelrizaGrid1.CreateExcelFile(false, "Customers.xls");
		}
		
		private void lbtnExcelAllRecords_Click(object sender, System.EventArgs e)
		{
			VelrizaGrid1.CreateExcelFile(true, "Customers.xls");
		}
		private System.Web.UI.WebControls.LinkButton _lbtnExcelAllRecords;
		private System.Web.UI.WebControls.LinkButton _lbtnExcelThisPage;
		private QualeNex.VelrizaGrid _VelrizaGrid1;
	}
}
