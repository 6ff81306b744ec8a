using System;
using System.Text.RegularExpressions;
using System.Web;
using URLRewriter.Config;

namespace URLRewriter
{
	/// <summary>
	/// The HTTP module that web.config registers: it rewrites a request to the SendTo of the first
	/// RewriterConfig rule whose LookFor matches the requested path.
	/// </summary>
	public class ModuleRewriter : BaseModuleRewriter
	{
		protected override void Rewrite(string requestedPath, HttpApplication app)
		{
			RewriterRuleCollection rules = RewriterConfiguration.GetConfig().Rules;
			for(int i = 0; i < rules.Count; i++)
			{
				string lookFor = "^" + RewriterUtils.ResolveUrl(app.Context.Request.ApplicationPath, rules[i].LookFor) + "$";
				Regex re = new Regex(lookFor, RegexOptions.IgnoreCase);
				if(re.IsMatch(requestedPath))
				{
					string sendToUrl = RewriterUtils.ResolveUrl(app.Context.Request.ApplicationPath, re.Replace(requestedPath, rules[i].SendTo));
					RewriterUtils.RewriteUrl(app.Context, sendToUrl);
					break;
				}
			}
		}
	}
}
