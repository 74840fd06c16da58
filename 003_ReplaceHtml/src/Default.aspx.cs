using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.IO;

namespace ReplaceHtml
{
	/// <summary>
	/// Page for editing the region between two tags of an HTML file.
	/// </summary>
	public class Default : System.Web.UI.Page
	{
		/// <summary>
		/// The directory in which files are listed and saved
		/// </summary>
		private const string directoryToSearch = ".";

		#region Web controls

		/// <summary>
		///	Drop-down with a list of all HTML files in the current directory
		/// </summary>
		protected System.Web.UI.WebControls.DropDownList ddlAvailableFiles;

		/// <summary>
		/// Loads the currently selected file in the drop-down control
		/// </summary>
		protected System.Web.UI.WebControls.Button btnLoad;

		/// <summary>
		/// Saves the HTML section to the current directory
		/// </summary>
		protected System.Web.UI.WebControls.Button btnSave;

		/// <summary>
		/// The name for the new file, which will be saved
		/// </summary>
		protected System.Web.UI.WebControls.TextBox txtNewFileName;
		
		/// <summary>
		/// The name of the start tag for the region that will be replaced
		/// </summary>
		protected System.Web.UI.WebControls.TextBox txtFromTag;

		/// <summary>
		/// The name of the end tag for the region that will be replaced
		/// </summary>
		protected System.Web.UI.WebControls.TextBox txtToTag;

		/// <summary>
		/// The RadEditor control, which will hold the editable region of the page.
		/// </summary>
		protected Telerik.WebControls.RadEditor editorMain;

		#endregion

		#region Class code. Page load, fill controls etc.

		/// <summary>
		/// Page load - populate the drop-down
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!Page.IsPostBack)
				InitFiles();
		}

		/// <summary>
		/// Lists the files of the current directory that match
		/// the search patterns.
		/// </summary>
		void InitFiles()
		{
			ddlAvailableFiles.Items.Clear();
			for(int i = 0; i < searchPatterns.Length; i++)
			{
				string [] fileNames = Directory.GetFiles(Server.MapPath(directoryToSearch), searchPatterns[i]);
				for(int j = 0; j < fileNames.Length; j++)
					if(String.Compare("*" + Path.GetExtension(fileNames[j]), searchPatterns[i], true) == 0)
						ddlAvailableFiles.Items.Add(new ListItem(fileNames[j]));
			}
		}
		#endregion


		#region Web Form Designer generated code

		/// <summary>
		/// Raise OnInit event
		/// </summary>
		/// <param name="e">eventargs</param>
		override protected void OnInit(EventArgs e)
		{

			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			btnLoad.Click += new EventHandler(btnLoad_Click);
			btnSave.Click += new EventHandler(btnSave_Click);
			this.Load += new EventHandler(Page_Load);

		}
		#endregion

		/// <summary>
		/// Reads the settings from the current file in the
		/// drop-down control and loads its content into the editor
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnLoad_Click(object sender, System.EventArgs e)
		{
			// no item so far?
			if(ddlAvailableFiles.SelectedIndex < 0)
				return;
					
			// no file to read?
			if(!File.Exists(ddlAvailableFiles.SelectedItem.Value))
				return;
				
			string strHtml = "";
			StreamReader srcFile;

			// read the whole file			
			try
			{
				srcFile = File.OpenText(ddlAvailableFiles.SelectedItem.Value);
				strHtml = srcFile.ReadToEnd();
				srcFile.Close();			
			}
			catch(Exception ex)
			{
				Response.Write("The following error occured: " + ex.Message);
				return;
			}			
	
			// the start tag is searched from the end, the end tag from the beginning
			int intStart = strHtml.LastIndexOf(this.txtFromTag.Text);
			if(intStart >= 0)
				intStart += this.txtFromTag.Text.Length;
			int intEnd = strHtml.IndexOf(this.txtToTag.Text);

			// keep header and footer only for valid positions
			if(intStart > 0 && intStart < strHtml.Length)
				ViewState["CurrentHeader"] = strHtml.Substring(0, intStart);
			else
				ViewState["CurrentHeader"] = "";

			if(intEnd - intStart > 0 && intEnd - intStart < strHtml.Length - intStart)
				ViewState["CurrentFooter"] = strHtml.Substring(intEnd);
			else 
				ViewState["CurrentFooter"] = "";

			if(intStart > 0 && intEnd - intStart > 0 && intEnd < strHtml.Length)
				ViewState["CurrentFooter"] = strHtml.Substring(intEnd);
			else 
				ViewState["CurrentFooter"] = "";

			if(intStart > 0 && intEnd - intStart > 0 && intEnd - intStart < strHtml.Length - intStart)
				this.editorMain.Html = strHtml.Substring(intStart, intEnd - intStart);
			else
				this.editorMain.Html = "";

			// suggest the current file name for saving
			this.txtNewFileName.Text = Path.GetFileName(ddlAvailableFiles.SelectedItem.Value);
		}

		/// <summary>
		/// Saves the content of the editor to a new file
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnSave_Click(object sender, System.EventArgs e)
		{
			// no file name, no save
			if(this.txtNewFileName.Text == "")
				return;
			
			// this is our header
			string strHeader = "";
			string strFooter = "";
			if(ViewState["CurrentHeader"] != null)
				strHeader = ViewState["CurrentHeader"].ToString();

			// and that is our footer
			if(ViewState["CurrentFooter"] != null)
				strFooter = ViewState["CurrentFooter"].ToString();

			try
			{
				// only file types from the search patterns are written
				string strFileName = Path.GetFileName(this.txtNewFileName.Text);
				if(!HasSearchedExtension(strFileName))
				{
					Response.Write("An error occured while saving. Error details: the file type is not supported.");
					return;
				}

				// save to the current directory
				StreamWriter swFile = File.CreateText(Server.MapPath(directoryToSearch) + Path.DirectorySeparatorChar + strFileName);

				// and just write in one shot
				swFile.Write(strHeader + editorMain.Html + strFooter);
				swFile.Close();

				// update the drop-down list
				InitFiles();
			}
			catch(Exception ex)
			{
				Response.Write("An error occured while saving. Error details: " + ex.Message);
				return;
			}	
			
			// clean garbage
			this.editorMain.Html = "";
			this.txtNewFileName.Text = "";
		}	
		
		/// <summary>
		/// Tells whether the extension of a file name is one of the search patterns
		/// </summary>
		/// <param name="fileName">the file name</param>
		/// <returns>true if the extension is listed</returns>
		private bool HasSearchedExtension(string fileName)
		{
			string strPattern = "*" + Path.GetExtension(fileName);
			for(int i = 0; i < searchPatterns.Length; i++)
				if(String.Compare(strPattern, searchPatterns[i], true) == 0)
					return true;
			return false;
		}

		/// <summary>
		/// set the extensions you are looking for
		/// </summary>
		string [] searchPatterns = new string [] {"*.asp", "*.htm", "*.html"};
	}
}
