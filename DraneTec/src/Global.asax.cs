using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;

namespace DraneTec
{
	/// <summary>
	/// Application class with empty lifecycle handlers; ASP.NET calls them by name, so renaming one
	/// silently disables it.
	/// </summary>
	public class Global : System.Web.HttpApplication
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		public Global()
		{
			// The designer container is built per instance, since ASP.NET may create several
			// application objects.
			InitializeComponent();
		}	
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.components = new System.ComponentModel.Container();
		}

		public void Application_Start(Object sender, EventArgs e)
		{

		}
		 
		public void Session_Start(Object sender, EventArgs e)
		{

		}

		public void Application_BeginRequest(Object sender, EventArgs e)
		{

		}

		public void Application_AuthenticateRequest(Object sender, EventArgs e)
		{

		}

		public void Application_Error(Object sender, EventArgs e)
		{

		}

		public void Session_End(Object sender, EventArgs e)
		{

		}

		public void Application_End(Object sender, EventArgs e)
		{

		}
			
	}
}
