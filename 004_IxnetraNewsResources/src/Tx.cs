using System;
using System.Collections;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using Ixnetra.News.Resources;
using System.Web;
using System.Configuration;			

namespace Ixnetra.News.Resources{
	/// <summary>
	/// Summary description for Tx.
	/// </summary>
	public class Tx
	{
		private const string CURRENT_LANG = "ES";
		private static string _fullPathToResource = string.Empty;
		private static Hashtable _cache = new Hashtable();
		private static Hashtable _resource;
		/// <summary>
		/// long.MaxValue means no resource file has been loaded yet; after loading it holds the
		/// file length, not a true checksum.
		/// </summary>
		private static long _resourceFileCheckSum = 0x7fffffffffffffff;
		public const string RESOURCEDLL = "news.resource.dat";
	
		public static string FullPathToResource
		{
			get
			{
				if(_fullPathToResource == string.Empty)
					CalculatePath();				
				return _fullPathToResource;
			}
		}

		public static string GetLanguage()
		{
			return CURRENT_LANG;
		}

		private static void CalculatePath()
		{
			string codebase = new Uri(typeof(Tx).Assembly.CodeBase).LocalPath.Replace(@"\", "/");
            // Assemblies under a service or bin folder read the file beside the assembly;
            // everything else reads a per-user copy keyed by trimmed version and language.
            if ((codebase.ToLower().IndexOf("service") != -1) ||
                (codebase.ToLower().IndexOf("/bin") != -1))
			{
				_fullPathToResource = codebase.Substring(0, codebase.LastIndexOf(@"/") + 1) + RESOURCEDLL;
				_fullPathToResource = _fullPathToResource.Replace(@"/",@"\");
			}
			else
			{
				string myDoc = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
				// Cuts version to x.y.z. without build number as we made th eassumption
				// that client's resourcage related to x.y.z. is compatible with all build numbers
				// for x.y.z. release                  
				string Version = TrimVersion(typeof (Tx).Assembly.GetName().Version.ToString());
				// newclient path	
				_fullPathToResource = myDoc + @"\NEWS\Client\" + Version + @"\" + CURRENT_LANG + @"\news.resource.dat";				
			}

			// Failing fast here reports both the expected path and the codebase it was derived
			// from.
			if(!File.Exists(_fullPathToResource)) 
				throw new Exception("Cannot find Resource File at path '" + _fullPathToResource + "'.\nAssembly codebase: " + codebase);  
		}

		/// <summary>
		/// Always recalculates the path, so a missing file throws here rather than returning null.
		/// </summary>
		private static Hashtable LoadResources()
		{
			CalculatePath();
			Hashtable result = null;
			FileStream fs = new FileStream(_fullPathToResource, FileMode.Open, FileAccess.Read);
			try
			{
				BinaryFormatter formatter = new BinaryFormatter();
				formatter.Binder = new ResourceBinder();
				result = (Hashtable) formatter.Deserialize(fs);
			}
			catch (SerializationException e)
			{
				throw new Exception("Failed to deserialize. Reason: " + e.Message);
			}
			finally
			{
				fs.Close();
				// calculate new checksum
				FileInfo fi = new FileInfo(_fullPathToResource);
				// Runs even when deserialization failed, so the recorded length can change without
				// a table being loaded.
				_resourceFileCheckSum = fi.Length;
			}
			return result;
		}

		/// <summary>
		/// Only lets the types a resource table is made of be read from the resource file
		/// </summary>
		private sealed class ResourceBinder : SerializationBinder
		{
			public override Type BindToType(string assemblyName, string typeName)
			{
				// Only Hashtable, string and object[] may be created while reading the file; any
				// other type name aborts the read.
				if (typeName == typeof(Hashtable).FullName)
					return typeof(Hashtable);
				if (typeName == typeof(string).FullName)
					return typeof(string);
				if (typeName == typeof(object[]).FullName)
					return typeof(object[]);
				throw new SerializationException("Unexpected type in resource file: " + typeName);
			}
		}

		private static string TrimVersion(string FullVersion)
		{			
			// Cuts version to x.y.z. without build number as we made th eassumption
			// that client's resourcage related to x.y.z. is compatible with all build numbers
			// for x.y.z. release
			int lastIndex = FullVersion.LastIndexOf(".");
			lastIndex = FullVersion.LastIndexOf(".", lastIndex - 1);
			return FullVersion.Substring(0, lastIndex);
		}

		public static string Get(string TAG, string LANGUAGE, string TAG_PARAMETER1, string TAG_PARAMETER2, string TAG_PARAMETER3)
		{
			// An empty tag returns an empty string without lookup; a null tag is not handled here.
			if (TAG == string.Empty)
				return "";

			string assemblyCodeBase = typeof (Tx).Assembly.CodeBase;
			object serverVal = null;

		 // The dbServer setting is only consulted when the assembly was not loaded over http;
		 // otherwise lookups always use the local resource file.
		 if(!assemblyCodeBase.StartsWith("http"))
				serverVal = ConfigurationSettings.AppSettings["dbServer"];

			// consulta si trm con ":"
			if(TAG.EndsWith(":"))
				return Get(TAG.Substring(0,TAG.Length -1),LANGUAGE, TAG_PARAMETER1, TAG_PARAMETER2, TAG_PARAMETER3) +":";
			// consulta si trm con "..."
			else if(TAG.EndsWith("..."))
				return Get(TAG.Substring(0,TAG.Length -3),LANGUAGE, TAG_PARAMETER1, TAG_PARAMETER2, TAG_PARAMETER3) + "...";
			else if(TAG.EndsWith("."))
				return Get(TAG.Substring(0,TAG.Length -1),LANGUAGE, TAG_PARAMETER1, TAG_PARAMETER2, TAG_PARAMETER3) + ".";
			else
			{
				string ret;

				if(serverVal != null && serverVal.ToString().Length > 0)
				{
					ret = GetFromDB(TAG,LANGUAGE);
				}
				else 
				{
					if (_resource == null)
					{
						_resource = LoadResources();
					}
				
					// An unknown tag comes back unchanged, and before parameter substitution, so
					// "%1" placeholders in it stay as they are.
					if (_resource[TAG] == null)
					{
						return TAG;
					}
					else
					{
						ret = _resource[TAG].ToString();
					
						if (ret == null || ret.Length == 0)
						{
							ret = TAG;
						}
					}
				}

				// A null parameter leaves its placeholder in place; an empty string removes it.
				if (TAG_PARAMETER1 != null)
					ret = ret.Replace("%1",TAG_PARAMETER1);
				if (TAG_PARAMETER2 != null)
					ret = ret.Replace("%2",TAG_PARAMETER2);
				if (TAG_PARAMETER3 != null)
					ret = ret.Replace("%3",TAG_PARAMETER3);
				
				// Turns the two-character sequence backslash-n stored in the text into a real line
				// break.
				ret = ret.Replace("\\n","\n");
		
				return (ret);				
			}
		}

		/// <summary>
		/// Check if resource file is the same version as memory
		/// If not, reloads it.
		/// </summary>
		public static void CheckVersion()
		{
			// If we're using the DB, or the resource hash is not loaded yet, we can be out of here
			if (_resource == null || _resourceFileCheckSum == long.MaxValue)
				return;

			// Not using DB : check to see if new version is available
			FileInfo fi = new FileInfo(_fullPathToResource);
			// Throws if the file has been deleted since it was loaded.
			long newVersionChecksum = fi.Length;
			if (_resourceFileCheckSum != newVersionChecksum)
			{
				// It has changed -> reload !
				_resource = null;
				_resourceFileCheckSum = newVersionChecksum;
			}
		}

		private static string GetFromDB(string TAG, string LANGUAGE)
		{
			string SelectStmt;

			// Results, including tags with no row, are cached per tag and language for the process
			// lifetime and never invalidated.
			if (_cache.Contains(TAG + '\t' + LANGUAGE))
				return (string)_cache[TAG + '\t' + LANGUAGE];

			SelectStmt = "select str_value from RES_STRINGS where str_tag = @tag AND str_language = @language";

			using (SqlConnection cn = Connection.Get())
			{
				using (SqlCommand cmd = new SqlCommand(SelectStmt, cn))
				{
					cmd.Parameters.AddWithValue("@tag", TAG ?? string.Empty);
					cmd.Parameters.AddWithValue("@language", LANGUAGE ?? string.Empty);
					string ret;
					ret = (string) cmd.ExecuteScalar();
					// No matching row yields the tag itself, which is then cached like a real
					// translation.
					if (ret == null)
						ret = TAG;
					// Another thread may have cached the same key between the check and here,
					// so the shared table is written under a lock and the entry overwritten.
					lock (_cache.SyncRoot)
					{
						_cache[TAG + '\t' + LANGUAGE] = ret;
					}

					return ret;
				}
			}
		}

		public static string Get(string TAG)
		{
			return Get(TAG, CURRENT_LANG, null, null, null);
		}

		public static string Get(string TAG, string TAG_PARAMETER1)
		{
			return Get(TAG, CURRENT_LANG, TAG_PARAMETER1, null, null);
		}

		public static string Get(string TAG, string TAG_PARAMETER1, string TAG_PARAMETER2)
		{
			return Get(TAG, CURRENT_LANG, TAG_PARAMETER1, TAG_PARAMETER2, null);
		}

		public static string Get(string TAG, string TAG_PARAMETER1, string TAG_PARAMETER2, string TAG_PARAMETER3)
		{
			return Get(TAG, CURRENT_LANG, TAG_PARAMETER1, TAG_PARAMETER2, TAG_PARAMETER3);
		}
		/// <summary>
		/// Replaces label tags in controls included within controls collection given
		/// </summary>
		/// <param name="controls">Control collection to change all of its tags</param>
		/// <param name="LANGUAGE">Language used to extract labels from DB</param>
		public static void ReplaceTags(Control[] controls, string LANGUAGE)
		{
			foreach (Control c in controls)
			{
				ReplaceTagsSingleControl(c, LANGUAGE);
			}
		}

		/// <summary>
		/// Replaces simple tag if existing in Text property for given Component
		/// </summary>
		/// <param name="c">Component to replace tags</param>
		/// <param name="LANGUAGE">Language used to extract labels from DB</param>
		public static void ReplaceTagsSingleControl(Control c, string LANGUAGE)
		{
			// Replaces the whole caption as one tag, so text that is already translated is looked
			// up again and normally returned unchanged.
			if (c != null)			
				// Win 
				c.Text = FinalReplaceTags(c.Text, LANGUAGE);
			
		}

		/// <summary>
		/// Replaces simple tag if existing in Text property for given Component
		/// </summary>
		/// <param name="c">Web component to replace tags</param>
		/// <param name="LANGUAGE">Language used to extract labels from DB</param>
		public static void ReplaceTagsSingleControl(System.Web.UI.WebControls.WebControl c, string LANGUAGE)
		{
			if (c != null)
			{
				// Web
				PropertyInfo textProperty = c.GetType().GetProperty("Text"); 
				if (textProperty != null)
				{
					// Has a Text property
					// get it			
					string text = textProperty.GetValue(c, null) as string;
					textProperty.SetValue(c, FinalReplaceTags(text, LANGUAGE), null);										
					
				}
			}
		}

		public static void ReplaceTags(System.Web.UI.WebControls.WebControl c)
		{
			ReplaceTags(c, CURRENT_LANG);
		}

		public static void ReplaceTags(System.Web.UI.ControlCollection controls, string LANGUAGE)
		{
			foreach (System.Web.UI.Control c in controls)
			{
				// only WebControls
				if (c is System.Web.UI.WebControls.WebControl)
					ReplaceTagsSingleControl((System.Web.UI.WebControls.WebControl) c, LANGUAGE);
			}
		}

		/// <summary>
		/// Recurses only through WebControl children; a plain Control in between stops descent into
		/// its subtree.
		/// </summary>
		public static void ReplaceTags(System.Web.UI.WebControls.WebControl c, string LANGUAGE)
		{
			ReplaceTagsSingleControl(c, LANGUAGE);
			foreach (System.Web.UI.Control child in c.Controls)
			{
				if (child is System.Web.UI.WebControls.WebControl)
					ReplaceTags((System.Web.UI.WebControls.WebControl) child, LANGUAGE);
			}
		}

		public static void ReplaceTags(System.Web.UI.ControlCollection controls)
		{
			ReplaceTags(controls, CURRENT_LANG);
		}

		public static void ReplaceTags(System.Windows.Forms.Control c)
		{
			ReplaceTags(c, CURRENT_LANG);
		}

		/// <summary>
		/// Walks the whole Windows Forms control tree depth-first, parent before children.
		/// </summary>
		public static void ReplaceTags(System.Windows.Forms.Control c, string LANGUAGE)
		{
			ReplaceTagsSingleControl(c, LANGUAGE);
			foreach (Control child in c.Controls)
			{
				ReplaceTags(child, LANGUAGE);
			}		
		}

		public static void ReplaceTags(System.Windows.Forms.Control[] controls)
		{
			ReplaceTags(controls, CURRENT_LANG);
		}

		public static void ReplaceTags(System.Windows.Forms.MenuItem[] menuItems)
		{
			ReplaceTags(menuItems, CURRENT_LANG);
		}
      
		/// <summary>
		/// Submenu items are not visited; only the given array is translated.
		/// </summary>
		private static void ReplaceTags(MenuItem[] menuItems, string LANGUAGE)
		{
			foreach (MenuItem m in menuItems)
			{
				if (m != null)
					m.Text = FinalReplaceTags(m.Text, LANGUAGE);
			}
		}
		
		private static string FinalReplaceTags(string tag, string LANGUAGE)
		{
			return Get(tag, LANGUAGE, null, null, null);
		}
	}

}
