/*
 * Records an OLAP query, the current user and a cube identifier through a stored procedure in a
 * separate log database.
 */
using System.Data.SqlClient;

namespace Ixnetra.News.Server
{
	public class Log
	{
		public static void LogQuery( Ixnetra.News.Entities.OlapCube cube, string query )
		{
			// Any failure, including a null cube, is caught and ignored, so logging never breaks
			// the caller.
			try
			{
				using( SqlConnection cn = new SqlConnection( GetConnectionString() ) )
				{
					cn.Open();
					SqlCommand cmd = new SqlCommand( "LOG_Query_Add", cn );
					cmd.CommandType = System.Data.CommandType.StoredProcedure;
					cmd.Parameters.Add( "@P_User", Ixnetra.News.Server.Environment.CurrentUser ) ;
					// Identifier format is server//catalog/cube.
					cmd.Parameters.Add( "@P_Cube", cube.Server.Name + "//" + cube.Catalog + "/" + cube.Name ) ;
					cmd.Parameters.Add( "@P_Query", query ) ;

					cmd.ExecuteNonQuery();
				}
			}
			catch(System.Exception)
			{
			}

		}

		public static string GetConnectionString()
		{
			string Server = "sqlhost.example";
			string Database = "NewsLog";

			// Windows integrated authentication against a fixed server and database.
			return "Persist Security Info=False;Integrated Security=SSPI;database=" + Database + ";server=" + Server;
		}
	}
}
