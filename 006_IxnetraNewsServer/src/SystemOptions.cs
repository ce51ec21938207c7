/*
 * Server-wide settings backed by one static BaseOptionsStorage that every instance shares.
 * GetOption and SetOption pass straight through to it. The most-accessed report list is kept under
 * path "/Top", name "Values", as an ArrayList of TopData: AddTop reorders it by access count and
 * caps it at five, and GetTop turns it into Report objects, dropping entries whose report is gone.
 * Format defaults and named templates are read from files under the mapped application path,
 * permissions come from configuration, and license queries go to KeyManager.ManagerClass.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.IO;

using Ixnetra.News.Entities;

namespace Ixnetra.News.Server
{
	public class SystemOptions
	{
		/// <summary>
		/// Upper index the parameterless GetTop passes to Crop, so the range asked for runs from
		/// item 1 up to this value.
		/// </summary>
		const int C_ALL=268435455;
		/// <summary>
		/// Cap on stored TopData entries; RecalculateTop drops any entries past it from the end of
		/// the list.
		/// </summary>
		const int C_MAX_TOP = 5;
		/// <summary>
		/// Static, so the "/Top" list and every other option here are shared by all SystemOptions
		/// instances, including the throwaway one AddTop creates.
		/// </summary>
		internal static BaseOptionsStorage Base = new BaseOptionsStorage(3,false);

		static SystemOptions()
		{
		}
		public ValuePair GetOption(string path, string name)
		{
			return Base.baseGetOption(path,name);
		}
		public void SetOption(string path, string name, object value)
		{
			Base.baseSetOption(path,name,value);
		}
		public string[] GetFormatDefaults()
		{
			// Each line of defaults.nwt becomes one element, in file order; a missing file
			// surfaces as the exception StreamReader throws.
			ArrayList alFormats=new ArrayList();
			string strFormats=Server.Environment.MapPath("defaults.nwt");
			StreamReader sr=new StreamReader(strFormats);
			for(string l=sr.ReadLine();l!=null;l=sr.ReadLine())
			{
				alFormats.Add(l);
			}
			return (string[])alFormats.ToArray(typeof(string));
		}
		public Permissions GetPermissions()
		{
			Permissions pe=new Permissions();
			string appname=Server.Environment.AppName;
			pe.CanWriteCommonReports=Persistance.GlobalSettings.GetConfig(appname,"CanWriteInCommonFolders");
			pe.CanWritePersonalReports=Persistance.GlobalSettings.GetConfig(appname,"CanWriteInPersonalFolders");
			pe.CanReadCommonReports=Persistance.GlobalSettings.GetConfig(appname,"CanReadInCommonFolders");
			pe.CanReadPersonalReports=Persistance.GlobalSettings.GetConfig(appname,"CanReadInPersonalFolders");
			pe.CanExploreFromHome=Persistance.GlobalSettings.GetConfig(appname,"CanExploreFromHome");
			pe.CanAdminister=Persistance.GlobalSettings.GetConfig(appname,"CanAdminister");
			// Personal folders need a known user, so an anonymous caller with personal read or
			// write enabled gets an exception instead of a Permissions object.
			if(pe.CanReadPersonalReports || pe.CanWritePersonalReports)
				if(Environment.IsAnonymous)
					throw new Exception(Resources.Tx.Get("ERR_PERSONAL_NO_AUTHENTICATED"));
			// AuthenticatedUser is null for anonymous callers.
			pe.AuthenticatedUser=Environment.IsAnonymous?null:Environment.CurrentUser;
			return pe;
		}
		public Entities.Report[] GetTop()
		{
			return this.GetTop(1,C_ALL);
		}
		public Entities.Report[] GetTop(int iFrom, int iTo)
		{
			// Reports come back in stored order, which RecalculateTop keeps as highest Accessed
			// first; Crop then narrows the result to iFrom..iTo.
			ValuePair vp=GetOption("/Top","Values");
			if(vp==null) return new Entities.Report[0];

			ArrayList alTops=(ArrayList)vp.Value;
			if(alTops==null) return new Entities.Report[0];

			Persistance.ITable tb=Persistance.GlobalTable.Table(typeof(Entities.Report));
			ArrayList arl=new ArrayList();
			for(int t=0;t<alTops.Count;t++)
			{
				Guid key=((TopData)alTops[t]).ReportID;
				Entities.Report rep=(Entities.Report)tb.Get(key);
				if(rep!=null) arl.Add(rep);
				else
				{
					// A TopData whose report no longer loads is removed and the shorter list saved
					// at once; t-- makes the loop revisit the index the next entry slid into.
					alTops.RemoveAt(t);
					Base.baseSetOption("/Top","Values",alTops);
					t--;
				}
			}

			Entities.Report[] rp=(Entities.Report[])arl.ToArray(typeof(Entities.Report));

			// Crop is not called on an empty array.
			if(rp.Length>0)rp=BaseReportStorage.Crop(rp,iFrom,iTo);
			return rp;
		}

		void RecalculateTop(System.Guid id)
		{
			RecalculateTop(id,false);
		}
		void RecalculateTop(System.Guid id, bool increment)
		{
			SystemReportStorage st=new SystemReportStorage();
			RecalculateTop(st.GetReport(id));
		}
		void RecalculateTop(Entities.Report r)
		{
			RecalculateTop(r,false);
		}
		/// <summary>
		/// Moves report r to its rank in the stored top list, optionally counting one more access,
		/// and saves the rebuilt list.
		/// </summary>
		void RecalculateTop(Entities.Report r, bool increment)
		{
			ValuePair vp=GetOption("/Top","Values");
			ArrayList alNew=new ArrayList();
			if(vp!=null && vp.Value!=null && ((ArrayList)vp.Value).Count>0)
			{
				ArrayList al=(ArrayList)vp.Value;
				TopData td=null;
				foreach(TopData tp in al)
				{
					if(tp.ReportID==r.id)
					{
						td=tp;
						if(increment)td.Accessed++;
						// The break must follow Remove, because going on enumerating an ArrayList
						// after changing it would throw.
						al.Remove(tp);
						break;
					}
				}
				if(td==null) td=new TopData(r.id);
				bool bInserted=false;
				// Rebuilds the list, putting td just before the first entry with strictly fewer
				// accesses, so on a tie the existing entry stays first. Example: stored counts
				// 9,5,3,3,1, td is the second 3 and is raised to 4; after removal the list is
				// 9,5,3,1 and the rebuilt list is 9,5,4,3,1.
				foreach(TopData tp in al)
				{
					if(!bInserted && td.Accessed>tp.Accessed)
					{
						alNew.Add(td);
						bInserted=true;
					}
					alNew.Add(tp);
				}
				// td, if not placed ahead of any entry, is appended only while a slot is free, so
				// a new low-count report never pushes out a full list.
				if(!bInserted && alNew.Count<C_MAX_TOP)alNew.Add(td);
				while(alNew.Count>C_MAX_TOP)alNew.RemoveAt(alNew.Count-1);
			}
			else alNew.Add(new TopData(r.id));
			Base.baseSetOption("/Top","Values",alNew);
		}
		public void AddTop(Entities.Report r)
		{
			// A new instance reaches the private RecalculateTop with increment true; the list it
			// updates is still the shared static Base.
			new SystemOptions().RecalculateTop(r,true);
		}
		public void AddTop(Guid id)
		{
			AddTop((new SystemReportStorage()).GetReport(id));
		}
		public void ClearTop()
		{
			Base.baseSetOption("/Top","Values",new System.Collections.ArrayList());
		}
		public object GetTemplate(string Template)
		{
			ListDictionary hash=new ListDictionary();
			StreamReader r=null;
			// The name is checked before any file access, so only relative names without a colon
			// or a ".." segment reach MapPath.
			if(!IsTemplateName(Template)) throw new Exception("Template '"+Template+"' not found.");
			try
			{
				r=File.OpenText(Server.Environment.MapPath(Template+".template"));
			}
			catch(Exception e)
			{
				// Only a missing file becomes the "not found" message; any other I/O error is
				// rethrown unchanged.
				if(e is FileNotFoundException) throw new Exception("Template '"+Template+"' not found.");
				else throw;
			}
			string text=r.ReadToEnd();
			r.Close();

			string dictDelimeter="############################";

			// Sections are split by a run of '#' characters. After a delimiter come one separator
			// character, then the key, which ends one character before the next '#'. A second
			// delimiter follows, and after two more characters the value, which runs up to the
			// next delimiter. The text must end with a delimiter, keys cannot contain '#', and a
			// repeated key makes ListDictionary.Add throw.
			int keyPos=text.IndexOf(dictDelimeter);
			// Parsing stops once two or fewer characters follow the last delimiter.
			while(keyPos+dictDelimeter.Length+2<text.Length)
			{
				int valuePos=text.IndexOf("#",keyPos+dictDelimeter.Length+1);
				string key=text.Substring(keyPos+dictDelimeter.Length+1,valuePos-keyPos-dictDelimeter.Length-2);
				keyPos=text.IndexOf(dictDelimeter,valuePos+dictDelimeter.Length+1);
				string value=text.Substring(valuePos+dictDelimeter.Length+2,keyPos-valuePos-dictDelimeter.Length-2);
				hash.Add(key,value);
			}
			return hash;
		}
		/// <summary>
		/// Example: "reports/main" passes; "reports/../x", "C:x", a rooted path, null and "" are
		/// all refused.
		/// </summary>
		static bool IsTemplateName(string name)
		{
			if(name==null || name.Length==0) return false;
			if(name.IndexOf(':')>=0 || Path.IsPathRooted(name)) return false;
			foreach(string segment in name.Split('/','\\'))
			{
				if(segment.Trim()=="..") return false;
			}
			return true;
		}
		public string GetStorageLocation()
		{
			return Persistance.GlobalSettings.ConnectionString;
		}

		#region "KeyManager Version 2.0"
		internal static void FullCheckTrial()
		{
			KeyManager.ManagerClass kMngr = new KeyManager.ManagerClass();
			kMngr.ValidateServer();
		}

		public static void ActivateServer(string rik)
		{
			try
			{
				KeyManager.ManagerClass kMngr = new KeyManager.ManagerClass();
				kMngr.ActivateServer(rik);
			}
			catch(Exception e)
			{
				throw e;
			}
		}

		/// <summary>
		/// maxConns and fec start as -1 and null and are filled through ref by
		/// GetServerInformation; this method returns the first and GetExpirationDate the second.
		/// </summary>
		public static int GetRegisteredConnections()
		{
			KeyManager.ManagerClass kMngr = new KeyManager.ManagerClass();
			int maxConns = -1;
			System.Object fec = null;
			kMngr.GetServerInformation(ref maxConns, ref fec);
			return maxConns;
		}

		public static object GetExpirationDate()
		{
			KeyManager.ManagerClass kMngr = new KeyManager.ManagerClass();
			int maxConns = -1;
			System.Object fec = null;
			kMngr.GetServerInformation(ref maxConns, ref fec);
			return fec;
		}

		public static string GetActivationNumber(string serial)
		{
			KeyManager.ManagerClass kMngr = new KeyManager.ManagerClass();
			return kMngr.CreateActivationNumber(serial);
		}
		#endregion
	};
}
