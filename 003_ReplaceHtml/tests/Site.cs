/*
 * Builds a throwaway site for each test class. It copies the page sources into a random temp
 * folder, writes sample files next to them, and starts serve.sh on a loopback port the system has
 * just picked. Tests reach the site through Get and Post; Post carries the previous answer's
 * hidden fields so each request continues the same page state. Dispose closes the server's
 * standard input, waits for it to exit and then deletes the folder.
 */
using System;
using System.Collections.Specialized;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.RegularExpressions;

namespace ReplaceHtml.Tests
{
	/// <summary>
	/// A temporary copy of the site with files of its own, served by serve.sh on a free port
	/// until it is disposed.
	/// </summary>
	public sealed class Site : IDisposable
	{
		public readonly string Folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
		readonly Process host;
		readonly string url;

		public Site()
		{
			// CallerFilePath gives this source file's path at build time; two levels above its
			// folder is the folder holding 003_ReplaceHtml and serve.sh.
			string root = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(SourceFile()), "..", ".."));
			Copy(Path.Combine(root, "003_ReplaceHtml", "src"), Folder);
			// Two start tags and two end tags make the loaded region depend on which occurrence of
			// each is used.
			File.WriteAllText(PathOf("a.htm"), "<html><!--s-->old<!--s-->region<!--e-->footer<!--e--></html>");
			// d.txt is a file whose extension the page is expected not to list.
			foreach (string name in new[] { "b.html", "c.asp", "d.txt" })
				File.WriteAllText(PathOf(name), "<p>" + name + "</p>");

			// Port 0 lets the system choose a free port; the listener is stopped before the server
			// starts so the server can bind that port.
			TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			int port = ((IPEndPoint)listener.LocalEndpoint).Port;
			listener.Stop();
			host = Process.Start(new ProcessStartInfo("bash", "\"" + root + "/serve.sh\" \"" + Folder + "\" " + port)
				{ UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true });
			// Blocks until the server writes its first output line, which is taken as the sign
			// that it accepts requests.
			host.StandardOutput.ReadLine();
			url = "http://127.0.0.1:" + port + "/Default.aspx";
		}

		static string SourceFile([CallerFilePath] string path = "")
		{
			return path;
		}

		static void Copy(string from, string to)
		{
			Directory.CreateDirectory(to);
			foreach (string file in Directory.GetFiles(from))
				File.Copy(file, Path.Combine(to, Path.GetFileName(file)));
			foreach (string folder in Directory.GetDirectories(from))
				Copy(folder, Path.Combine(to, Path.GetFileName(folder)));
		}

		public string PathOf(string name)
		{
			return Path.Combine(Folder, name);
		}

		public string Get()
		{
			using (WebClient client = new WebClient())
				return client.DownloadString(url);
		}

		/// <summary>
		/// Posts the form as a browser does: the hidden fields of the last answer, then the given
		/// names and values.
		/// </summary>
		public string Post(string lastPage, params string[] fields)
		{
			NameValueCollection form = new NameValueCollection();
			// Matches inputs whose names start with two underscores, such as __VIEWSTATE, and
			// HTML-decodes their values as they appear in the page.
			foreach (Match hidden in Regex.Matches(lastPage, "name=\"(__\\w+)\" id=\"\\w+\" value=\"([^\"]*)\""))
				form[hidden.Groups[1].Value] = WebUtility.HtmlDecode(hidden.Groups[2].Value);
			// Fields alternate names and values, so ("a","1","b","2") sets a=1 and b=2 and
			// overrides any hidden field of the same name; an odd count throws at fields[i + 1].
			for (int i = 0; i < fields.Length; i += 2)
				form[fields[i]] = fields[i + 1];
			using (WebClient client = new WebClient())
				return Encoding.UTF8.GetString(client.UploadValues(url, form));
		}

		public static string Editor(string page)
		{
			// Takes the text after the newline that follows the opening textarea tag, up to the
			// closing tag; a page with no textarea gives an empty string.
			return WebUtility.HtmlDecode(Regex.Match(page, "<textarea[^>]*>\n(.*?)</textarea>", RegexOptions.Singleline).Groups[1].Value);
		}

		public void Dispose()
		{
			host.StandardInput.Close();
			host.WaitForExit();
			// Deletes the folder only after the server process has exited.
			Directory.Delete(Folder, true);
		}
	}
}
