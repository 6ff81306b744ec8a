using System;
using System.Web;
using System.IO;
using URLRewriter.Config;

namespace URLRewriter
{
	/// <summary>
	/// Summary description for BaseModuleRewriter.
	/// </summary>
	public abstract class BaseModuleRewriter : IHttpModule
	{

		#region IHttpModule Members

		/// <summary>
		/// Rewriting runs in the AuthorizeRequest stage of every request.
		/// </summary>
		public virtual void Init(HttpApplication app)
		{
			app.AuthorizeRequest += new EventHandler(this.BaseModuleRewriter_AuthorizeRequest);
		}

		public virtual void Dispose()
		{
		}

		#endregion

		protected virtual void BaseModuleRewriter_AuthorizeRequest(object sender, EventArgs e)
		{
			// Request.Path carries no query string, so Rewrite sees only the path part of the
			// address.
			HttpApplication app = (HttpApplication)sender;
			//Pass the Path and App to the derived object
			this.Rewrite(app.Request.Path, app);
		}
		
		//This must be implemented in the module that you create and should contain
		//all necessary logic to rewrite your paths
		protected abstract void Rewrite(string requestedPath, HttpApplication app);
		
	}
}
