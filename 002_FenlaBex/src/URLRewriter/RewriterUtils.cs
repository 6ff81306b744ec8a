using System;
using System.Web;

namespace URLRewriter
{
	internal class RewriterUtils
	{
		internal static void RewriteUrl(HttpContext context, string sendToUrl)
		{
			string sendToUrlLessQString;
			string filePath;
			RewriteUrl(context, sendToUrl, out sendToUrlLessQString, out filePath);
		}
		
		internal static void RewriteUrl(HttpContext context, string sendToUrl, out string sendToUrlLessQString, out string filePath)
		{
			//Rewrite the URL

			//Get the QueryString
			if(context.Request.QueryString.Count > 0)
			{
				// The request's own query is kept. With "/show.aspx?id=3" and request query "p=2",
				// the target becomes "/show.aspx?id=3&p=2".
				if(sendToUrl.IndexOf('?') != -1)
				{
					sendToUrl = sendToUrl + "&" + context.Request.QueryString;
				}
				else
				{
					sendToUrl = sendToUrl + "?" + context.Request.QueryString;
				}
			}
					
			//Now, split into the file path and QueryString
			string queryString = string.Empty;
			sendToUrlLessQString = sendToUrl;

			// A '?' in the first position is not split off, so the whole string stays the path.
			if(sendToUrl.IndexOf('?') > 0)
			{
				sendToUrlLessQString = sendToUrl.Substring(0, sendToUrl.IndexOf('?'));
				queryString = sendToUrl.Substring(sendToUrl.IndexOf('?') + 1);
			}

			filePath = string.Empty;
			//Get the path
			filePath = context.Server.MapPath(sendToUrlLessQString);

			context.RewritePath(sendToUrlLessQString, string.Empty, queryString);
		}
		
		/// <summary>
		/// With appPath "/shop", "~/a.aspx" gives "/shop/a.aspx"; with appPath "/", it gives
		/// "/a.aspx". Urls not starting with '~', including empty ones, come back unchanged.
		/// </summary>
		internal static string ResolveUrl(string appPath, string url)
		{
			//If there is no ~ in the first character, just return the url
			if(url.Length == 0 || url[0] != '~')
				return url;

			//If there is just the ~, return the appPath
			if(url.Length == 1)
				return appPath;
			
			//If the ~ is defining the root like ~/ then return appPath plus the rest of the url
			if(url[1] == '/' || url[1] == '\\')
			{
				// A length of 1 means the site root "/", which would otherwise give a doubled
				// slash.
				if(appPath.Length > 1)
					return appPath + "/" + url.Substring(2);
				else
					return "/" + url.Substring(2);
			}
			else
				//If the ~ is mapping the rest of the url in a path like ~myapp/mypage.aspx then return 
				//appPath plus the rest of the url
			{
				if(appPath.Length > 1)
					return appPath + "/" + url.Substring(1);
				else
					return appPath + url.Substring(1);
			}
		}
	}
}
