/*
 * Builds an integrated-security SQL Server connection string for the newtonResources catalog,
 * takes the server from the dbServer setting, and returns the connection already open.
 */
using System.Configuration;
using System.Data.SqlClient;
namespace Ixnetra.News.Resources{
	/// <summary>
	/// Summary description for Connection.
	/// </summary>
	internal class Connection{
		public static SqlConnection Get()
		{
			string cnString;

			System.Text.StringBuilder cn = new System.Text.StringBuilder();
			// A missing dbServer key gives null, so ToString throws and the catch uses the fixed
			// host.
			try
			{
			    cn.AppendFormat(@"Integrated Security=SSPI;Persist Security Info=false;data source={0};initial catalog={1}", 
                    ConfigurationSettings.AppSettings["dbServer"].ToString(), "newtonResources");
			}
			catch
			{
			    cn.AppendFormat(@"Integrated Security=SSPI;Persist Security Info=false;data source={0};initial catalog={1}", 
                                "dbserver.example", "newtonResources");
			}
            
            cnString = cn.ToString();

			SqlConnection ret = new SqlConnection(cnString);
			// Opened here, so the caller owns the connection and must dispose it.
			ret.Open();
			return ret;			
		}
	}
}
