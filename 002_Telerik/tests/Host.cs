/*
 * A test fixture that copies the example site, the test pages and the RadControls files into a new
 * temporary folder, starts host/start.sh on a free loopback port and waits until the site answers.
 * PostBack rebuilds a page's form from its rendered inputs, as a browser would send it. Dispose
 * stops the server process and deletes the folder, so each Host owns one server and one copy of
 * the site.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using System.Threading;

namespace Telerik.WebControls.Tests
{
	/// <summary>
	/// The library's example site with the test pages, served by host/start.sh, and a browser's
	/// way of posting a page's form back.
	/// </summary>
	public class Host : IDisposable
	{
		private static readonly string Repo = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));
		private readonly Process _server;
		private readonly string _site;
		public readonly string Url;

		public Host(string address, string serverName)
		{
			string example = Path.Combine(Repo, "002_Telerik/example");
			string site = _site = Path.Combine(Path.GetTempPath(), "radinput-site-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(Path.Combine(site, "bin"));
			File.Copy(Path.Combine(example, "Default.aspx"), Path.Combine(site, "Default.aspx"));
			File.Copy(Path.Combine(example, "bin/RadInput.dll"), Path.Combine(site, "bin/RadInput.dll"));
			foreach (string file in Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "pages")))
				File.Copy(file, Path.Combine(site, Path.GetFileName(file)));
			foreach (string file in Directory.GetFiles(Path.Combine(example, "RadControls"), "*", SearchOption.AllDirectories))
			{
				// Files keep their path below RadControls but move under Shared/RadControls, where
				// the served pages load the scripts from.
				string target = Path.Combine(site, "Shared/RadControls", file.Substring(Path.Combine(example, "RadControls").Length + 1));
				Directory.CreateDirectory(Path.GetDirectoryName(target));
				File.Copy(file, target);
			}

			// Port 0 lets the system pick a free port, and the listener is stopped at once so the
			// server can bind that port itself.
			TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			int port = ((IPEndPoint)listener.LocalEndpoint).Port;
			listener.Stop();
			ProcessStartInfo start = new ProcessStartInfo(Path.Combine(Repo, "host/start.sh"), site + " " + port) { UseShellExecute = false };
			start.EnvironmentVariables["LC_ALL"] = "C";
			start.EnvironmentVariables["ADDRESS"] = address;
			start.EnvironmentVariables["SERVER_NAME"] = serverName;
			_server = Process.Start(start);
			Url = "http://" + address + ":" + port + "/";
			// Polls for up to 60 seconds, 120 tries 500 ms apart. A 502 counts as not yet started,
			// and a refused connection arrives wrapped in an AggregateException from .Result.
			for (int i = 0; i < 120; i++)
			{
				try
				{
					using (HttpClient client = new HttpClient())
						if (client.GetAsync(Url + "Default.aspx").Result.StatusCode != HttpStatusCode.BadGateway)
							return;
				}
				catch (AggregateException)
				{
				}
				Thread.Sleep(500);
			}
			throw new TimeoutException("The host did not start at " + Url);
		}

		public static string Get(string url)
		{
			using (HttpClient client = new HttpClient())
				return client.GetStringAsync(url).Result;
		}

		/// <summary>
		/// Posts the page's form as a browser does: every input with its value, changed by the given fields.
		/// </summary>
		public static string PostBack(string url, string page, Dictionary<string, string> changes)
		{
			Dictionary<string, string> form = new Dictionary<string, string>();
			// The pattern needs name to come before value inside a tag. Submit buttons are left
			// out so only the button named in changes is posted, and a later input with the same
			// name overwrites an earlier one.
			foreach (Match input in Regex.Matches(page, "<input[^>]*name=\"([^\"]*)\"[^>]*value=\"([^\"]*)\"[^>]*>"))
				if (!input.Value.Contains("type=\"submit\""))
					form[WebUtility.HtmlDecode(input.Groups[1].Value)] = WebUtility.HtmlDecode(input.Groups[2].Value);
			foreach (KeyValuePair<string, string> change in changes)
				form[change.Key] = change.Value;
			using (HttpClient client = new HttpClient())
				return client.PostAsync(url, new FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result;
		}

		public void Dispose()
		{
			Process.Start("kill", "-TERM " + _server.Id).WaitForExit();
			_server.WaitForExit(10000);
			Directory.Delete(_site, true);
		}
	}
}
