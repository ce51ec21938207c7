/*
 * Per-user settings through a static BaseOptionsStorage built with the same arguments as the one
 * in UserCredentials. Besides plain GetOption and SetOption, it keeps a newest-first list of
 * report Guids under "/Recent", "Values", capped at 25. GetRecent turns that list into sorted,
 * cropped Report arrays. The class also derives an e-mail address and a display name from an
 * account name, and GetStartupSettings gathers the client's start-up values into one array.
 */
using System;
using System.Collections;

namespace Ixnetra.News.Server
{
	public class UserOptions
	{
		const int C_ALL=268435455;
		/// <summary>
		/// Inside this class the field name hides the type name, so SystemOptions.GetFormatDefaults
		/// and GetPermissions below are calls on this instance.
		/// </summary>
		private static SystemOptions SystemOptions=new SystemOptions();
		private static Deployment Deployment=new Deployment();
		internal static BaseOptionsStorage Base=new BaseOptionsStorage(4,true);

		// User options

		public Entities.ValuePair GetOption(string path, string name)
		{
			return Base.baseGetOption(path,name);
		}
		public void SetOption(string path, string name, object value)
		{
			Base.baseSetOption(path,name,value);
		}
		public Entities.Report[] GetRecent(SortOrderEnum sort)
		{
			return this.GetRecent(sort,1,C_ALL);
		}
		public void EnableEncoding()
		{
			// Adds NEWS_SOURCE_EDITABLE with a null value only when it is absent, so repeated
			// calls change nothing.
			if(!Entities.Features.Current.Contains(Entities.FeaturesEnum.NEWS_SOURCE_EDITABLE))
				Entities.Features.Current[Entities.FeaturesEnum.NEWS_SOURCE_EDITABLE]=null;
		}
		public Entities.Report[] GetRecent(int iFrom, int iTo)
		{
			return this.GetRecent(SortOrderEnum.MODIFY_DATE_DESC,iFrom,iTo);
		}
		public Entities.Report[] GetRecent()
		{
			return this.GetRecent(SortOrderEnum.MODIFY_DATE_DESC,1,C_ALL);
		}
		public Entities.Report[] GetRecent(SortOrderEnum sort, int iFrom,int iTo)
		{
			Entities.ValuePair vp=GetOption("/Recent","Values");
			if(vp==null) return new Entities.Report[0];
			ArrayList alTops=(ArrayList)vp.Value;
			Persistance.ITable tb=Persistance.GlobalTable.Table(typeof(Entities.Report));
			ArrayList arl=new ArrayList();
			for(int t=0;t<alTops.Count;t++)
			{
				Guid key=(Guid)alTops[t];
				Entities.Report rep=(Entities.Report)tb.Get(key);
				if(rep!=null) arl.Add(rep);
				else
				{
					// Ids whose report no longer loads are dropped and the list is saved; t--
					// re-checks the slot the next id moved into.
					alTops.RemoveAt(t);
					Base.baseSetOption("/Recent","Values",alTops);
					t--;
				}
			}

			Entities.Report[] rp=(Entities.Report[])arl.ToArray(typeof(Entities.Report));
			// Sorting comes before cropping, so iFrom..iTo index the sorted order.
			BaseReportStorage.Sort(rp,sort);
			if(rp.Length>0)rp=BaseReportStorage.Crop(rp,iFrom,iTo);
			return rp;
		}
		public string GetEmail()
		{
			return GetEmail(Environment.CurrentUser);
		}
		public string GetEmail(string username)
		{
			if(username.LastIndexOf('/')>=0)
				username=username.Substring(username.LastIndexOf('/')+1);
			if(username.LastIndexOf('\\')>=0)
				username=username.Substring(username.LastIndexOf('\\')+1);
			return username+"@company.example";
		}
		public string GetUserFullname()
		{
			return GetUserFullname(Environment.CurrentUser);
		}
		public string GetUserFullname(string username)
		{
			if(username.LastIndexOf('/')>=0)
				username=username.Substring(username.LastIndexOf('/')+1);
			if(username.LastIndexOf('\\')>=0)
				username=username.Substring(username.LastIndexOf('\\')+1);
			// Upper-cases the first character, so "corp/user1" gives "User1"; an empty remainder
			// is returned as is.
			if(username.Length>0)username=username.Substring(0,1).ToUpper()+username.Substring(1);
			return username;
		}

		public void AddRecent(Entities.Report report)
		{
			AddRecent(report.id);
		}
		public void AddRecent(Guid id)
		{
			Entities.ValuePair vp=GetOption("/Recent","Values");
			ArrayList al;
			if(vp==null)al=new ArrayList();
			else al=(ArrayList)vp.Value;
			// The new id goes to the front and any later copy is removed, with i-- re-checking the
			// shifted slot, so each id appears once.
			al.Insert(0,id);
			for(int i=1;i<al.Count;i++) if(id==(Guid)al[i])
			{
				al.RemoveAt(i--);
				Base.baseSetOption("/Recent","Values",al);
			}
			// If the stored list held at most 25 ids, one insert leaves at most 26, and removing
			// index 25 restores the cap.
			if(al.Count>25)al.RemoveAt(25);
			Base.baseSetOption("/Recent","Values",al);
		}
		public object[] GetStartupSettings()
		{
			// Slot order is fixed: 0 user, 1 "/Page" "units" option, 2 format defaults, 3
			// permissions, 4 features; GetPermissions can throw for anonymous users.
			object[] ret=new object[5];
			ret[0]=Server.Environment.CurrentUser;
			ret[1]=GetOption("/Page","units");
			ret[2]=SystemOptions.GetFormatDefaults();
			ret[3]=SystemOptions.GetPermissions();
			// Features must be loaded before Current is stored in the result.
			Ixnetra.News.Entities.Features.LoadFeatures();
			ret[4]=Ixnetra.News.Entities.Features.Current;
			return ret;
		}
		public void ClearRecent()
		{
			ArrayList al=new ArrayList();
			Base.baseSetOption("/Recent","Values",al);
		}
	};
}
