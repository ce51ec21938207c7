/*
 * Serves the client application for download. It checks the license, then requires the client
 * assembly's major.minor version to match this server's, and reports the version, the language,
 * the total size and a date sum. Client files are read into a flat array of file-name and
 * byte-content pairs, cached per instance, and the count, size and per-file methods all index into
 * that array. Optional components come from per-module subfolders, with every path built on a
 * client folder that ends in a backslash.
 */
namespace Ixnetra.News.Server
{
	using System;
	using System.Data.SqlClient;
	using System.IO;
	using System.Reflection;
	using System.Xml.Serialization;
	using Ixnetra.News.DataProviders;
	using Ixnetra.News.Entities;
	using Ixnetra.News.Resources;
	using Ixnetra.News.Server.Persistance;


	public class Deployment
	{
		/// <summary>
		/// Working copy for GetClientFile, set to null once the final pair of the array is handed
		/// out.
		/// </summary>
		private object[] tempFiles = null;
		/// <summary>
		/// Per-instance cache of the name/content pair array; once filled it is reused and never
		/// reread.
		/// </summary>
		private object[] ClientFiles = null;

		public string GetVersion()
		{
			return TrimVersion(typeof(Deployment).Assembly.GetName().Version.ToString());
		}

		public string[] GetClientVersion() 
		{	
			try 
			{
				SystemOptions.FullCheckTrial();
			}
			catch(Exception ex)
			{
				// Only these two license messages become error codes; any other exception from the
				// check is swallowed and the call carries on.
				if (ex.Message.ToLower().IndexOf("license expired") != -1)
					throw new Exception("ERR_LICENSE_EXPIRED");
				else if (ex.Message.ToLower().IndexOf("license in this server is corrupted") != -1)
					throw new Exception("ERR_LICENSE_CORRUPTED");
			}

			// Slots: 0 version, 1 language, 2 total byte size of included files, 3 sum of their
			// write times in seconds.
			string[] ClientProperties = new string[4]; //First hold the version

			string ServiceVersion;
			string ClientVersion;
			string ClientPath = this.GetClientLocation();

			ServiceVersion = TrimVersion(typeof(Deployment).Assembly.GetName().Version.ToString());
			string ClientDLL = ClientPath + "ixnetra.news.client.dll";

			if ( !File.Exists(ClientDLL) )
				throw new Exception( Tx.Get("ERR_CLIENT_NOT_FOUND", ClientPath ) );

			Assembly client = Assembly.LoadFrom( ClientDLL );
			ClientVersion = TrimVersion(client.GetName().Version.ToString());
			client = null;

			if ( ServiceVersion != ClientVersion )
				throw new Exception( Tx.Get("ERR_VERSIONS", ClientVersion, ServiceVersion ) );

			ClientProperties[0] = ClientVersion;
			ClientProperties[1] = Tx.GetLanguage(); //Actual language

			//Get Client Size
			string[] Files = this.GetFileList( ClientPath );
			long ClientSize = 0;

			foreach( string File2 in Files )
				if ( !IsExcluded( File2 ) )
					ClientSize += new FileInfo( File2 ).Length;

			//Size goes in slot 2
			ClientProperties[2] = ClientSize.ToString();

			long ClientDate = 0;
			// Ticks are 100 ns units, so dividing by 1000 and then by 10000 gives whole seconds;
			// for example 635,000,000,000,000,000 ticks becomes 63,500,000,000. Moving any
			// included file's write time by whole seconds changes the sum.
			foreach( string File3 in Files )
				if ( !IsExcluded( File3 ) )
				ClientDate += (new FileInfo( File3 ).LastWriteTime.Ticks / 1000) / 10000;

			ClientProperties[3] = ClientDate.ToString();

			return ClientProperties;
		}

		public object[] GetClientFile( int index )
		{
			if ( tempFiles == null )
				tempFiles = internalGetClient();

			object[] returnValue = new object[ 2 ];

			// Pair i sits at 2i (file name) and 2i+1 (bytes); an index past the array end throws.
			returnValue[0] = tempFiles[ index * 2 ];
			returnValue[1] = tempFiles[ index * 2 + 1 ];

			if ( index * 2 + 1 == tempFiles.Length - 1 )
				tempFiles = null;


			return returnValue;
		}

		public int GetClientFileCount()
		{
			object[] files = internalGetClient();
			int iCount = 0;

			// The array is sized for every listed file, but excluded files are skipped while
			// filling, so the unused pairs at the end stay null and are not counted.
			for (int x = 0; x < files.Length; x += 2)
				if ( files[x] != null )
					iCount++;

			return iCount;
		}

		public int GetClientSize()
		{
			object[] files = internalGetClient();
			int iReturn = 0;

			// Odd slots hold the byte arrays; null slots add nothing.
			for (int x = 1; x < files.Length; x += 2)
				if ( files[x] != null )
					iReturn += ((byte[])files[x]).Length;

			return iReturn;
		}

		public int GetClientComponentFileCount( int Part )
		{
			return GetClientComponent( Part ).Length;
		}

		public string GetLabel( string label )
		{
			return Tx.Get(label);
		}

		public object[] GetClient()
		{
			return internalGetClient();
		}

		private object[] internalGetClient()
		{
			if ( ClientFiles != null ) 
				return ClientFiles;

			string Path = GetClientLocation();

			String[] Files = GetFileList( Path );
			object[] returnObject = new object[Files.Length * 2]; //number of array * 2 cause a element array has 2 value, name and content.
			
			int y = 0;

			foreach(string file in Files)
				if ( !IsExcluded( file ) )
				{
					returnObject[y++] = System.IO.Path.GetFileName( file );
					
					byte[] Buffer = null;

					FileStream fs = File.OpenRead(file);
					Buffer = new byte[ fs.Length ];
					fs.Read( Buffer, 0, (int)fs.Length );
					fs.Close();

					returnObject[y++] = Buffer;
				}

			ClientFiles = returnObject;
			return returnObject;
		}

		//This method is similar to upper one, but here we are restricting the files we retrieve
		//I made the Part number generic, so depending on the passed located we know wich files we have to retrieve
		public object[] GetClientComponent( int Part )
		{

			// 0 selects the wPDF module and 1 the Excel module; any other value throws.
			switch( Part )
			{
				case 0:
				{
					return GetClientComponent( new Ixnetra.News.Modules.wPDF() );
				}
				case 1:
				{
					return GetClientComponent( new Ixnetra.News.Modules.Excel() );
				}
				default:
					throw new Exception("Invalid component request");
			}
		}

		private bool IsExcluded( string file )
		{
			// Only the part from the last backslash on is tested, so folder names never cause
			// exclusion. Matching is a case-insensitive substring test, so myexcelreport.dll is
			// excluded too.
			file = file.Substring( file.LastIndexOf( "\\" ) );

			if ( 
				file.ToLower().IndexOf("wpdf") == -1 &&  
				file.ToLower().IndexOf("excel") == -1 &&  
				file.ToLower().IndexOf("xls") == -1 &&  
				file.ToLower().IndexOf("storage.dll") == -1 &&
				file.ToLower().IndexOf("memorymanagement.dll") == -1 &&
				file.ToLower().IndexOf("newsclientdownload.dll") == -1 &&
				file.ToLower().IndexOf("newsclientdownloadsource.dll") == -1
			)
				return false;
			else
				return true;
		}

		public object[] GetClientComponent( Ixnetra.News.Modules.IModule module )
		{
			string Path = GetClientLocation();

			// Every file in the module's subfolder is read with no exclusion filter, so this array
			// has no null pairs.
			String[] Files = Directory.GetFiles( Path + "\\" + module.Name );

			object[] returnObject = new object[Files.Length * 2];

			int y = 0;
			foreach(string file in Files)
			{
					returnObject[y++] = System.IO.Path.GetFileName( file );
					
					byte[] Buffer = null;

					FileStream fs = File.OpenRead(file);
					Buffer = new byte[ fs.Length ];
					fs.Read( Buffer, 0, (int)fs.Length );
					fs.Close();

					returnObject[y++] = Buffer;
			}

			return returnObject;
		}

		private string[] GetFileList( string path )
		{
			// The trailing backslash is dropped before listing; the *.d?? pattern picks files such
			// as .dll and .dat.
			if ( path.EndsWith("\\") )
				return Directory.GetFiles( path.Substring( 0, path.Length - 1 ), "*.d??" );
			else
				return Directory.GetFiles( path, "*.d??" );
		}

		private string TrimVersion( string FullVersion )
		{
			int startPos = FullVersion.LastIndexOf(".");
			startPos = FullVersion.LastIndexOf(".", startPos - 1 );
			return FullVersion.Substring(0,startPos);
		}

		private void CopyResourceFile(string ClientPath)
		{
			// Sibling folders come from replacing clientdownload in the lowercased path; the
			// resource file is copied to both, overwriting existing copies.
			string ServiceLocation = ClientPath.ToLower().Replace("clientdownload","service");
			string ClientLocation = ClientPath.ToLower().Replace("clientdownload","client");

			File.Copy(ServiceLocation + "news.resource.dat", ClientPath + "news.resource.dat", true);
			File.Copy(ServiceLocation + "news.resource.dat", ClientLocation + "news.resource.dat", true);
		}

		private string GetClientLocation()
		{
			string Path = Ixnetra.News.Server.Environment.MapPath("");
			if (Path == null)
				throw new Exception("Could not obtain path with MapPath. (Deployment.GetClientLocation)");

			if ( Path.EndsWith("\\") )
				Path = Path.Substring( 0, Path.Length - 1 );

			// An Install subfolder under the mapped path takes priority over the sibling
			// clientdownload folder.
			if ( Directory.Exists(Path + "\\Install") )
				return Path + "\\Install\\";
			else
			{
				// For example C:\web\NewsService becomes C:\web\newsclientdownload\bin\; only the
				// last folder name is lowercased and rewritten.
				int indexStop = Path.LastIndexOf("\\");
				string service = Path.Substring(indexStop + 1);
				Path = Path.Substring( 0, indexStop + 1 );
				Path += service.ToLower().Replace("service", "clientdownload");
				Path += "\\bin\\";

				return Path;
			}
		}
	}
}
