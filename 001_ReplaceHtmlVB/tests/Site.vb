Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' A temporary copy of the site with files of its own, served by serve.sh on a free port
''' until it is disposed. The page's folder is PageFolder.
''' </summary>
Public NotInheritable Class Site
	Implements IDisposable

	''' <summary>
	''' Random name under the system temp folder, so each fixture gets a fresh tree and Copy never
	''' meets existing files.
	''' </summary>
	Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
	Private ReadOnly host As Process
	Private ReadOnly url As String

	Public Sub New()
		' SourceFile yields the compile-time path of this source file, and two levels up from its
		' folder is the directory that holds both 001_ReplaceHtmlVB and serve.sh.
		Dim root As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(SourceFile()), "..", ".."))
		Copy(Path.Combine(root, "001_ReplaceHtmlVB", "src"), Folder)
		' Two start and two end markers, so the tests can check which occurrence of each marker
		' the page picks.
		File.WriteAllText(PathOf("a.htm"), "<html><!--s-->old<!--s-->region<!--e-->footer<!--e--></html>")
		For Each name As String In New String() {"b.html", "c.asp", "d.txt"}
			File.WriteAllText(PathOf(name), "<p>" & name & "</p>")
		Next

		' Binding port 0 lets the system pick a free port, and the listener is stopped so the host
		' process can bind that port itself.
		Dim listener As New TcpListener(IPAddress.Loopback, 0)
		listener.Start()
		Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
		listener.Stop()
		Dim start As New ProcessStartInfo("bash", """" & root & "/serve.sh"" """ & Folder & """ " & port)
		start.UseShellExecute = False
		start.RedirectStandardInput = True
		start.RedirectStandardOutput = True
		host = Process.Start(start)
		' Blocks until the host writes its first output line, so the constructor returns only
		' after that point.
		host.StandardOutput.ReadLine()
		url = "http://127.0.0.1:" & port & "/ReplaceHtmlVB/WebForm1.aspx"
	End Sub

	Private Shared Function SourceFile(<CallerFilePath> Optional path As String = "") As String
		Return path
	End Function

	''' <summary>
	''' Copies files and subfolders recursively, and File.Copy is called without overwrite, so an
	''' existing target throws.
	''' </summary>
	Private Shared Sub Copy(ByVal source As String, ByVal target As String)
		Directory.CreateDirectory(target)
		For Each file As String In Directory.GetFiles(source)
			System.IO.File.Copy(file, Path.Combine(target, Path.GetFileName(file)))
		Next
		For Each folder As String In Directory.GetDirectories(source)
			Copy(folder, Path.Combine(target, Path.GetFileName(folder)))
		Next
	End Sub

	Public ReadOnly Property PageFolder As String
		Get
			Return Path.Combine(Folder, "ReplaceHtmlVB")
		End Get
	End Property

	Public Function PathOf(ByVal name As String) As String
		Return Path.Combine(PageFolder, name)
	End Function

	Public Function [Get]() As String
		Using client As New WebClient()
			Return client.DownloadString(url)
		End Using
	End Function

	''' <summary>
	''' Posts the form as a browser does: the hidden fields of the last answer, then the given
	''' names and values.
	''' </summary>
	Public Function Post(ByVal lastPage As String, ByVal ParamArray fields() As String) As String
		Dim form As New NameValueCollection()
		' Takes each hidden field whose name starts with two underscores, such as view state,
		' HTML-decoding its value as attribute values are encoded.
		For Each hidden As Match In Regex.Matches(lastPage, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
			form(hidden.Groups(1).Value) = WebUtility.HtmlDecode(hidden.Groups(2).Value)
		Next
		' Fields come as name and value pairs, and a name that matches a hidden field replaces
		' that field's value.
		For i As Integer = 0 To fields.Length - 1 Step 2
			form(fields(i)) = fields(i + 1)
		Next
		Using client As New WebClient()
			Return Encoding.UTF8.GetString(client.UploadValues(url, form))
		End Using
	End Function

	Public Shared Function Editor(ByVal page As String) As String
		' Singleline lets the lazy group span lines up to the first closing tag, the newline after
		' the opening tag is skipped, and a page with no textarea yields an empty string.
		Return WebUtility.HtmlDecode(Regex.Match(page, "<textarea[^>]*>\n(.*?)</textarea>", RegexOptions.Singleline).Groups(1).Value)
	End Function

	Public Sub Dispose() Implements IDisposable.Dispose
		' The process is waited for before the folder is deleted, so the tree is removed only
		' after the host has exited.
		host.StandardInput.Close()
		host.WaitForExit()
		Directory.Delete(Folder, True)
	End Sub
End Class
