/*
 * Drives the ReplaceHtml page over HTTP. One Site is shared by all tests in the class. A load post
 * picks a.htm with <!--s--> and <!--e--> as the region tags, and a save post sends an edited
 * region under a new file name. Results are read from the returned page and from files written
 * into the site folder, which keeps earlier tests' saves.
 */
using System.IO;
using Xunit;

namespace ReplaceHtml.Tests
{
	public class DefaultTests : IClassFixture<Site>
	{
		readonly Site site;

		public DefaultTests(Site site)
		{
			this.site = site;
		}

		string Load()
		{
			// Posts on a fresh GET, so the hidden page-state fields come from the first page.
			return site.Post(site.Get(), "ddlAvailableFiles", site.PathOf("a.htm"), "txtFromTag", "<!--s-->", "txtToTag", "<!--e-->", "btnLoad", "Load");
		}

		string Save(string fileName)
		{
			// Posts on the answer to Load, so the page already holds the loaded region when the
			// editor text is replaced.
			return site.Post(Load(), "editorMain", "<b>edited</b>", "txtNewFileName", fileName, "btnSave", "Save");
		}

		[Fact]
		public void ListsThePageFilesOfTheFolder()
		{
			string page = site.Get();
			foreach (string name in new[] { "a.htm", "b.html", "c.asp" })
				Assert.Contains("<option value=\"" + site.PathOf(name) + "\"", page);
			Assert.DoesNotContain("d.txt", page);
		}

		[Fact]
		public void LoadsTheRegionBetweenTheLastStartTagAndTheFirstEndTag()
		{
			string page = Load();
			// a.htm holds "old" after its first start tag and "footer" before its last end tag;
			// between the last <!--s--> and the first <!--e--> lies only "region".
			Assert.Equal("region", Site.Editor(page));
			// The new-file-name box is filled with the loaded file's name.
			Assert.Contains("value=\"a.htm\" name=\"txtNewFileName\"", page);
		}

		[Fact]
		public void SavesHeaderEditedRegionAndFooterUnderANewName()
		{
			string page = Save("saved.html");
			// The file keeps everything up to and including the last start tag and everything from
			// the first end tag on, with the edited text in between.
			Assert.Equal("<html><!--s-->old<!--s--><b>edited</b><!--e-->footer<!--e--></html>", File.ReadAllText(site.PathOf("saved.html")));
			Assert.Contains("<option value=\"" + site.PathOf("saved.html") + "\"", page);
		}

		[Fact]
		public void AnEndTagBeforeTheStartTagLoadsNoRegionAndKeepsNoFooter()
		{
			// With the tags swapped, the start tag is <!--e--> and the end tag is <!--s-->; the
			// last <!--e--> lies after every <!--s-->, so no region is found.
			string page = site.Post(Load(), "ddlAvailableFiles", site.PathOf("a.htm"), "txtFromTag", "<!--e-->", "txtToTag", "<!--s-->", "btnLoad", "Load");
			Assert.Equal("", Site.Editor(page));
			site.Post(page, "editorMain", "new", "txtNewFileName", "reversed.html", "btnSave", "Save");
			// The whole file up to the last <!--e--> stays as the header and nothing after it is
			// kept, so "</html>" is lost and the new text ends the file.
			Assert.Equal("<html><!--s-->old<!--s-->region<!--e-->footer<!--e-->new", File.ReadAllText(site.PathOf("reversed.html")));
		}

		[Fact]
		public void AFailedSaveKeepsTheEdits()
		{
			// The 304-character name is expected to make the save fail; the editor must still show
			// the posted text.
			string page = Save(new string('a', 300) + ".htm");
			Assert.Contains("An error occured while saving.", page);
			Assert.Equal("<b>edited</b>", Site.Editor(page));
		}

		[Fact]
		public void AnEmptyFileNameSavesNothing()
		{
			// Counts files rather than naming them, because other tests' saves may already be in
			// the shared folder.
			int files = Directory.GetFiles(site.Folder).Length;
			Assert.DoesNotContain("error", Save(""));
			Assert.Equal(files, Directory.GetFiles(site.Folder).Length);
		}

		[Fact]
		public void AnUnsupportedExtensionIsRefused()
		{
			// ".txt" is not among the listed page types, so the save is refused and no file
			// appears.
			Assert.Contains("the file type is not supported.", Save("new.txt"));
			Assert.False(File.Exists(site.PathOf("new.txt")));
		}
	}
}
