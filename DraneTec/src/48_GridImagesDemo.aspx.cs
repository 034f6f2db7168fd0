/*
 * Binds a grid to an employees query that includes a photo column. Page_Load sets the grid's
 * connection, query and photo-column format on every request, then on the first request only sorts
 * by last name and fills the grid.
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
	public class GridImagesDemo : System.Web.UI.Page
	{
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

		public GridImagesDemo()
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
			// Connection and query are set before the IsPostBack check so they are in place on
			// postbacks as well as on the first request.
			VelrizaGrid1.ConnectionString = "Data Source=localhost;Initial Catalog=Northwind;user id=DbUser;password=DbPassword";
			VelrizaGrid1.QueryString = "SELECT Photo,FirstName as [First Name],LastName as [Last Name],Address,City,Region,PostalCode as ZIP,Country FROM Employees";
			VelrizaGrid1.FormatImageColumn("Photo", DisplayImageType.Native, 78, 0);
			if (!IsPostBack)
			{
				// Sorting uses the column alias "Last Name" from the query, not the table's
				// LastName field; postbacks skip both this call and PopulateGrid.
				VelrizaGrid1.SortByColumns(new string[] {"Last Name"});
				VelrizaGrid1.PopulateGrid();
			}
		}

		private QualeNex.VelrizaGrid _VelrizaGrid1;
	}
}
