// Stand-in for the outside HTML editor control, which can't be had here: a textarea that
// holds Html and takes the edited text back on postback.
using System.Collections.Specialized;
using System.Web;
using System.Web.UI;

namespace Telerik.WebControls
{
	public class RadEditor : Control, IPostBackDataHandler
	{
		public string Html
		{
			get { return (string)ViewState["Html"] ?? ""; }
			set { ViewState["Html"] = value; }
		}

		protected override void Render(HtmlTextWriter writer)
		{
			writer.Write("<textarea name=\"" + UniqueID + "\" rows=\"20\" cols=\"80\">\n" + HttpUtility.HtmlEncode(Html) + "</textarea>");
		}

		public bool LoadPostData(string postDataKey, NameValueCollection postCollection)
		{
			Html = postCollection[postDataKey];
			return false;
		}

		public void RaisePostDataChangedEvent()
		{
		}
	}
}
