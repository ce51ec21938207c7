using System;
using System.ComponentModel;
using System.Windows.Forms;
using Ixnetra.News.Windows.Forms;
using Ixnetra.News.Client;
using Ixnetra.News.Resources;

namespace Ixnetra.News.Editor
{
	[Serializable]
	public class MemberNameException : System.Exception
	{
		public MemberNameException(string message) : base(message)
		{
		}
	}

	/// <summary>
	/// Summary description for panBase.
	/// </summary>
	public class panBase : System.Windows.Forms.UserControl
	{
        public ApplicationEditor Application = null;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public panBase()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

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

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}
		#endregion
	}
}
