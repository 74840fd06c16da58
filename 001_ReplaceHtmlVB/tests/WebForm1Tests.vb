Imports System.IO
Imports Xunit

''' <summary>
''' IClassFixture shares one Site, and so one server and one folder, across all tests here, so files
''' saved by one test stay for the others.
''' </summary>
Public Class WebForm1Tests
	Implements IClassFixture(Of Site)

	Private ReadOnly site As Site

	Public Sub New(ByVal site As Site)
		Me.site = site
	End Sub

	Private Function Load() As String
		Return site.Post(site.Get(), "ddlAvailableFiles", site.PathOf("a.htm"), "txtFromTag", "<!--s-->", "txtToTag", "<!--e-->", "btnLoad", "Load")
	End Function

	Private Function Save(ByVal fileName As String) As String
		' Posts from the page that Load returns, so the save follows a load of a.htm with the
		' markers <!--s--> and <!--e-->.
		Return site.Post(Load(), "editorMain", "<b>edited</b>", "txtNewFileName", fileName, "btnSave", "Save")
	End Function

	<Fact>
	Public Sub ListsThePageFilesOfItsFolder()
		Dim page As String = site.Get()
		For Each name As String In New String() {"a.htm", "b.html", "c.asp"}
			Assert.Contains("<option value=""" & site.PathOf(name) & """", page)
		Next
		Assert.DoesNotContain("d.txt", page)
	End Sub

	<Fact>
	Public Sub LoadsTheRegionBetweenTheLastStartTagAndTheFirstEndTag()
		Dim page As String = Load()
		' In a.htm the last <!--s--> sits just before region and the first <!--e--> sits just
		' after it.
		Assert.Equal("region", Site.Editor(page))
		Assert.Contains("value=""a.htm"" name=""txtNewFileName""", page)
	End Sub

	<Fact>
	Public Sub SavesHeaderEditedRegionAndFooterUnderANewName()
		Dim page As String = Save("saved.html")
		' The saved file keeps a.htm up to and including the last start tag and from the first end
		' tag onward, with the edit in between.
		Assert.Equal("<html><!--s-->old<!--s--><b>edited</b><!--e-->footer<!--e--></html>", File.ReadAllText(site.PathOf("saved.html")))
		Assert.Contains("<option value=""" & site.PathOf("saved.html") & """", page)
	End Sub

	<Fact>
	Public Sub AnEndTagBeforeTheStartTagLoadsNoRegionAndKeepsNoFooter()
		' Swapped markers: the first <!--s--> comes before the last <!--e-->, so no region lies
		' between them.
		Dim page As String = site.Post(Load(), "ddlAvailableFiles", site.PathOf("a.htm"), "txtFromTag", "<!--e-->", "txtToTag", "<!--s-->", "btnLoad", "Load")
		Assert.Equal("", Site.Editor(page))
		site.Post(page, "editorMain", "new", "txtNewFileName", "reversed.html", "btnSave", "Save")
		' The header runs through the last <!--e-->, then the edit follows, and nothing after that
		' tag is kept, not even </html>.
		Assert.Equal("<html><!--s-->old<!--s-->region<!--e-->footer<!--e-->new", File.ReadAllText(site.PathOf("reversed.html")))
	End Sub

	<Fact>
	Public Sub AFailedSaveKeepsTheEdits()
		' A 300-character name is longer than common file systems allow for a single name, so the
		' write fails.
		Dim page As String = Save(New String("a"c, 300) & ".htm")
		Assert.Contains("An error occured while saving.", page)
		Assert.Equal("<b>edited</b>", Site.Editor(page))
	End Sub

	<Fact>
	Public Sub AnEmptyFileNameSavesNothing()
		Dim files As Integer = Directory.GetFiles(site.PageFolder).Length
		Assert.DoesNotContain("not valid", Save(""))
		Assert.Equal(files, Directory.GetFiles(site.PageFolder).Length)
	End Sub

	<Theory>
	<InlineData("new.txt", "ReplaceHtmlVB/new.txt")>
	<InlineData("../x.htm", "x.htm")>
	Public Sub AnInvalidFileNameIsRefused(ByVal fileName As String, ByVal written As String)
		Assert.Contains("The file name is not valid.", Save(fileName))
		' The second argument is where the file would land, relative to Folder: the page folder
		' for a wrong extension, and its parent for ../x.htm.
		Assert.False(File.Exists(Path.Combine(site.Folder, written)))
	End Sub
End Class
