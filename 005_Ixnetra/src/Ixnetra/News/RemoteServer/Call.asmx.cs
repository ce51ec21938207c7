using System.ComponentModel;
using System.Web;
using System.Web.Services;

namespace Ixnetra.News.RemoteServer
{
	public class Call : System.Web.Services.WebService
	{
		public Call()
		{
			//CODEGEN: Esta llamada es requerida por el Diseñador de componentes ASP.NET.
			InitializeComponent();
		}

		#region Component Designer generated code
		
		//Requerido por el Diseñador de componentes ASP.NET
		private IContainer components = null;
				
		private void InitializeComponent()
		{
		}

		/// <summary>
		/// Limpiar los recursos que se estén utilizando.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
				components.Dispose();
			base.Dispose(disposing);		
		}
		
		#endregion
	
		[WebMethod()]
		public byte[] Go(string Call, byte[] ParametersArray,ref int ExpandedSize,int C_MAX_UNCOMPRESSED)
		{
			return Common.DoCall (Call,ParametersArray, ref ExpandedSize,C_MAX_UNCOMPRESSED);
		}
	}
}
