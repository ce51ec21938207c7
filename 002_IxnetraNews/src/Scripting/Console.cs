/*
 * A Windows Forms script console with an editable command pane, read-only results and errors
 * panes, a toolbar to create, open, save, play, record and stop scripts, and a status bar showing
 * state and caret position. Run builds a new Parser on Host from the whole script or the selected
 * part, executes it, and publishes the console as the static Current while it runs. Echo and Error
 * append to the panes and raise OutputText and OutputError, and Clear raises OutputCleared. Edits
 * set changed, which adds an asterisk to the window title, and CheckChanges asks before unsaved
 * text is discarded. Host must be assigned before running, recording, stopping a recording or
 * closing, because those paths dereference Host.Application.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using System.IO;
using System.Text;

using Ixnetra.News;
using Ixnetra.News.Client;
using Ixnetra.News.Resources;
using Ixnetra.News.Serializing;
using Ixnetra.News.UI;
using Ixnetra.News.Windows.Forms;


namespace Ixnetra.News.Scripting
{
	public delegate void MessageDelegate(Console sender, string message);

	public delegate void ClearedDelegate(Console sender);

	public class Console : Form
	{
		#region Eventos
			public event MessageDelegate OutputText;
			public event MessageDelegate OutputError;
			public event ClearedDelegate OutputCleared;
		#endregion
		
		#region variables
			/// <summary>
			/// Run sets this at start and clears it at the end; closing or disposing this console
			/// also clears it.
			/// </summary>
			private static Console _Current = null;
			public static Console Current
			{
				get 
				{
					return _Current;
				}
			}
			private static void SetCurrent(Console c)
			{
				_Current = c;
			}
			internal Host Host = null;
			internal Parser Parser
			{
				get
				{
					return CurrentParser;
				}
			}
			/// <summary>
			/// The setter acts only on a real flip and reassigns filename to itself so the title is
			/// rebuilt with or without the trailing asterisk; _changed is stored first because the
			/// filename setter reads it.
			/// </summary>
			private bool changed
			{
				get 
				{
					return _changed;
				}
				set
				{
					if (_changed != value)
					{
						_changed = value;
						filename = _int_filename;
					}
				}
			}
			private string _int_filename = null;
			/// <summary>
			/// Every assignment rebuilds the window caption, e.g. "C:\s\a.nsc" while changed gives
			/// the console title label, " - a.nsc" and "*".
			/// </summary>
			private string filename
			{
				get
				{
					return _int_filename;
				}
				set
				{
					_int_filename = value;
					this.Text = Tx.Get("LBL_CONSOLE_TITLE")+" - "+this.title + ((changed) ? "*" : "");
				}
			}
			/// <summary>
			/// An unnamed script, meaning a null, empty or lone backslash filename, is titled with
			/// the script label plus namesCount, e.g. the label followed by "2"; a path with no
			/// backslash gives LastIndexOf -1, so i becomes 0 and the whole string is returned.
			/// </summary>
			private string title
			{
				get 
				{
					if (filename == null || filename.Length == 0 || filename == "\\")
					{
						return Tx.Get("LBL_SCRIPT") + namesCount.ToString();
					}
					else
					{
						int i = filename.LastIndexOf('\\')+1;
						return filename.Substring(i);
					}
				}
			}
			/// <summary>
			/// Incremented by the New button, so each fresh unsaved script gets the next number in
			/// its title.
			/// </summary>
			private int namesCount = 1;
			private bool _changed = false;
			public bool Quiet = true;
			/// <summary>
			/// When true, Run keeps calling Execute after an error, continuing from the
			/// CommandIndex that Execute left behind.
			/// </summary>
			public bool Resume = false;
			private Parser CurrentParser = null;
			
			/// <summary>
			/// Start point for Timer; reset by ResetTimer.
			/// </summary>
			private long _timerOffset = System.DateTime.Now.Ticks;
	
		#endregion
	
#region CONSTRUCTOR, TOOLBAR CODE AND DESIGNER CODE
		/// <summary>
		/// Assigning filename last runs its setter, which writes the initial caption for the
		/// unnamed script 1.
		/// </summary>
		public Console()
		{
			InitializeComponent();
			statusBarStatus.Text = Tx.Get("LBL_READY");
			txtCommands.Focus();
			txtCommands.SelectionChanged += new EventHandler(txtCommands_SelectionChanged);
			this.filename = null;
		}


		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			// Only clears Current when it points at this instance, so disposing a different
			// console leaves a running one published.
			if (Console.Current == this)
			{
				Console.SetCurrent(null);
			}
			base.Dispose( disposing );
		}


		#region Windows Form Designer generated code
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Splitter splitter3;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Panel panel3;
		private System.Windows.Forms.Label lblErrors;
		private System.Windows.Forms.Label lblCommands;
		private System.Windows.Forms.RichTextBox txtCommands;
		private System.Windows.Forms.RichTextBox txtOutput;
		private System.Windows.Forms.Label lblOutput;
		private System.Windows.Forms.ToolBarButton btnNew;
		private System.Windows.Forms.ToolBarButton btnOpen;
		private System.Windows.Forms.ToolBarButton btnSave;
		private System.Windows.Forms.ToolBarButton btnSaveAs;
		private System.Windows.Forms.ToolBarButton separator;
		private System.Windows.Forms.ToolBarButton btnPlay;
		private System.Windows.Forms.ToolBarButton btnPause;
		private System.Windows.Forms.ToolBarButton btnStop;
		private System.Windows.Forms.ToolBarButton btnRecord;
		private System.Windows.Forms.ToolBar toolBarra;
		private System.Windows.Forms.RichTextBox txtErrors;
		private System.Windows.Forms.ImageList imageList1;
		private System.Windows.Forms.StatusBar status;
		private System.Windows.Forms.StatusBarPanel statusBarStatus;
		private System.Windows.Forms.StatusBarPanel statusBarLine;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// This method is required for Windows Forms designer support.
		/// Do not change the method contents inside the source code editor. The Forms designer might
		/// not be able to load this method if it was changed manually.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Console));
			this.txtOutput = new System.Windows.Forms.RichTextBox();
			this.panel1 = new System.Windows.Forms.Panel();
			this.splitter3 = new System.Windows.Forms.Splitter();
			this.lblOutput = new System.Windows.Forms.Label();
			this.panel3 = new System.Windows.Forms.Panel();
			this.txtErrors = new System.Windows.Forms.RichTextBox();
			this.lblErrors = new System.Windows.Forms.Label();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.panel2 = new System.Windows.Forms.Panel();
			this.txtCommands = new System.Windows.Forms.RichTextBox();
			this.lblCommands = new System.Windows.Forms.Label();
			this.toolBarra = new System.Windows.Forms.ToolBar();
			this.btnNew = new System.Windows.Forms.ToolBarButton();
			this.btnOpen = new System.Windows.Forms.ToolBarButton();
			this.btnSave = new System.Windows.Forms.ToolBarButton();
			this.btnSaveAs = new System.Windows.Forms.ToolBarButton();
			this.separator = new System.Windows.Forms.ToolBarButton();
			this.btnPlay = new System.Windows.Forms.ToolBarButton();
			this.btnPause = new System.Windows.Forms.ToolBarButton();
			this.btnStop = new System.Windows.Forms.ToolBarButton();
			this.btnRecord = new System.Windows.Forms.ToolBarButton();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.status = new System.Windows.Forms.StatusBar();
			this.statusBarStatus = new System.Windows.Forms.StatusBarPanel();
			this.statusBarLine = new System.Windows.Forms.StatusBarPanel();
			this.panel1.SuspendLayout();
			this.panel3.SuspendLayout();
			this.panel2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.statusBarStatus)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarLine)).BeginInit();
			this.SuspendLayout();
			// 
			// txtOutput
			// 
			this.txtOutput.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtOutput.Dock = System.Windows.Forms.DockStyle.Fill;
			this.txtOutput.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.txtOutput.Location = new System.Drawing.Point(2, 16);
			this.txtOutput.Name = "txtOutput";
			this.txtOutput.ReadOnly = true;
			this.txtOutput.Size = new System.Drawing.Size(233, 133);
			this.txtOutput.TabIndex = 2;
			this.txtOutput.Text = "";
			this.txtOutput.LostFocus += new EventHandler(txt_LostFocus);
			this.txtOutput.GotFocus += new EventHandler(txtOutput_GotFocus);
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.splitter3);
			this.panel1.Controls.Add(this.txtOutput);
			this.panel1.Controls.Add(this.lblOutput);
			this.panel1.Controls.Add(this.panel3);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel1.DockPadding.All = 2;
			this.panel1.Location = new System.Drawing.Point(299, 26);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(237, 251);
			this.panel1.TabIndex = 4;
			// 
			// splitter3
			// 
			this.splitter3.BackColor = System.Drawing.SystemColors.ScrollBar;
			this.splitter3.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.splitter3.Location = new System.Drawing.Point(2, 146);
			this.splitter3.Name = "splitter3";
			this.splitter3.Size = new System.Drawing.Size(233, 3);
			this.splitter3.TabIndex = 3;
			this.splitter3.TabStop = false;
			// 
			// lblOutput
			// 
			this.lblOutput.BackColor = System.Drawing.SystemColors.InactiveCaption;
			this.lblOutput.Dock = System.Windows.Forms.DockStyle.Top;
			this.lblOutput.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblOutput.ForeColor = System.Drawing.SystemColors.InactiveCaptionText;
			this.lblOutput.Location = new System.Drawing.Point(2, 2);
			this.lblOutput.Name = "lblOutput";
			this.lblOutput.Size = new System.Drawing.Size(233, 14);
			this.lblOutput.TabIndex = 7;
			this.lblOutput.Text = "Results";
			// 
			// panel3
			// 
			this.panel3.Controls.Add(this.txtErrors);
			this.panel3.Controls.Add(this.lblErrors);
			this.panel3.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel3.Location = new System.Drawing.Point(2, 149);
			this.panel3.Name = "panel3";
			this.panel3.Size = new System.Drawing.Size(233, 100);
			this.panel3.TabIndex = 9;
			// 
			// txtErrors
			// 
			this.txtErrors.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtErrors.Dock = System.Windows.Forms.DockStyle.Fill;
			this.txtErrors.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.txtErrors.Location = new System.Drawing.Point(0, 14);
			this.txtErrors.Name = "txtErrors";
			this.txtErrors.ReadOnly = true;
			this.txtErrors.Size = new System.Drawing.Size(233, 86);
			this.txtErrors.TabIndex = 7;
			this.txtErrors.Text = "";
			// 
			// lblErrors
			// 
			this.lblErrors.BackColor = System.Drawing.SystemColors.InactiveCaption;
			this.lblErrors.Dock = System.Windows.Forms.DockStyle.Top;
			this.lblErrors.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblErrors.ForeColor = System.Drawing.SystemColors.InactiveCaptionText;
			this.lblErrors.Location = new System.Drawing.Point(0, 0);
			this.lblErrors.Name = "lblErrors";
			this.lblErrors.Size = new System.Drawing.Size(233, 14);
			this.lblErrors.TabIndex = 6;
			this.lblErrors.Text = "Errors";
			// 
			// splitter1
			// 
			this.splitter1.BackColor = System.Drawing.SystemColors.ScrollBar;
			this.splitter1.Location = new System.Drawing.Point(296, 26);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(3, 251);
			this.splitter1.TabIndex = 5;
			this.splitter1.TabStop = false;
			// 
			// panel2
			// 
			this.panel2.Controls.Add(this.txtCommands);
			this.panel2.Controls.Add(this.lblCommands);
			this.panel2.Dock = System.Windows.Forms.DockStyle.Left;
			this.panel2.DockPadding.All = 2;
			this.panel2.Location = new System.Drawing.Point(0, 26);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(296, 251);
			this.panel2.TabIndex = 7;
			// 
			// txtCommands
			// 
			this.txtCommands.Dock = System.Windows.Forms.DockStyle.Fill;
			this.txtCommands.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.txtCommands.Location = new System.Drawing.Point(2, 16);
			this.txtCommands.Name = "txtCommands";
			this.txtCommands.Size = new System.Drawing.Size(292, 233);
			this.txtCommands.TabIndex = 0;
			this.txtCommands.Text = "";
			this.txtCommands.WordWrap = false;
			this.txtCommands.LostFocus += new EventHandler(txt_LostFocus);
			this.txtCommands.GotFocus += new EventHandler(txtCommands_GotFocus);
			this.txtCommands.TextChanged += new EventHandler(txtCommands_TextChanged);
			// 
			// lblCommands
			// 
			this.lblCommands.BackColor = System.Drawing.SystemColors.ActiveCaption;
			this.lblCommands.Dock = System.Windows.Forms.DockStyle.Top;
			this.lblCommands.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblCommands.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
			this.lblCommands.Location = new System.Drawing.Point(2, 2);
			this.lblCommands.Name = "lblCommands";
			this.lblCommands.Size = new System.Drawing.Size(292, 14);
			this.lblCommands.TabIndex = 7;
			this.lblCommands.Text = "Commands";
			// 
			// toolBarra
			// 
			this.toolBarra.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolBarra.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
                                                                                         this.btnNew,
                                                                                         this.btnOpen,
                                                                                         this.btnSave,
                                                                                         this.btnSaveAs,
                                                                                         this.separator,
                                                                                         this.btnPlay,
                                                                                         this.btnPause,
                                                                                         this.btnStop,
                                                                                         this.btnRecord});
			this.toolBarra.ButtonSize = new System.Drawing.Size(23, 22);
			this.toolBarra.Divider = false;
			this.toolBarra.DropDownArrows = true;
			this.toolBarra.ImageList = this.imageList1;
			this.toolBarra.Location = new System.Drawing.Point(0, 0);
			this.toolBarra.Name = "toolBarra";
			this.toolBarra.ShowToolTips = true;
			this.toolBarra.Size = new System.Drawing.Size(536, 26);
			this.toolBarra.TabIndex = 8;
			this.toolBarra.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBarra_ButtonClick);
			// 
			// btnNew
			// 
			this.btnNew.ImageIndex = 2;
			this.btnNew.ToolTipText = "New";
			// 
			// btnOpen
			// 
			this.btnOpen.ImageIndex = 1;
			this.btnOpen.ToolTipText = "Open";
			// 
			// btnSave
			// 
			this.btnSave.ImageIndex = 3;
			this.btnSave.ToolTipText = "Save";
			// 
			// btnSaveAs
			// 
			this.btnSaveAs.ImageIndex = 4;
			this.btnSaveAs.ToolTipText = "SaveAs";
			// 
			// separator
			// 
			this.separator.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// btnPlay
			// 
			this.btnPlay.ImageIndex = 6;
			this.btnPlay.Style = System.Windows.Forms.ToolBarButtonStyle.PushButton;
			this.btnPlay.ToolTipText = "Play";
			// 
			// btnPause
			// 
			this.btnPause.ImageIndex = 5;
			this.btnPause.Style = System.Windows.Forms.ToolBarButtonStyle.PushButton;
			this.btnPause.ToolTipText = "Pause";
			// 
			// btnStop
			// 
			this.btnStop.ImageIndex = 8;
			this.btnStop.Pushed = true;
			this.btnStop.Style = System.Windows.Forms.ToolBarButtonStyle.PushButton;
			this.btnStop.ToolTipText = "Stop";
			// 
			// btnRecord
			// 
			this.btnRecord.ImageIndex = 7;
			this.btnRecord.Style = System.Windows.Forms.ToolBarButtonStyle.PushButton;
			this.btnRecord.ToolTipText = "Record";
			// 
			// imageList1
			// 
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// status
			// 
			this.status.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.status.Location = new System.Drawing.Point(0, 277);
			this.status.Name = "status";
			this.status.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
                                                                                      this.statusBarStatus,
                                                                                      this.statusBarLine});
			this.status.ShowPanels = true;
			this.status.Size = new System.Drawing.Size(536, 16);
			this.status.TabIndex = 9;
			// 
			// statusBarStatus
			// 
			this.statusBarStatus.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.statusBarStatus.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.Sunken;
			this.statusBarStatus.MinWidth = 50;
			this.statusBarStatus.Text = "Status";
			this.statusBarStatus.Width = 420;
			// 
			// statusBarLine
			// 
			this.statusBarLine.Text = "Ln";
			// 
			// Console
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.SystemColors.Control;
			this.ClientSize = new System.Drawing.Size(536, 293);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.panel2);
			this.Controls.Add(this.toolBarra);
			this.Controls.Add(this.status);
			this.KeyPreview = true;
			this.Name = "Console";
			this.Text = "Console";
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Console_KeyDown);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.Console_Closing);
			this.panel1.ResumeLayout(false);
			this.panel3.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.statusBarStatus)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.statusBarLine)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		private void txtCommands_GotFocus(object sender, EventArgs e)
		{
			activate(lblCommands);
		}

		private void txtErrors_GotFocus(object sender, EventArgs e)
		{
			activate(lblErrors);
		}

		private void txtOutput_GotFocus(object sender, EventArgs e)
		{
			activate(lblOutput);
		}
		/// <summary>
		/// Paints the target label with the active caption colours and the other two with inactive
		/// ones; a null target, as sent on LostFocus, makes all three inactive.
		/// </summary>
		private void activate(Label target)
		{
			foreach (Label l in new Label[] {lblCommands, lblErrors, lblOutput})
			{
				if (l.Equals(target))
				{
					l.BackColor = SystemColors.ActiveCaption;
					l.ForeColor = SystemColors.ActiveCaptionText;
				}
				else
				{
					l.BackColor = SystemColors.InactiveCaption;
					l.ForeColor = SystemColors.InactiveCaptionText;
				}
			}
		}

		private void txt_LostFocus(object sender, EventArgs e)
		{
			activate(null);
		}

		/// <summary>
		/// On any exception the console is stopped before the error is shown, so play or record
		/// state is released.
		/// </summary>
		private void toolBarra_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			try
			{
				if (e.Button == this.btnNew)  
				{
					// New aborts if the user cancels or a requested save fails.
					if (!this.CheckChanges()) 
					{
						return;
					}
					this.txtCommands.Clear();
					this.namesCount++;
					this.filename = null;
					// Reset last so the window is clean even though clearing the box can raise
					// TextChanged and mark it changed.
					this.changed = false;
				}
				else if (e.Button == this.btnOpen)
				{
						cmdOpen();
				}
				else if (e.Button == this.btnSaveAs)
				{
					bool _DidSave;
					this.cmdSaveAs(out _DidSave);
				}
				else if (e.Button == this.btnSave)
				{
					bool _DidSave;
					this.cmdSave(out _DidSave);
				}
				else if (e.Button == this.btnPlay)
				{
					this.cmdPlay();
				}
				else if (e.Button == this.btnRecord)
				{
					this.cmdRecord();
				}
				else if (e.Button == this.btnStop)
				{
					this.cmdStop();
				}
			}
			catch (Exception ex)
			{
				this.cmdStop();
				ErrorBox.Show(ex);
			}
		}

		/// <summary>
		/// A pushed Record button means recording, so stopping clears the application's
		/// RecordingHost; otherwise Play is released and any running parser is asked to cancel.
		/// </summary>
		private void cmdStop()
		{
			if (this.btnRecord.Pushed)
			{
				this.btnRecord.Pushed = false;
				this.Host.Application.RecordingHost = null;
			}
			else 
			{
				this.btnPlay.Pushed = false;
				if (this.CurrentParser != null)
				{
					this.CurrentParser.CancelPlay();
				}
			}
			this.statusBarStatus.Text = Tx.Get("LBL_READY");
		}
		/// <summary>
		/// Recording makes this console's Host the application's RecordingHost; Record then appends
		/// each command line to the editor.
		/// </summary>
		private void cmdRecord()
		{
			this.btnStop.Pushed = false;
			this.btnRecord.Pushed = true;
			this.Host.Application.RecordingHost = this.Host;
			this.statusBarStatus.Text = Tx.Get("LBL_RECORDING")+"...";
		}
		#endregion

		internal void ResetTimer()
		{
			this._timerOffset = DateTime.Now.Ticks;
		}
		
		/// <summary>
		/// Elapsed seconds since construction or ResetTimer at millisecond resolution: ticks are
		/// 100 ns, so 25,000,000 ticks become 2500 ms and then 2.5.
		/// </summary>
		internal float Timer
		{
			get 
			{
				long Offset = DateTime.Now.Ticks - this._timerOffset;
				long Millis = Offset  / 10000;
				float Ret = (float)Millis;
				Ret = Ret / (float)1000;
				return Ret;
			}
		}


		/// <summary>
		/// Runs synchronously: clears both panes and any recording, parses the selection if one
		/// exists or else the whole text, then executes with a fresh Parser.
		/// </summary>
		public void Run()
		{
			SetCurrent(this);
			this.btnStop.Pushed = false;
			this.btnRecord.Pushed = false;
			this.btnPlay.Pushed = true;
			this.Clear();
			
			this.Host.Application.RecordingHost = null;
			Parser _Parser = new Parser(this.Host);
			this.CurrentParser = _Parser;
			
			bool a_selection = this.txtCommands.SelectionLength >= 1;
			this.CurrentParser.ParseBlock((a_selection) ? this.txtCommands.SelectedText : this.txtCommands.Text); 

			// Counts the line breaks before the selection start so parser line numbers match
			// editor lines, e.g. two '\n' before it split into three parts and give offset 2.
			int Offset = 0;
			if (a_selection && this.txtCommands.SelectionStart > 0) 
				Offset = this.txtCommands.Text.Substring(0, this.txtCommands.SelectionStart).Split('\n').Length - 1;
			
			this.statusBarStatus.Text = Tx.Get("LBL_RUNNING")+"...";

			// Without Resume the first error ends the loop; with it, Execute is retried from the
			// CommandIndex reached, which starts at 1.
			bool _Salir = false;
			int CommandIndex = 1;
			while (!_Salir)
			{
				try
				{
					_Parser.SetNLineaOffset(Offset);

					_Parser.Execute(ref CommandIndex);
					_Salir = true;
				}
				catch (ExecuteException _ex)
				{
					ErrorBox.Show(_ex.Message);
					if (Resume == false) _Salir = true;
				}
				catch (Exception _ex)
				{
					ErrorBox.Show(_ex);
					if (Resume == false) _Salir = true;
				}
			}
			// Restores idle toolbar state and unpublishes the console whether the run finished or
			// failed.
			this.btnStop.Pushed = true;
			this.btnPlay.Pushed = false;
			this.CurrentParser = null;
			this.statusBarStatus.Text = Tx.Get("LBL_READY");
			SetCurrent(null);
		}

		/// <summary>
		/// Turns off quiet mode on the host's console before running, so playback from the toolbar
		/// or F5 is not silent.
		/// </summary>
		private void cmdPlay()
		{
			this.Host.Console.Quiet = false;
			this.Run();
		}

		/// <summary>
		/// A script with no filename is routed to Save As, which sets filename and calls back here.
		/// FileMode.Create overwrites an existing file, and ASCIIEncoding writes '?' for characters
		/// outside ASCII. DidSave becomes true only after the write, and errors are shown rather
		/// than thrown.
		/// </summary>
		private void cmdSave(out bool DidSave) 
		{
			DidSave = false;
            try
            {
                if (this.filename == null) 
                {
                    this.cmdSaveAs(out DidSave);
                    return;
                }
                FileStream fs = new FileStream(this.filename, FileMode.Create);
                byte[] buffer = new ASCIIEncoding().GetBytes(this.txtCommands.Text.ToCharArray());
                fs.Write(buffer, 0, buffer.Length);
                fs.Close();
                DidSave = true;
                this.changed = false;
            }
            catch (Exception ex)
            {
                ErrorBox.Show(ex);
            }
		}
		
		/// <summary>
		/// Offers the current title as the file name and nsc as the default extension. Cancel
		/// leaves DidSave false, which makes CheckChanges abort. filename is set before the save is
		/// attempted.
		/// </summary>
		private void cmdSaveAs(out bool DidSave)
		{
            DidSave = false;
            try
            {
                SaveFileDialog dialog = new SaveFileDialog();
                dialog.OverwritePrompt = true;
                dialog.DefaultExt = "nsc";
                dialog.FileName = this.title;
                dialog.Filter = Tx.Get("LBL_SCRIPT_FILES") + @"(*." + dialog.DefaultExt + @")|*." + dialog.DefaultExt + @"|" + Tx.Get("LBL_ALL_FILES") + @"|*.*";

                if (dialog.ShowDialog() == DialogResult.Cancel)
                {
                    DidSave = false;
                    return;
                }
                this.filename = dialog.FileName;
                this.cmdSave(out DidSave);
            }
            catch (Exception ex) 
            {
                ErrorBox.Show(ex);
            }
		}

		/// <summary>
		/// Unsaved changes are checked before the dialog; Open does the actual read.
		/// </summary>
		private void cmdOpen() 
		{
			if (!this.CheckChanges()) return;
            try
            {
                OpenFileDialog dialog = new OpenFileDialog();
                dialog.DefaultExt = "nsc";
                dialog.FileName = this.title;

                dialog.Filter = Tx.Get("LBL_SCRIPT_FILES") + @"(*." + dialog.DefaultExt + @")|*." + dialog.DefaultExt + @"|" + Tx.Get("LBL_ALL_FILES") + @"|*.*";

                if (dialog.ShowDialog() == DialogResult.Cancel)
                {
                    return;
                }
                this.Open(dialog.FileName);
            }
            catch (Exception ex)
            {
                ErrorBox.Show(ex);
            }
		}

		public string Results
		{
			get 
			{
				return this.txtOutput.Text;
			}
		}

		public string Errors
		{
			get 
			{
				return this.txtErrors.Text;
			}
		}

		public string Script
		{
			get 
			{
				return this.txtCommands.Text;
			}
			set 
			{
				this.txtCommands.Text = value;
				// Marks the script unsaved explicitly, whether or not TextChanged already did.
				this.changed = true;
			}
		}

		/// <summary>
		/// A null path shows the open dialog, which calls back here with the chosen file. The bytes
		/// are decoded as ASCII, and changed is reset last because assigning Text can mark the box
		/// changed.
		/// </summary>
		public void Open(string _filename)
		{
            try
            {
                if (_filename == null)
                {
                    this.cmdOpen();
                    return;
                }
                FileStream fs = new FileStream(_filename, FileMode.Open, FileAccess.Read);
                byte[] buffer = new Byte[fs.Length];
                fs.Read(buffer, 0, buffer.Length);
                fs.Close();
                this.txtCommands.Text = new ASCIIEncoding().GetString(buffer);
                this.filename = _filename;
                this.changed = false;
            }
            catch (Exception ex)
            {
                ErrorBox.Show(ex);
            }
        }


		/// <summary>
		/// Returns true when the caller may discard the text: unchanged text or No passes without
		/// saving, Cancel returns false, and Yes returns false if the save did not happen, e.g.
		/// when the Save As dialog is cancelled.
		/// </summary>
		private bool CheckChanges()
		{
			if (this.changed)
			{
				DialogResult Result = nMessageBox.Show(
					Tx.Get("LBL_SAVE_CHANGES").Replace("%1", this.title),
					Tx.Get("MSG_TITLE"),
					MessageBoxButtons.YesNoCancel, 
					MessageBoxIcon.Warning, 
					MessageBoxDefaultButton.Button1, 
					MessageBoxOptions.ServiceNotification);
				switch (Result)
				{
					case DialogResult.Cancel:
						return false;
					case DialogResult.Yes:
						bool _DidSave;
						this.cmdSave(out _DidSave);
						if (!_DidSave)
						{
							return false;
						}
						break;
				}
			}
			return true;
		}
		

		#region Métodos
		/// <summary>
		/// Subscribers are told before both panes are emptied.
		/// </summary>
		internal void Clear()
		{
			this.OnClear();
			this.txtOutput.Clear();
			this.txtErrors.Clear();
		}

		private void OnOuputText(string message)
		{
			if (OutputText != null)
			{
				OutputText(this, message);
			}
		}
		private void OnClear()
		{
			if (OutputCleared != null)
			{
				OutputCleared(this);
			}
		}
		private void OnOuputError(string message)
		{
			if (OutputError != null)
			{
				OutputError(this, message);
			}
		}
		/// <summary>
		/// Subscribers receive the bare message; only the pane gets the trailing CRLF.
		/// </summary>
		internal void Echo(string message)
		{
			this.OnOuputText(message);
			this.txtOutput.AppendText(message + "\r\n");
		}
		internal void Error(string message)
		{
			this.OnOuputError(message);
			this.txtErrors.AppendText(message + "\r\n");
		}
		internal void Record(CommandsEnum cmd, string command)
		{
			this.txtCommands.AppendText(command + "\r\n");
		}
		#endregion

		private void txtCommands_TextChanged(object sender, EventArgs e)
		{
			this.changed = true;
		}

		/// <summary>
		/// KeyPreview lets the form see F5 first; it starts a run only when neither recording nor
		/// playing.
		/// </summary>
		private void Console_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{

			if (e.KeyCode == System.Windows.Forms.Keys.F5 && !btnRecord.Pushed && !btnPlay.Pushed)
			{
				cmdPlay();
			}
		}

		/// <summary>
		/// Closing is cancelled if the user cancels or the save fails; otherwise the application's
		/// host reference and Current are cleared.
		/// </summary>
		private void Console_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			if (!this.CheckChanges())
			{
				e.Cancel = true;
				return;
			}
			this.Host.Application.host = null; 
			Console.SetCurrent(null);
		}

		/// <summary>
		/// Shows the 1-based line and column of the selection's end, i.e. where the caret sits
		/// after a forward selection.
		/// </summary>
		private void txtCommands_SelectionChanged(object sender, EventArgs e)
		{
			this.statusBarLine.Text = 
				Tx.Get("LBL_LINE") + " " + 
				(txtCommands.GetLineFromCharIndex(txtCommands.SelectionStart + txtCommands.SelectionLength) + 1).ToString()+ "   " +
				Tx.Get("LBL_COL") + " " + 
				(this.GetCol(txtCommands.SelectionStart + txtCommands.SelectionLength) + 1).ToString();
		}
		private int GetCol(int n) 
		{
			int lineFromN = txtCommands.GetLineFromCharIndex(n);
			int index = n-1;
			for (; index > 0; index--) 
			{
				if (txtCommands.GetLineFromCharIndex(index) != lineFromN) 
				{
					break;
				}
			}
			if (txtCommands.GetLineFromCharIndex(index) != lineFromN ) 
			{
				return n - index - 1;
			}
			else 
			{
				return n;
			}
		}
	}
}
