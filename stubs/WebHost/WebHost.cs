// Stand-in for xsp4, the web server that serves the example and the tests' sites: Debian's xsp4 4.2 does
// not start on its Mono 6.8 (the Mono.Security TLS types it loads are gone). Usage: mono WebHost.exe
// <site folder> <port>. It serves the site on 127.0.0.1 through System.Web's own pipeline (web.config,
// HTTP modules, pages, cookies, Application state, posted forms and files); WebHost.exe must lie in
// the site's bin folder.
using System;
using System.Collections;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Web;
using System.Web.Hosting;

public class WebHost : MarshalByRefObject
{
	public static void Main(string[] args)
	{
		WebHost host = (WebHost)ApplicationHost.CreateApplicationHost(typeof(WebHost), "/", Path.GetFullPath(args[0]));
		host.Listen(int.Parse(args[1]));
	}

	public override object InitializeLifetimeService()
	{
		return null;
	}

	public void Listen(int port)
	{
		HttpListener listener = new HttpListener();
		listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
		listener.Start();
		Console.WriteLine("Listening on http://127.0.0.1:" + port + "/");
		while(true)
		{
			HttpListenerContext context = listener.GetContext();
			ThreadPool.QueueUserWorkItem(delegate { HttpRuntime.ProcessRequest(new Worker(context)); });
		}
	}

	class Worker : SimpleWorkerRequest
	{
		private HttpListenerContext context;
		private byte[] body;

		public Worker(HttpListenerContext context)
			: base(context.Request.Url.AbsolutePath.TrimStart('/'), context.Request.Url.Query.TrimStart('?'), null)
		{
			this.context = context;
			MemoryStream ms = new MemoryStream();
			context.Request.InputStream.CopyTo(ms);
			body = ms.ToArray();
		}

		public override string GetHttpVerbName() { return context.Request.HttpMethod; }
		public override string GetRawUrl() { return context.Request.RawUrl; }
		public override string GetPathInfo() { return ""; }
		public override string GetRemoteAddress() { return context.Request.RemoteEndPoint.Address.ToString(); }
		public override int GetLocalPort() { return context.Request.LocalEndPoint.Port; }
		public override string GetKnownRequestHeader(int index)
		{
			string value = context.Request.Headers[GetKnownRequestHeaderName(index)];
			// A cookie comes back as SendUnknownResponseHeader sent it: its escaped UTF-8 bytes are decoded again, so the
			// page reads the text it wrote (a client such as HttpWebRequest reads header bytes as Latin-1 and sends UTF-8).
			if(index != HeaderCookie || value == null)
				return value;
			return Regex.Replace(value, "(%[89A-Fa-f][0-9A-Fa-f])+", delegate(Match m) { return HttpUtility.UrlDecode(m.Value, Encoding.UTF8); });
		}
		public override string GetUnknownRequestHeader(string name) { return context.Request.Headers[name]; }

		public override string[][] GetUnknownRequestHeaders()
		{
			ArrayList headers = new ArrayList();
			foreach(string name in context.Request.Headers)
			{
				if(GetKnownRequestHeaderIndex(name) < 0)
					headers.Add(new string[] { name, context.Request.Headers[name] });
			}
			return (string[][])headers.ToArray(typeof(string[]));
		}

		public override byte[] GetPreloadedEntityBody() { return body; }
		public override bool IsEntireEntityBodyIsPreloaded() { return true; }

		public override void SendStatus(int statusCode, string statusDescription)
		{
			context.Response.StatusCode = statusCode;
			context.Response.StatusDescription = statusDescription;
		}

		public override void SendKnownResponseHeader(int index, string value)
		{
			SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value);
		}

		public override void SendUnknownResponseHeader(string name, string value)
		{
			if(string.Compare(name, "Content-Length", true) == 0 || string.Compare(name, "Transfer-Encoding", true) == 0)
				return;
			// HTTP headers carry ASCII: other characters (a Chinese redirect address or cookie) go percent-encoded in UTF-8.
			context.Response.Headers.Add(name, Regex.Replace(value, "[^\\x00-\\x7F]+", delegate(Match m) { return Uri.EscapeDataString(m.Value); }));
		}

		public override void SendResponseFromMemory(byte[] data, int length)
		{
			context.Response.OutputStream.Write(data, 0, length);
		}

		public override void SendResponseFromFile(string filename, long offset, long length)
		{
			using(FileStream fs = File.OpenRead(filename))
			{
				byte[] data = new byte[length < 0 ? fs.Length - offset : length];
				fs.Position = offset;
				fs.Read(data, 0, data.Length);
				SendResponseFromMemory(data, data.Length);
			}
		}

		public override void FlushResponse(bool finalFlush) { }
		public override void EndOfRequest() { context.Response.Close(); }
	}
}
