using System;
using System.Collections;
using System.Web;
using System.Web.UI;

namespace Ixnetra.News.Admin.MasterPages
{
	///<summary>
	///	Root of a page built on the site template: loads the template control and puts each
	///	Content into the template's Region of the same ID, replacing what that Region holds.
	///</summary>
	public class ContentContainer : Control
	{
		private string _masterPageFile = "~/Controls/SiteTemplate.ascx";
		private ArrayList _contents = new ArrayList();

		public string MasterPageFile
		{
			get {return _masterPageFile;}
			set {_masterPageFile = value;}
		}

		/// <summary>
		/// Contents wait for the template; the text between them is dropped.
		/// </summary>
		protected override void AddParsedSubObject(object obj)
		{
			if (obj is Content)
				_contents.Add(obj);
		}

		protected override void OnInit(EventArgs e)
		{
			Control template = Page.LoadControl(_masterPageFile);
			template.ID = "Template";
			foreach (Content content in _contents)
			{
				Region region = template.FindControl(content.ID) as Region;
				if (region == null)
					throw new Exception("NEWS: Region '" + content.ID + "' not found in " + _masterPageFile);
				// Relative URLs in the content stay relative to the page, not to the template.
				content._templateSourceDirectory = this.TemplateSourceDirectory;
				region.Controls.Clear();
				region.Controls.Add(content);
			}
			this.Controls.Add(template);
			base.OnInit(e);
		}
	}
}
