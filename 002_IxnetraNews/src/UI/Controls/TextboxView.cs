/*
 * Shows a Textbox model's RTF in a borderless RichTextBox that fills the view minus a zoom-based
 * margin. Text flows both ways: loading and CONTROL_CHANGED copy the model's RTF into the box, and
 * user edits copy the box's RTF back into the model. The bUpdating flag is raised around each
 * model-to-box copy, so the TextChanged it triggers is not written back.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Ixnetra.News.UI.Controls
{
    /// <summary>
    /// Summary description for TextboxView.
    /// </summary>
    public class TextboxView : BaseControlView
    {
        private System.Windows.Forms.RichTextBox richTextBox1;
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="Control">Asociated Control Data View</param>
        public TextboxView(BaseControl Control): base(Control)
        {
            InitializeComponent();
            // The base constructor already made the window (CreateGraphics), and Mono raises no
            // Load for a control whose window exists before it is shown: the content is loaded here.
            TextboxView_Load(this, EventArgs.Empty);
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        private void InitializeComponent()
        {
            this.richTextBox1 = new System.Windows.Forms.RichTextBox();
            this.SuspendLayout();
            // 
            // richTextBox1
            // 
            this.richTextBox1.BackColor = System.Drawing.SystemColors.Window;
            this.richTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.richTextBox1.Font = new System.Drawing.Font("Verdana", 15F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, ((System.Byte)(0)));
            this.richTextBox1.Location = new System.Drawing.Point(1, 1);
            this.richTextBox1.Name = "richTextBox1";
            this.richTextBox1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None;
            this.richTextBox1.Size = new System.Drawing.Size(216, 176);
            this.richTextBox1.TabIndex = 0;
            this.richTextBox1.Text = "richTextBox1 es el contenido de este texto";
            this.richTextBox1.TextChanged += new System.EventHandler(this.richTextBox1_TextChanged);
            // 
            // TextboxView
            // 
            this.BackColor = System.Drawing.SystemColors.Control;
            this.Controls.Add(this.richTextBox1);
            this.Name = "TextboxView";
            this.Size = new System.Drawing.Size(264, 208);
            this.Resize += new System.EventHandler(this.TextboxView_Resize);
            this.Load += new System.EventHandler(this.TextboxView_Load);
            this.ResumeLayout(false);

        }
		#endregion

		bool bUpdating	= false;

		#region [BaseControlView]
		private void TextboxView_Load(object sender, System.EventArgs e)
		{
			bUpdating	= true;
			this.richTextBox1.Rtf	= ((Textbox)Content).RTFText;
			// The layout runs after the RTF is set so the new text gets the current zoom and
			// margins.
			this.TextboxView_Resize(null, null);
			bUpdating	= false;
		}

		private void TextboxView_Resize(object sender, System.EventArgs e)
		{
			float zoom		= this.richTextBox1.ZoomFactor;
			// The box zoom follows the view's Zoom, and the previous factor adds nothing because
			// it is multiplied by zero.
			this.richTextBox1.ZoomFactor	= this.Zoom + 0 * zoom;
			// The margin is Zoom truncated, with a floor of 1. For example, Zoom 2.5 gives a
			// margin of 2, and a 264x208 view puts a 260x204 box at (2,2). Zoom 0.5 truncates to 0
			// and becomes 1.
			int margin		= (int)this.Zoom;
			if ( margin < 1 )
			{
				margin = 1;
			}
			this.richTextBox1.Size			= new Size(this.Width - 2*margin, this.Height - 2*margin);
			this.richTextBox1.Location		= new Point(margin, margin);
		}

		protected override void Control_Notify(NotifyEnum Notification)
		{
			base.Control_Notify(Notification);
			switch(Notification)
			{
				case NotifyEnum.CONTROL_CHANGED:
					// The box is reloaded only when the model's RTF differs from what it already
					// shows.
					if ( ((Textbox)Content).RTFText != this.richTextBox1.Rtf )
					{
						bUpdating	= true;
						this.richTextBox1.Rtf = ((Textbox)Content).RTFText;
						this.TextboxView_Resize(null, null);
						bUpdating	= false;
					}
					break;
				// A page view change can alter Zoom, so only the layout is redone.
				case NotifyEnum.PAGE_VIEW_CHANGED:
					this.TextboxView_Resize(null, null);
					break;
			}
		}
		#endregion

		private void richTextBox1_TextChanged(object sender, System.EventArgs e)
		{
			// Only user edits reach the model; copies made while bUpdating is set are ignored.
			if ( !this.bUpdating )
			{
				((Textbox)Content).RTFText	= this.richTextBox1.Rtf;
			}
		}
	}
}
