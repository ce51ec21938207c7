/*
 * Progress is passed between threads through fields guarded by lock (this): the job's thread
 * writes them through the IProgressCallback methods, and a 100 ms UI timer started on Load copies
 * a snapshot into the label and bar. Begin resets the value to the minimum, while SetRange keeps
 * it. End only sets a flag, and the next tick closes the window.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using Ixnetra.News.Resources;

namespace Ixnetra.News.UI
{
	/// <summary>
	/// Shows the progress of a job running on another thread. The job reports through
	/// IProgressCallback from its own thread; the window reads the reported state on a timer, so
	/// no control is touched from the job's thread. Cancel aborts the job's thread, and End closes
	/// the window.
	/// </summary>
	public class ProgressWindow : System.Windows.Forms.Form, IProgressCallback
	{
		private System.Windows.Forms.Label lblText;
		private System.Windows.Forms.ProgressBar progressBar;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Timer timer;
		private System.ComponentModel.IContainer components;

		private int _minimum = 0;
		private int _maximum = 100;
		private int _value = 0;
		private string _text = "";
		private bool _ended = false;
		private bool _aborting = false;
		/// <summary>
		/// Stays null until SetWorkingThread is called; while it is null, Cancel only sets
		/// _aborting.
		/// </summary>
		private Thread _workingThread = null;

		public ProgressWindow()
		{
			InitializeComponent();
			this.Icon = Constants.NewsIcon;
			this.btnCancel.Text = Tx.Get(this.btnCancel.Text);
		}

		#region IProgressCallback
		public void Begin(int minimum, int maximum)
		{
			lock (this)
			{
				_minimum = minimum;
				_maximum = maximum;
				_value = minimum;
			}
		}

		public void Begin()
		{
			Begin(0, 100);
		}

		public void SetRange(int minimum, int maximum)
		{
			lock (this)
			{
				_minimum = minimum;
				_maximum = maximum;
			}
		}

		/// <summary>
		/// Keeps the value reached while the range changes around it.
		/// </summary>
		public void RedimRange(int minimum, int maximum)
		{
			SetRange(minimum, maximum);
		}

		public void SetText(string text)
		{
			lock (this)
				_text = text;
		}

		public void StepTo(int val)
		{
			lock (this)
				_value = val;
		}

		public void Increment(int val)
		{
			lock (this)
				_value += val;
		}

		public bool IsAborting
		{
			// Read without the lock; the job polls this to notice a cancel.
			get { return _aborting; }
		}

		public void End()
		{
			lock (this)
				_ended = true;
		}

		public void SetWorkingThread(Thread thread)
		{
			_workingThread = thread;
		}
		#endregion

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.lblText = new System.Windows.Forms.Label();
			this.progressBar = new System.Windows.Forms.ProgressBar();
			this.btnCancel = new System.Windows.Forms.Button();
			this.timer = new System.Windows.Forms.Timer(this.components);
			this.SuspendLayout();
			// 
			// lblText
			// 
			this.lblText.Location = new System.Drawing.Point(16, 12);
			this.lblText.Name = "lblText";
			this.lblText.Size = new System.Drawing.Size(304, 16);
			this.lblText.TabIndex = 0;
			// 
			// progressBar
			// 
			this.progressBar.Location = new System.Drawing.Point(16, 36);
			this.progressBar.Name = "progressBar";
			this.progressBar.Size = new System.Drawing.Size(304, 16);
			this.progressBar.TabIndex = 1;
			// 
			// btnCancel
			// 
			this.btnCancel.Location = new System.Drawing.Point(245, 64);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "CMD_CANCEL";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// timer
			// 
			this.timer.Interval = 100;
			this.timer.Tick += new System.EventHandler(this.timer_Tick);
			// 
			// ProgressWindow
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(336, 98);
			this.ControlBox = false;
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.progressBar);
			this.Controls.Add(this.lblText);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ProgressWindow";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Load += new System.EventHandler(this.ProgressWindow_Load);
			this.ResumeLayout(false);
		}
		#endregion

		private void ProgressWindow_Load(object sender, EventArgs e)
		{
			timer.Start();
		}

		/// <summary>
		/// Copies the reported state into the controls; once the job has ended the window closes.
		/// </summary>
		private void timer_Tick(object sender, EventArgs e)
		{
			int minimum, maximum, value;
			string text;
			bool ended;
			lock (this)
			{
				minimum = _minimum;
				// The maximum is forced above the minimum, so the range is never empty: 5..5
				// becomes 5..6. The value is clamped into that range, so 120 with 0..100 shows 100
				// and the bar is never given a value outside its range.
				maximum = _maximum > _minimum ? _maximum : _minimum + 1;
				value = Math.Max(minimum, Math.Min(maximum, _value));
				text = _text;
				ended = _ended;
			}
			// The bar always starts at 0 and is shifted by the minimum: for 20..70 with value 45,
			// it shows 25 of 50.
			progressBar.Minimum = 0;
			progressBar.Maximum = maximum - minimum;
			progressBar.Value = value - minimum;
			lblText.Text = text;
			if (ended)
			{
				// The timer is stopped before Close so no further tick runs on the closing form.
				timer.Stop();
				Close();
			}
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			_aborting = true;
			// Disabling the button keeps a second click from repeating the abort.
			btnCancel.Enabled = false;
			if (_workingThread != null && _workingThread.IsAlive)
				_workingThread.Abort();
		}
	}
}
