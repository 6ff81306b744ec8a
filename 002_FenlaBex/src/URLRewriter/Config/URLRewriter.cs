/*
 * Reads the rewriter rules from an XML configuration section. The section handler deserializes
 * that section into a RewriterConfiguration holding an ordered collection of LookFor and SendTo
 * rule pairs, and GetConfig caches the object in the ASP.NET application cache so later requests
 * reuse it.
 */
namespace URLRewriter.Config
{
	using System;
	using System.Collections;
	using System.Configuration;
	using System.Xml;
	using System.Xml.Serialization;
	using System.Web;
		
	public class RewriterConfigSerializerSectionHandler : IConfigurationSectionHandler
	{
		public object Create(object parent, object configContext, XmlNode section)
		{
			XmlSerializer ser = new XmlSerializer(typeof(RewriterConfiguration));
			return ser.Deserialize(new XmlNodeReader(section));
		}
	}

	
	[Serializable()]
	[XmlRoot("RewriterConfig")]
	public class RewriterConfiguration
	{
		private RewriterRuleCollection rules;
		
		public static RewriterConfiguration GetConfig()
		{
			if(HttpContext.Current.Cache["RewriterConfig"] == null)
			{
				// Inserted with no expiration or dependency, so the same object is returned until
				// the cache removes it.
				HttpContext.Current.Cache.Insert("RewriterConfig",ConfigurationSettings.GetConfig("RewriterConfig"));
			}

			return (RewriterConfiguration)HttpContext.Current.Cache["RewriterConfig"];
		}
		
		public RewriterRuleCollection Rules
		{
			get { return rules; }
			set { rules = value; }
		}
	}


	[Serializable()]
	public class RewriterRule
	{
		private string lookFor;
		private string sendTo;
		
		public string LookFor
		{
			get { return lookFor; }
			set { lookFor = value; }
		}

		public string SendTo
		{
			get { return sendTo; }
			set { sendTo = value; }
		}

	}	

	[Serializable()]
	public class RewriterRuleCollection : CollectionBase
	{
		public virtual void Add(RewriterRule r)
		{
			InnerList.Add(r);
		}
	
		public RewriterRule this[int index]
		{
			get { return (RewriterRule)InnerList[index]; }
			set { InnerList[index] = value; }
		}

	}
	
}
