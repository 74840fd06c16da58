Option Strict On
Option Explicit On 

Imports Telerik.WebControls

Imports System.Web
Imports System.IO
Imports System.IO.Directory
Imports System.IO.Path

Namespace ReplaceHtmlVB
	''' <summary>
	''' Lists the .asp, .htm and .html files in the page's own folder, loads the chosen one and
	''' splits it around two marker strings from text boxes. The part up to and including the last
	''' start marker becomes the header, and the part from the first end marker on becomes the
	''' footer; both are kept in ViewState, and the text between them goes into the editor. Saving
	''' joins header, edited text and footer into a file in that folder, named by a text box, and
	''' then refreshes the list. If no load has run on this page first, header and footer are empty.
	''' </summary>
	Public Class WebForm1
		Inherits System.Web.UI.Page

		''' <summary>
		''' These patterns set the drop-down order, and the exact extension checks compare "*" plus
		''' a file's extension against them case-sensitively.
		''' </summary>
		Private searchPatterns() As String = New String() {"*.asp", "*.htm", "*.html"}
		Const directoryToSearch As String = "."

		Protected ddlAvailableFiles As System.Web.UI.WebControls.DropDownList
		Protected txtNewFileName As System.Web.UI.WebControls.TextBox
		Protected txtFromTag As System.Web.UI.WebControls.TextBox
		Protected txtToTag As System.Web.UI.WebControls.TextBox

#Region " Web Form Designer Generated Code "

		'This call is required by the Web Form Designer.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

		End Sub
		Protected WithEvents btnLoad As System.Web.UI.WebControls.Button
		Protected editorMain As Telerik.WebControls.RadEditor
		Protected WithEvents btnSave As System.Web.UI.WebControls.Button

		'NOTE: The following procedure is required by the Web Form Designer
		'It can be modified using the Web Form Designer.  
		'Do not modify it using the code editor.
		Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
			'CODEGEN: This method call is required by the Web Form Designer
			'Do not modify it using the code editor.
			InitializeComponent()
		End Sub

#End Region

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
			' Only the first request fills the list; on postbacks the items come back from view
			' state, so the selection survives.
			If Me.Page.IsPostBack = False Then
				InitFiles()
			End If
		End Sub

		Private Sub InitFiles()
			Me.ddlAvailableFiles.Items.Clear()

			Dim j As Integer
			For j = 0 To searchPatterns.Length - 1
				' GetFiles returns full paths, and those paths become each item's text and value,
				' which the load handler opens directly.
				Dim fileNames As String() = Directory.GetFiles(Server.MapPath(directoryToSearch), searchPatterns(j))
				Dim fileIndex As Integer
				For fileIndex = 0 To fileNames.Length - 1
					' A pattern with a three-letter extension such as "*.htm" also matches ".html"
					' files, so this exact check stops them being listed twice.
					If "*" + System.IO.Path.GetExtension(fileNames(fileIndex)) = searchPatterns(j) Then
						Me.ddlAvailableFiles.Items.Add(New System.Web.UI.WebControls.ListItem(fileNames(fileIndex)))
					End If
				Next fileIndex
			Next j
		End Sub

		Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
			If ddlAvailableFiles.SelectedIndex < 0 Then Exit Sub

			If File.Exists(ddlAvailableFiles.SelectedItem.Value) = False Then
				Exit Sub
			End If

			' The file must still exist and resolve inside the site folder, since a posted value
			' is not guaranteed to be one of the listed paths.
			If IsInSiteFolder(ddlAvailableFiles.SelectedItem.Value) = False Then
				Exit Sub
			End If

			Dim content As String = ""
			Try
				Dim sr As StreamReader = File.OpenText(ddlAvailableFiles.SelectedItem.Value)
				content = sr.ReadToEnd()
				sr.Close()
			Catch ex As Exception
				Response.Write("The following error occured: " + ex.Message)
				Exit Sub
			End Try

			' Example: with content "<a>X</b>", start "<a>" and end "</b>", topCut is 0+3=3 and
			' bottomCut is 4, giving header "<a>", middle "X" and footer "</b>"; a missing start
			' marker leaves topCut at -1.
			Dim topCut As Integer = content.LastIndexOf(Me.txtFromTag.Text)
			If topCut >= 0 Then
				topCut += Me.txtFromTag.Text.Length
			End If
			Dim bottomCut As Integer = content.IndexOf(Me.txtToTag.Text)

			If topCut > 0 AndAlso topCut < content.Length Then
				Me.ViewState("CurrentHeader") = content.Substring(0, topCut)
			Else
				Me.ViewState("CurrentHeader") = ""
			End If

			If bottomCut - topCut > 0 AndAlso bottomCut - topCut < content.Length - topCut Then
				Me.ViewState("CurrentFooter") = content.Substring(bottomCut)
			Else
				Me.ViewState("CurrentFooter") = ""
			End If

			' The footer is kept only when the start marker was found and the end marker begins
			' after its end.
			If topCut > 0 AndAlso bottomCut - topCut > 0 AndAlso bottomCut < content.Length Then
				Me.ViewState("CurrentFooter") = content.Substring(bottomCut)
			Else
				Me.ViewState("CurrentFooter") = ""
			End If

			' Because IndexOf finds the first end marker, an end marker lying before the last
			' start marker leaves the editor empty.
			If topCut > 0 AndAlso bottomCut - topCut > 0 AndAlso bottomCut - topCut < content.Length - topCut Then
				Me.editorMain.Html = content.Substring(topCut, bottomCut - topCut)
			Else
				Me.editorMain.Html = ""
			End If

			' Only the bare name is kept, because the save handler rebuilds the path inside the
			' searched folder.
			Me.txtNewFileName.Text = System.IO.Path.GetFileName(ddlAvailableFiles.SelectedItem.Value)
		End Sub

		Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
			If Me.txtNewFileName.Text = "" Then Exit Sub

			Dim hdr As String = ""
			Dim ftr As String = ""

			If Not Me.ViewState("CurrentHeader") Is Nothing Then
				hdr = Me.ViewState("CurrentHeader").ToString()
			End If

			If Not Me.ViewState("CurrentFooter") Is Nothing Then
				ftr = Me.ViewState("CurrentFooter").ToString()
			End If

			Try
				' GetFullPath inside IsInSiteFolder resolves any ".." in the typed name, so names
				' that climb out of the folder are rejected.
				Dim newFilePath As String = Server.MapPath(directoryToSearch) & System.IO.Path.DirectorySeparatorChar & Me.txtNewFileName.Text
				If IsInSiteFolder(newFilePath) = False OrElse HasPageExtension(newFilePath) = False Then
					Response.Write("The file name is not valid.")
					Exit Sub
				End If

				' CreateText overwrites an existing file of the same name.
				Dim sw As StreamWriter = File.CreateText(newFilePath)
				sw.Write(hdr & Me.editorMain.Html & ftr)
				sw.Close()

				InitFiles()

			Catch ex As Exception
				Response.Write("An error occured while saving. Error details: " + ex.Message)
				Exit Sub
			End Try

			' Fields are cleared only after a successful save, while the header and footer stay in
			' ViewState for the next save.
			Me.editorMain.Html = ""
			Me.txtNewFileName.Text = ""
		End Sub

		Private Function IsInSiteFolder(ByVal filePath As String) As Boolean
			' The trailing separator stops a sibling folder that shares the prefix from matching,
			' and the length test rejects the base folder itself; case is ignored.
			Dim baseFolder As String = System.IO.Path.GetFullPath(Server.MapPath(directoryToSearch))
			If Not baseFolder.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
				baseFolder = baseFolder & System.IO.Path.DirectorySeparatorChar
			End If
			Dim fullPath As String = System.IO.Path.GetFullPath(filePath)
			Return fullPath.Length > baseFolder.Length AndAlso String.Compare(fullPath, 0, baseFolder, 0, baseFolder.Length, True) = 0
		End Function

		Private Function HasPageExtension(ByVal filePath As String) As Boolean
			Dim j As Integer
			For j = 0 To searchPatterns.Length - 1
				If "*" + System.IO.Path.GetExtension(filePath) = searchPatterns(j) Then
					Return True
				End If
			Next j
			Return False
		End Function
	End Class
End Namespace
