using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Web;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace NewsAdmin.Tests
{
	/// <summary>
	/// The admin site as the README starts it (./start-web.sh admin) on free ports, and the OLAP server
	/// stand-in on another; both stopped at the end. The site keeps its records in the service's
	/// storage folder (its web.config), so every test names its own server and removes it.
	/// </summary>
	public class Site : IDisposable
	{
		public readonly string Url;
		public readonly string OlapServer;
		private Process web, olap;

		public Site()
		{
			string root = AppDomain.CurrentDomain.BaseDirectory;
			while (!File.Exists(Path.Combine(root, "start-web.sh")))
				root = Path.GetDirectoryName(root.TrimEnd('/'));

			int olapPort = FreePort();
			OlapServer = "127.0.0.1:" + olapPort;
			olap = Start("mono", Path.Combine(root, "stubs/OlapServer/bin/Debug/net48/OlapServer.exe") + " " + olapPort, root, null);

			int port = FreePort();
			Url = "http://127.0.0.1:" + port + "/";
			web = Start("bash", "./start-web.sh admin", root, new Dictionary<string, string> {
				{ "NEWS_ADMIN_PORT", port.ToString() }, { "NEWS_ADMIN_FCGI_PORT", FreePort().ToString() } });

			// the first request compiles the site; the home page creates the default provider on a first run
			for (int i = 0; ; i++)
			{
				try { new Browser(this).Get("Default.aspx"); break; }
				catch (WebException) { if (i == 120) throw; Thread.Sleep(1000); }
			}
		}

		private static Process Start(string file, string args, string dir, Dictionary<string, string> env)
		{
			ProcessStartInfo psi = new ProcessStartInfo(file, args);
			psi.WorkingDirectory = dir;
			psi.UseShellExecute = false;
			if (env != null)
				foreach (KeyValuePair<string, string> e in env)
					psi.EnvironmentVariables[e.Key] = e.Value;
			return Process.Start(psi);
		}

		private static int FreePort()
		{
			TcpListener l = new TcpListener(IPAddress.Loopback, 0);
			l.Start();
			int port = ((IPEndPoint)l.LocalEndpoint).Port;
			l.Stop();
			return port;
		}

		public void Dispose()
		{
			// SIGTERM lets start-web.sh stop nginx and fastcgi-mono-server4 itself
			Process.Start("kill", "-TERM " + web.Id).WaitForExit();
			web.WaitForExit(10000);
			olap.Kill();
		}
	}

	[CollectionDefinition("Site")]
	public class SiteCollection : ICollectionFixture<Site>
	{
	}

	/// <summary>
	/// What a browser does with a WebForms page: keeps the cookies, follows redirects and posts the
	/// page's form back with its hidden fields (__VIEWSTATE, __EVENTVALIDATION, ...).
	/// </summary>
	public class Browser
	{
		private readonly Site site;
		private readonly CookieContainer cookies = new CookieContainer();
		public string Address;
		public string Html;

		public Browser(Site site)
		{
			this.site = site;
		}

		public string Get(string page)
		{
			return Send(page, null);
		}

		/// <summary>Posts the form of the page last loaded; fields are named as the page names them.</summary>
		public string Post(params string[] fields)
		{
			StringBuilder body = new StringBuilder();
			foreach (Match m in Regex.Matches(Html, "<input type=\"hidden\" name=\"([^\"]+)\" id=\"[^\"]*\" value=\"([^\"]*)\""))
				Add(body, m.Groups[1].Value, HttpUtility.HtmlDecode(m.Groups[2].Value));
			for (int i = 0; i < fields.Length; i += 2)
				Add(body, fields[i], fields[i + 1]);
			return Send(HttpUtility.HtmlDecode(Regex.Match(Html, "<form [^>]*action=\"([^\"]*)\"").Groups[1].Value), body.ToString());
		}

		private static void Add(StringBuilder body, string name, string value)
		{
			body.Append(body.Length > 0 ? "&" : "").Append(HttpUtility.UrlEncode(name)).Append('=').Append(HttpUtility.UrlEncode(value));
		}

		private string Send(string page, string body)
		{
			HttpWebRequest request = (HttpWebRequest)WebRequest.Create(site.Url + page);
			request.CookieContainer = cookies;
			request.Timeout = 120000;
			if (body != null)
			{
				byte[] bytes = Encoding.UTF8.GetBytes(body);
				request.Method = "POST";
				request.ContentType = "application/x-www-form-urlencoded";
				using (Stream s = request.GetRequestStream())
					s.Write(bytes, 0, bytes.Length);
			}
			using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
			using (StreamReader reader = new StreamReader(response.GetResponseStream()))
			{
				Address = response.ResponseUri.PathAndQuery;
				Html = reader.ReadToEnd();
			}
			return Html;
		}

		/// <summary>The text of the element with this id (ids end with the control's own ID).</summary>
		public string Text(string id)
		{
			Match m = Regex.Match(Html, "<(\\w+) id=\"[^\"]*" + id + "\"[^>]*>(.*?)</\\1>", RegexOptions.Singleline);
			Assert.True(m.Success, id + " not on " + Address);
			return m.Groups[2].Value.Trim();
		}

		/// <summary>The name a control posts under: the page names it (e.g. Template$Content$txtName).</summary>
		public string Name(string id)
		{
			Match m = Regex.Match(Html, "name=\"((?:[^\"]*\\$)?" + Regex.Escape(id) + ")\"");
			Assert.True(m.Success, id + " not on " + Address);
			return m.Groups[1].Value;
		}
	}
}
