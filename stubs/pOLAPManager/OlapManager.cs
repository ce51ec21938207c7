// Stand-in for the COM component pOLAPManager.OlapManager (not to be had here). GetDB creates it by its
// ProgId; GetCatalogs asks the OLAP server named by the data source for its catalogs through the
// product's own provider. The appSetting "OlapServer" of the program, when set, names the server instead
// (it points the data source at the OLAP stand-in on this machine).
using System;
using System.Configuration;
using System.Data;
using System.Runtime.InteropServices;
using System.Text;
using Ixnetra.News.DataProviders;

namespace pOLAPManager
{
	[ProgId("pOLAPManager.OlapManager")]
	public class OlapManager
	{
		/// <summary>The catalog names of the data source's server, one per line.</summary>
		public string GetCatalogs(string datasource)
		{
			string server = ConfigurationManager.AppSettings["OlapServer"];
			foreach (string part in datasource.Split(';'))
				if (server == null && part.Trim().ToLower().StartsWith("data source="))
					server = part.Substring(part.IndexOf('=') + 1).Trim();
			using (XmlaConnection cn = new XmlaConnection("Data Source=" + server))
			{
				cn.Open();
				StringBuilder names = new StringBuilder();
				foreach (DataRow row in cn.GetOleDbSchemaTable(new Guid(Ixnetra.News.Olap.SchemaGuid.Catalogs)).Rows)
					names.Append(row["CATALOG_NAME"]).Append("\n");
				return names.ToString();
			}
		}
	}
}
