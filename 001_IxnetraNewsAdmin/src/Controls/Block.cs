/*
 * Builds a titled content box as an HTML table when it loads. SetTitles fills a title div with
 * either the plain title or a breadcrumb built from addTitlePath, ReplaceTags translates the title
 * and subtitle through Tx.Get, and GenerateTable lays out the rows and adds the table to the
 * control. Content is queued beforehand in ContentControls, one row per entry. Height and Width
 * stay -1 until they are set, and -1 selects the default layout.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Ixnetra.News.Resources;

namespace Ixnetra.News.Admin.Controls
{
	/// <summary>
	/// Summary description for Block.
	/// </summary>
	public class Block : BaseControl, INamingContainer
	{

		#region Protected Variables
		protected Label lblTitle = new Label();
		protected Label lblSubTitle = new Label();
		protected System.Web.UI.WebControls.Image Image1 = new System.Web.UI.WebControls.Image();
		/// <summary>
		/// Holds the breadcrumb entries in insertion order, mapping text to URL. ListDictionary
		/// rejects a duplicate text with ArgumentException.
		/// </summary>
		protected System.Collections.Specialized.ListDictionary _titlePath = new System.Collections.Specialized.ListDictionary();
		private HtmlGenericControl _titleDiv = new HtmlGenericControl("DIV");
		/// <summary>
		/// Replaced by a new table on each GenerateTable call.
		/// </summary>
		protected System.Web.UI.WebControls.Table Table1;
		#endregion

		#region Private Variables
		private int _height = -1;
		private int _width = -1;
		/// <summary>
		/// Numbers the IDs of blank-line labels so each one is distinct: label0, label1, and so on.
		/// </summary>
		private int _counter = 0;
		#endregion

		#region Public Variables
		/// <summary>
		/// Each entry is either a Control, shown in one cell, or a ControlCollection from
		/// AddMultiple, shown as one cell per control in the same row. Any other object type gets a
		/// row with only its leading empty cell.
		/// </summary>
		public ArrayList ContentControls = new ArrayList();
		#endregion

		#region Public Methods and Properties
		public string Title
		{
			get { return lblTitle.Text;}
			set { lblTitle.Text = value;}
		}
		public string Image
		{
			get {return Image1.ImageUrl;}
			set {Image1.ImageUrl = value;}
		}
		public string Subtitle
		{
			get { return lblSubTitle.Text;}
			set { lblSubTitle.Text = value;}
		}
		public int Height
		{
			get{ return _height;}
			set{ _height = value;}
		}
		public int Width
		{
			get{ return _width;}
			set{_width = value;}
		}
		public void InsertBlankLine()
		{
			Label label = new Label();
			label.ID = "label"+_counter.ToString();
			_counter++;
			label.Text = "&nbsp;";
			ContentControls.Add(label); 
		}
		/// <summary>
		/// Groups the controls so that GenerateTable places them side by side in a single content
		/// row.
		/// </summary>
		public void AddMultiple(params Control[] c)
		{
			System.Web.UI.ControlCollection cc = new System.Web.UI.ControlCollection(this);
			foreach (Control co in c)
				cc.Add(co);
			ContentControls.Add(cc);
		}
		#endregion

		#region Useful Functions

		private void Page_Load(object sender, System.EventArgs e)
		{
			SetTitles();
			ReplaceTags();
			GenerateTable();
		}

		/// <summary>
		/// A non-breaking space label always comes first in the div. When there are breadcrumb
		/// entries, the plain title is hidden and each entry becomes a translated link, with " &gt;
		/// " between links but not after the last one. For example, three entries give link &gt;
		/// link &gt; link.
		/// </summary>
		private void SetTitles()
		{
			lblTitle.CssClass = "titulos";
			lblSubTitle.CssClass = "11pt-negro";

			Label labelEspacio = new Label();
			labelEspacio.CssClass = "titulos";
			labelEspacio.Text = "&nbsp;";
			_titleDiv.Controls.Add(labelEspacio);

			if (_titlePath.Count == 0)
				_titleDiv.Controls.Add(lblTitle);
			else
			{
				lblTitle.Visible = false;
				int cont=0;
				foreach (System.Collections.DictionaryEntry o in _titlePath)
				{
					HyperLink link  = new HyperLink();
					link.CssClass = "titulos";
					link.Text = Tx.Get((string)o.Key);
					link.NavigateUrl = (string)o.Value;
					_titleDiv.Controls.Add(link);
					cont++;
					if (cont<_titlePath.Count)
					{
						Label label = new Label();
						label.CssClass="titulos";
						label.Text = " > ";
						_titleDiv.Controls.Add(label);
					}
				}
			}
		}

		private void ReplaceTags()
		{
			lblTitle.Text = Tx.Get(lblTitle.Text);
			lblSubTitle.Text = Tx.Get(lblSubTitle.Text);
		}

		/// <summary>
		/// The title row appears only when there is a title or a breadcrumb. Without a fixed
		/// height, a separator row follows: 1px high inside another Block and 2px otherwise. Next,
		/// the image and subtitle share a row, and the second cell of the row after that holds the
		/// inner content table.
		/// </summary>
		private void GenerateTable()
		{
			Table1 = new Table();
			if (_width != -1)
			{
				// Here the width is written without a unit, while the scrolling div below adds px.
				Table1.Style.Add("width", _width.ToString());
			}
			else
			{
				Table1.Style.Add("width", "100%");
			}
			Table1.CellPadding = 0;
			Table1.CellSpacing = 0;
			TableRow tr;
			//Agrego fila 0
			if (lblTitle.Text != string.Empty || _titlePath.Count>0)
			{
				tr = new TableRow();
				Table1.Rows.Add(tr);
				TableCell tc0 = new TableCell();
				tc0.ColumnSpan = 2;
				tr.Cells.Add(tc0);
				tc0.Controls.Add(_titleDiv);
			}

			if (_height == -1)
			{
				//Agrego linea separadora
				tr = new TableRow();
				Table1.Rows.Add(tr);
				TableCell tc0 = new TableCell();
				tc0.CssClass="linea_princ";
				if (this.IsInsideAnotherBlock(this))
					tc0.Style.Add("height",  "1px");
				else
					tc0.Style.Add("height",  "2px");
				tc0.ColumnSpan = 4;
				tr.Cells.Add(tc0);
			}

			//Agrego fila 1
			tr = new TableRow();
			Table1.Rows.Add(tr);
			TableCell tc = new TableCell();
			if (Image1.ImageUrl!="")
				tc.Controls.Add(Image1);
			tr.Cells.Add(tc);
			tc = new TableCell();
			tc.Controls.Add(lblSubTitle);
			tr.Cells.Add(tc);


			//agrego fila 3
			tr = new TableRow();
			Table1.Rows.Add(tr);
			tc = new TableCell();
			tr.Cells.Add(tc);
			tc = new TableCell();
			tr.Cells.Add(tc);
			
			//creo una nueva tabla para agregarla al final a la primer tabla
			Table t2 = new Table();
			t2.Style.Add("width", "100%");
			//Si tengo una altura especifica tengo que meter la tabla dentro de un DIV
			if (_height != -1)
			{
				HtmlGenericControl d = new HtmlGenericControl("div");
				d.Style.Add("height", _height.ToString()+"px");
				if (_width != -1)
					d.Style.Add("width", _width.ToString()+"px");
				d.Style.Add("overflow", "auto");
				d.Style.Add("border-width", "2px");
				d.Style.Add("border-style", "Inset");
				d.Controls.Add(t2);
				t2.CellPadding=0;
				t2.CellSpacing=0;
				tc.Controls.Add(d);
			}
			else
				tc.Controls.Add(t2);
			//contenido de la tabla secundaria
			foreach(object o in ContentControls)
			{
				tr = new TableRow();
				t2.Rows.Add(tr);
				tr.VerticalAlign = VerticalAlign.Top;
				tc = new TableCell();
				tr.Cells.Add(tc);
				// Each content row starts with an empty cell before its content cells.
				if (o is Control)
				{
					SetDefaultCSS((Control)o);
					tc = new TableCell();
					tr.Cells.Add(tc);
					tc.Controls.Add((Control)o);
					tr.Cells.Add(tc);
				}
				else if (o is System.Web.UI.ControlCollection)
				{
					foreach (Control c in (System.Web.UI.ControlCollection)o)
					{
						SetDefaultCSS(c);
						tc = new TableCell();
						tr.Cells.Add(tc);
						tc.Controls.Add(c);
						tr.Cells.Add(tc);
					}
				}
			}

			this.Controls.Add(Table1);
		}

		/// <summary>
		/// Sets a default class only when none is set: "texto" for labels, check boxes and buttons,
		/// and "link" for hyperlinks.
		/// </summary>
		private void SetDefaultCSS(Control co)
		{
			if (co is Label)
			{
				if (((Label)co).CssClass == string.Empty)
					((Label)co).CssClass="texto";
			}
			else if (co is CheckBox)
			{
				if (((CheckBox)co).CssClass == string.Empty)
					((CheckBox)co).CssClass="texto";
			}

			else if (co is Button)
			{
				if (((Button)co).CssClass == string.Empty)
					((Button)co).CssClass="texto";
			}

			else if (co is HyperLink)
			{
				if (((HyperLink)co).CssClass == string.Empty)
					((HyperLink)co).CssClass="link";
			}
				
		}


		/// <summary>
		/// Walks up the parent chain by recursion. It returns true as soon as an ancestor is a
		/// Block other than this one, and false on reaching the root. The while runs at most once
		/// because its body returns.
		/// </summary>
		private bool IsInsideAnotherBlock(Control c)
		{
			if (c is Block && !c.Equals(this))
				return true;
			//si llego al form entonces no es interno
			while (c.Parent != null)
				return this.IsInsideAnotherBlock(c.Parent);
			return false;
		}

		public void addTitlePath(string text, string url)
		{
			_titlePath.Add(text, url);
		}

		public void clearTitlePath()
		{
			_titlePath.Clear();
		}

		#endregion

		#region Web Form Designer generated code
		/// <summary>
		/// InitializeComponent runs before base.OnInit, so anything it wires up is in place before
		/// Init handlers fire.
		/// </summary>
		protected override void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
			
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
		}
		#endregion


	}
}
