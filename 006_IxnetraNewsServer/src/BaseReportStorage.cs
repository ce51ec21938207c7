/*
 * Keeps report headers, their content records and the folder tree in the tables returned by
 * GlobalTable.Table, and offers lookup, save, move, rename, copy and delete on them by id, by
 * folder or by path. Path-based overloads resolve the folder first and then call the folder-based
 * or id-based overload, so most checks live in the lowest overloads. A report header points to its
 * content through ChildId, and the content points back through Parent. The save overloads keep
 * both links in step and delete any content a header stops referencing. Every header or folder
 * write passes through UpdateAttr, which stamps modification data and checks that the parent
 * folder exists.
 */
using Ixnetra.News.Server.Persistance;
using Ixnetra.News.Entities;
using System;
using System.Collections;

namespace Ixnetra.News.Server
{

	/// <summary>
	/// Stores reports and report folders.
	/// </summary>
	internal class BaseReportStorage:BaseStorage
	{

		/// <summary>
		/// Only its root folder is read, in baseGetFolderType, to tell reports under the system
		/// root from all others.
		/// </summary>
		private SystemReportStorage SystemReportStorage=new SystemReportStorage();
		/// <summary>
		/// Only its root folder is read, in baseGetFolderFullPath, to decide whether the leading
		/// base path is trimmed.
		/// </summary>
		private UserReportStorage UserReportStorage=new UserReportStorage();
		internal BaseReportStorage(int storageType, bool relativeToUser):base(storageType, relativeToUser)
		{
		}

		/// <summary>
		/// Passed as iTo by the overloads that take no range; Crop clamps iTo to the list length,
		/// so any shorter list comes back whole.
		/// </summary>
		private const int C_ALL=268435455;

		internal Report baseGetReport(Guid id)
		{
			ITable ta=GlobalTable.Table(typeof (Report));
			// A missing id gives null here and is turned into a FileNotFoundException, so callers
			// never get null back.
			Report report=(Report) ta.Get(id);
			if(report == null)
				throw new System.IO.FileNotFoundException("Report not found.");
			return report;
		}

		internal Report baseGetReport(string path, string name)
		{
			Folder folder=null;
			folder=this.baseGetFolder(path, true);
			return this.baseGetReport(folder, name);
		}
		internal Report baseGetReport(Folder f, string name)
		{
			ITable ta=GlobalTable.Table(typeof (Report));
			// Reports are looked up by parent folder id plus name, so within one folder the name
			// acts as the key.
			Report report=(Report) ta.Get(f.id, name);
			if(report == null)
				throw new System.IO.FileNotFoundException("Report not found.");
			return report;
		}
		internal bool baseExistsReport(string path, string name)
		{
			Folder folder=null;
			folder=this.baseGetFolder(path, true);
			return this.baseExistsReport(folder, name);
		}
		internal bool baseExistsReport(Folder folder, string name)
		{

			// A null folder counts as "no such report" rather than an error.
			if (folder==null)
				return false;

			ITable ta=GlobalTable.Table(typeof (Report));
			Report report=(Report) ta.Get(folder.id, name);
			if(report == null)
				return false;

			return true;

		}
		internal bool baseExistsFolder(string path)
		{
			Folder folder=null;
			// A missing path is reported as false instead of letting the exception reach the
			// caller.
			try { folder=this.baseGetFolder(path, false); }
			catch (System.IO.FileNotFoundException) { return false; }
			if (folder == null)
				return false;
			return true;
		}
	

		internal ReportContent baseGetReportContent(string path, string name)
		{
			Report report=this.baseGetReport(path, name);
			if (report == null)
				throw new System.IO.FileNotFoundException("Report not found.");
			return this.baseGetReportContent(report);
		}


		internal string baseGetReportFullPath(Guid id)
		{
			ITable ta=GlobalTable.Table(typeof (Report));
			return this.baseGetReportFullPath((Report) ta.Get(id));
		}
		internal string baseGetReportFullPath(Report report)
		{
			ITable ta=GlobalTable.Table(typeof (Folder));
			// The folder path already ends with a slash, so the report name is appended directly:
			// report "b" in folder "a" gives "a/b".
			return this.baseGetFolderFullPath((Folder) ta.Get(report.Parent))+report.Name;
		}


		internal string baseGetFolderFullPath(Guid id)
		{
			ITable ta=GlobalTable.Table(typeof (Folder));
			return this.baseGetFolderFullPath((Folder) ta.Get(id));
		}
		internal string baseGetFolderFullPath(Folder folder)
		{

			string ret="";
			ITable ta=GlobalTable.Table(typeof (Folder));

			// Builds the path from the leaf upward, prepending each name; the root, whose Parent
			// is empty, adds no segment. For root > x > y the result is "x/y/".
			while(folder.Parent != Guid.Empty)
			{
				ret=folder.Name+"/"+ret;
				folder=(Folder) ta.Get(folder.Parent);
			}

			Folder r=this.UserReportStorage.GetFolder("/");

			// When the root reached is the parent of the user storage root, the first
			// _basepath.Length characters are cut, so paths in that tree come back relative to it.
			if (r.Parent == folder.id)
				return ret.Substring(UserReportStorage.Base._basepath.Length);
			return ret;

		}


		internal int baseGetReportType(Guid id)
		{
			ITable ta=GlobalTable.Table(typeof (Report));
			return this.baseGetReportType((Report) ta.Get(id));
		}

		internal int baseGetReportType(Report r)
		{
			// A report takes the type of the folder tree it lives in.
			return this.baseGetFolderType(r.Parent);
		}



		internal int baseGetFolderType(Guid id)
		{
			ITable ta=GlobalTable.Table(typeof (Folder));
			return this.baseGetFolderType((Folder) ta.Get(id));
		}
		
		internal int baseGetFolderType(Folder folder)
		{
			ITable ta=GlobalTable.Table(typeof (Folder));

			// Climbs to the top folder; the type depends only on which root the tree hangs from.
			while(folder.Parent != Guid.Empty)
			{
				folder=(Folder) ta.Get(folder.Parent);
			}

			
			Folder r=this.SystemReportStorage.GetFolder("/");
			
			// 1 means the tree hangs from the system storage root; any other root gives 2.
			if (r.id == folder.id)
				return 1;
			
			return 2;
			
		}
		
		internal ReportContent baseGetReportContent(Report report)
		{
			ITable ta=GlobalTable.Table(typeof (ReportContent));
			ReportContent content=(ReportContent) ta.Get(report.ChildId);
			if(content == null)
				throw new System.IO.FileNotFoundException("Invalid report content.");
			return content;
		}



		internal BaseStorageElement[] baseGetReportAndContent(string path, string name)
			{
				Report report=this.baseGetReport(path, name);
				if (report == null)
					throw new System.IO.FileNotFoundException("Report not found.");

				ITable ta=GlobalTable.Table(typeof (ReportContent));
				// Unlike baseGetReportContent, a missing content record is not an error here, so
				// the second element may be null.
				ReportContent content=(ReportContent) ta.Get(report.ChildId);

				// Element 0 is always the header and element 1 its content.
				BaseStorageElement[] elms = new BaseStorageElement[2];
				elms[0]=report;
				elms[1]=content;
				return elms;

			}
			internal BaseStorageElement[] baseGetReportAndContent(Folder folder, string name)
			{
				Report report=this.baseGetReport(folder, name);
				if (report == null)
					throw new System.IO.FileNotFoundException("Report not found.");

				ITable ta=GlobalTable.Table(typeof (ReportContent));
				ReportContent content=(ReportContent) ta.Get(report.ChildId);

				BaseStorageElement[] elms = new BaseStorageElement[2];
				elms[0]=report;
				elms[1]=content;
				return elms;

			}

			internal void baseSaveReport(Report report, string path)
			{
				Folder folder=base.baseGetFolder(path);
				this.baseSaveReport(report, folder.id);
		
		}
		internal void baseSaveReport(Report report, Guid parentid)
		{


			ITable ta=GlobalTable.Table(typeof (Report));
			// Reads the stored version to find content that this save would leave unreferenced.
			Report old=(Report) ta.Get(report.id);
			if(old != null)
			{
				// Content is deleted only when the old header had content and the new one points
				// elsewhere; a save with the same ChildId deletes nothing.
				if (old.ChildId != Guid.Empty)
				if (old.ChildId != report.ChildId)
				{
					ITable ia=GlobalTable.Table(typeof (ReportContent));
					ia.Delete(old.ChildId);
				}
			}

			
			// Parent is set before UpdateAttr so the existence check runs against the folder being
			// saved into.
			report.Parent=parentid;
			this.UpdateAttr(report);
			ta.Set(report);
		}

		internal void baseSaveReport(Report report)
		{
			this.baseSaveReport(report, report.Parent);
		}
		internal void baseSaveReport(ReportContent content)
		{

			// Content must already name its header, because the header's ChildId is rewritten to
			// point back to it.
			if(content.Parent == Guid.Empty)
				throw new Exception("Missing report header reference.");

			ITable ta=GlobalTable.Table(typeof (ReportContent));
			ITable ca=GlobalTable.Table(typeof (Report));

			Report cry=(Report) ca.Get(content.Parent);
			cry.ChildId=content.id;
			this.UpdateAttr(cry);
			// The header is written before the content, so its ChildId is already updated even if
			// the content write then fails.
			ca.Set(cry);

			ta.Set(content);
		}



		internal void baseSaveReport(Report report, ReportContent content)
		{
			this.baseSaveReport(report, content, report.Parent);
		}
		
		internal void baseSaveReport(Report report, ReportContent content, string path)
		{
			Folder folder=base.baseGetFolder(path);
			this.baseSaveReport(report, content, folder.id);
		}
		
		internal void baseSaveReport(Report report, ReportContent content, Guid parentid)
		{
			// ChildId must be set before the header is saved, because baseSaveReport compares it
			// with the stored value and deletes the previous content when they differ.
			report.ChildId=content.id;
			this.baseSaveReport(report, parentid);
			// The back-reference is set after the header save; baseSaveReport(content) then points
			// the header at this content again and writes the header a second time.
			content.Parent=report.id;
			this.baseSaveReport(content);
		}



		internal Folder baseGetFolder(string path)
		{
			return base.baseGetFolder(path);
		}
		internal Folder baseGetFolder(Guid id)
		{
			return base.baseGetFolder(id);
		}
		internal Folder[] baseGetFolders(string path)
		{
			return base.baseGetFolders(path);
		}
		internal Folder[] baseGetFolders(Folder f)
		{
			return base.baseGetFolders(f);
		}


		internal Report[] baseGetReports(string path)
		{
			return this.baseGetReports(path, SortOrderEnum.NAME, 1, C_ALL);
		}
		internal Report[] baseGetReports(string path, int iFrom, int iTo)
		{
			return this.baseGetReports(path, SortOrderEnum.NAME, iFrom, iTo);
		}
		internal Report[] baseGetReports(string path, SortOrderEnum sort, int iFrom, int iTo)
		{
			Folder f=base.baseGetFolder(path);
			return this.baseGetReports(f, sort, iFrom, iTo);
		}
		internal Report[] baseGetReports(string path, SortOrderEnum sort)
		{
			return this.baseGetReports(path, sort, 1, C_ALL);
		}
		internal Report[] baseGetReports(Folder f, SortOrderEnum sort)
		{
			return this.baseGetReports(f, sort, 1, C_ALL);
		}

		internal Report[] baseGetReports(Folder f, SortOrderEnum sort, int iFrom, int iTo)
		{
			ITable ta=GlobalTable.Table(typeof (Report));
			Report[] results=(Report[]) ta.List(f.id, typeof (Report));
			// With NAME the order is whatever ta.List returns; every other order is sorted in
			// place before cropping.
			if (sort != SortOrderEnum.NAME)
				Sort(results, sort);
			// An empty list skips Crop and is returned as is.
			if (results.Length > 0)
				results = Crop(results, iFrom, iTo);
			return results;
		}

		internal Report[] baseGetReports(Folder f, int iFrom, int iTo)
		{
			return this.baseGetReports(f, SortOrderEnum.NAME, iFrom, iTo);
		}

		internal Report[] baseGetReports(Folder f)
		{
			return this.baseGetReports(f, SortOrderEnum.NAME, 1, C_ALL);
		}

		internal void baseSaveFolder(Folder folder, string path)
		{
			Folder fp=base.baseGetFolder(path);
			folder.Parent=fp.id;
			this.baseSaveFolder(folder);
		}
		internal void baseSaveFolder(Folder folder)
		{
			// An empty Parent is accepted only for an existing folder that is already a root; a
			// new folder, or an existing one being detached to the top, throws.
			if(folder.Parent == Guid.Empty)
				if (BaseManager.getNew(folder) || base.baseGetFolder(folder.id).Parent != Guid.Empty)
					throw new Exception("Missing folder location.");

			ITable ta=GlobalTable.Table(typeof (Folder));
			this.UpdateAttr(folder);
			ta.Set(folder);
		}

		private void DeleteBrowser(Folder f, ArrayList childFolders, ArrayList childReports)
		{
			// Collects in pre-order, each folder before its children, so reading the lists
			// backward in baseDeleteFolder goes from the deepest items upward.
			childFolders.Add(f);
			childReports.AddRange(this.baseGetReports(f));
			Folder[] fs=this.baseGetFolders(f);
			foreach(Folder sub in fs)
				this.DeleteBrowser(sub, childFolders, childReports);
		}
		internal void baseDeleteFolder(Folder folder)
		{
			ArrayList childFolders=new ArrayList();
			ArrayList childReports=new ArrayList();
			this.DeleteBrowser(folder, childFolders, childReports);
			// Every collected report is deleted, together with its content, before any folder is
			// removed.
			for (int x=childReports.Count-1; x>=0; x--)
				this.baseDeleteReport((Report) childReports[x]);
			ITable ta=GlobalTable.Table(typeof (Folder));
			// Walking the pre-order list backward deletes every subfolder before its parent, and
			// the starting folder last.
			for (int x=childFolders.Count-1; x>=0; x--)
				ta.Delete(((BaseStorageElement) childFolders[x]).id);
		}
		internal void baseDeleteFolder(string fullPath)
		{
			Folder folder=base.baseGetFolder(fullPath);
			this.baseDeleteFolder(folder);
		}

		internal void baseDeleteReport(Report report)
		{
			ITable ma=GlobalTable.Table(typeof (ReportContent));
			// Content is deleted before its header, using the ChildId the header holds.
			ma.Delete(report.ChildId);
			ITable ta=GlobalTable.Table(typeof (Report));
			ta.Delete(report.id);
		}
		internal void baseDeleteReport(string path, string name)
		{
			Report report=this.baseGetReport(path, name);
			this.baseDeleteReport(report);
		}
		internal void baseDeleteReport(Folder folder, string name)
		{
			Report report=this.baseGetReport(folder, name);
			this.baseDeleteReport(report);
		}




		internal void baseMoveReport(Report report, Folder target)
		{
			// The new parent is stored through baseSaveReport, whose UpdateAttr fails if the
			// target folder cannot be found.
			report.Parent=target.id;
			this.baseSaveReport(report);
		}
		internal void baseMoveReport(string path, string name, string newpath)
		{
			Report report=this.baseGetReport(path, name);
			Folder target=this.baseGetFolder(newpath);

			this.baseMoveReport(report, target);
		}
		internal void baseMoveReport(Report report, string newpath)
		{
			Folder target=this.baseGetFolder(newpath);
			this.baseMoveReport(report, target);
		}


		internal void baseRenameReport(string path, string name, string newname)
		{
			Report report=this.baseGetReport(path, name);
			// Only the name changes; the report keeps its folder, id and content.
			report.Name=newname;
			this.baseSaveReport(report);
		}

		internal void baseRenameReport(Folder folder, string name, string newname)
		{
			Report report=this.baseGetReport(folder, name);
			report.Name=newname;
			this.baseSaveReport(report);
		}

		internal void baseRenameReport(Report report, string newname)
		{
			report.Name=newname;
			this.baseSaveReport(report);
		}

		internal void baseCopyReport(Report report, string newpath)
		{
			Folder target=this.baseGetFolder(newpath);
			this.baseCopyReport(report, target);
		}
		
		internal void baseCopyReport(string path, string name, string newpath, string newname)
		{
			Report report=this.baseGetReport(path, name);
			// Only the loaded object is renamed; the stored source keeps its name, because the
			// copy gets a new id before it is saved.
			report.Name=newname;
			this.baseCopyReport(report, newpath);
		}
		
		internal void baseCopyReport(Report report, Folder folder)
		{
			
			// A copy into the report's own folder is refused.
			if (report.Parent == folder.id)
				throw new Exception("Report cannot copy into itself");
			
			// The passed object itself gets a new id and is saved as new, with a copy of its
			// content under a new id, so deleting either leaves the other whole.
			ReportContent content=this.baseGetReportContent(report);
			content.id=Guid.NewGuid();
			// Marking both objects as new makes UpdateAttr stamp fresh Created data; since no
			// stored header has the new id, baseSaveReport deletes no content.
			BaseManager.setNew(content, true);
			report.id=Guid.NewGuid();
			BaseManager.setNew(report, true);
			this.baseSaveReport(report, content, folder.id);
		
		}
		
		internal void baseCopyFolder(string fullPath, string newpath)
		{
			Folder folder=base.baseGetFolder(fullPath);
			this.baseCopyFolder(folder, newpath);
		}


		internal void baseCopyFolder(Folder folder, string newpath)
		{
			Folder target=base.baseGetFolder(newpath);
			this.baseCopyFolder(folder, target);
		}

		internal void baseCopyFolder(Folder folder, Folder target)
		{

			Folder fold=target;
			// Walks up through the target's ancestors and refuses the copy if the source folder is
			// among them.
			while(fold.Parent != Guid.Empty)
			{
				if (fold.Parent == folder.id)
					throw new Exception("Cannot copy a folder into a subfolder of itself.");
				fold=base.baseGetFolder(fold.Parent);
			}

			// Get the original list
			Folder[] folders=this.baseGetFolders(folder);
			Report[] childReports=this.baseGetReports(folder);

			// And the new identity settings
			folder.id=Guid.NewGuid();
			folder.Parent=target.id;
			BaseManager.setNew(folder, true);
			// The new folder is saved before its children so that UpdateAttr can find it as their
			// parent.
			this.baseSaveFolder(folder);

			// Copy child reports
			foreach(Report r in childReports)
				this.baseCopyReport(r, folder);

			// Copy sub-folders
			foreach(Folder f in folders)
				this.baseCopyFolder(f, folder);

		}



		private void UpdateAttr(BaseStorageFileElement value)
		{
			// Modified data is stamped on every save; Created data only while the object is still
			// marked new.
			value.Modified=DateTime.Now;
			value.UserModified=Environment.CurrentUser;
			if (BaseManager.getNew(value))
			{
				value.Created=DateTime.Now;
				value.UserCreated=Environment.CurrentUser;
			}
			// An element with an empty Parent skips the folder check.
			if (value.Parent != Guid.Empty )
			{
				Folder rf=this.baseGetFolder(value.Parent);
				if (rf == null)
					throw new Exception("News: Could not find folder '"+value.Parent+"'.");
			}
		}




		internal void baseMoveFolder(Folder folder, Folder target)
		{
			// Walks up from the target, as a copy does: a folder cannot move into itself or below itself.
			Folder fold=target;
			// Stops at the moving folder or at the root. Moving a into a/b: the walk from b
			// reaches a and the move is refused; moving it into an unrelated c reaches the root
			// and goes ahead.
			while (fold.id != folder.id && fold.Parent != Guid.Empty)
				fold=base.baseGetFolder(fold.Parent);
			if (fold.id == folder.id)
				throw new Exception("Cannot move a folder into itself or a subfolder of itself.");
			// Only Parent changes, so the whole subtree moves along with it.
			folder.Parent=target.id;
			this.baseSaveFolder(folder);
		}

		internal void baseMoveFolder(string fullPath, string newpath)
		{
			Folder folder=this.baseGetFolder(fullPath);
			Folder target=this.baseGetFolder(newpath);
			this.baseMoveFolder(folder, target);
		}
		
		internal void baseMoveFolder(Folder folder, string newpath)
		{
			Folder target=this.baseGetFolder(newpath);
			this.baseMoveFolder(folder, target);
		}


		internal void baseRenameFolder(string path, string newname)
		{
			Folder folder=this.baseGetFolder(path);
			folder.Name=newname;
			this.baseSaveFolder(folder);
		}



		internal static Report[] Crop(Report[] results, int iFrom, int iTo)
		{
			// Positions are 1-based and inclusive; a request that starts at 1 and reaches or
			// passes the end returns the input array itself.
			if (iFrom != 1 || iTo < results.Length)
			{
				if (iTo > results.Length)
					iTo = results.Length;
				if (iFrom < 1)
					iFrom = 1;
				// An iFrom past the clamped iTo gives an empty page.
				Report[] cpp=new Report[Math.Max(iTo-iFrom+1, 0)];
				// Example: 5 reports, iFrom 2, iTo 10: iTo clamps to 5, giving 4 reports,
				// results[1] through results[4].
				for (int i=0; i<cpp.Length; i++)
					cpp[i]=results[iFrom+i-1];
				results=cpp;

			}

			return results;
		}

		internal static void Sort(Report[] results, SortOrderEnum sort)
		{
			Report tmp;
			bool swap;
			// Bubble sort in place: Length-1 passes, each comparing every neighbouring pair. A
			// swap happens only on a strict comparison, so equal keys keep their relative order;
			// an order not listed in the switch leaves the array unchanged.
			for(int pass = 1;pass< results.Length;pass++)
				for (int i = 1; i < results.Length; i++)
				{
					swap=false;
					switch(sort)
					{
						case SortOrderEnum.AUTHOR:
							// Ascending orders swap when the left element is greater; each _DESC
							// case inverts the test.
							if (results[i-1].UserCreated.CompareTo(results[i].UserCreated) > 0)
								swap=true;
							break;
						case SortOrderEnum.AUTHOR_DESC:
							if (results[i-1].UserCreated.CompareTo(results[i].UserCreated) < 0)
								swap=true;
							break;
						case SortOrderEnum.CREATE_DATE:
							if (results[i-1].Created > results[i].Created)
								swap=true;
							break;
						case SortOrderEnum.CREATE_DATE_DESC:
							if (results[i-1].Created < results[i].Created)
								swap=true;
							break;
						case SortOrderEnum.MODIFY_DATE:
							if (results[i-1].Modified > results[i].Modified)
								swap=true;
							break;
						case SortOrderEnum.MODIFY_DATE_DESC:
							if (results[i-1].Modified < results[i].Modified)
								swap=true;
							break;
						case SortOrderEnum.NAME:
							if (results[i-1].Name.CompareTo(results[i].Name) > 0)
								swap=true;
							break;
						case SortOrderEnum.NAME_DESC:
							if (results[i-1].Name.CompareTo(results[i].Name) < 0)
								swap=true;
							break;
					}
					if (swap)
					{
						tmp = results[i];
						results[i] = results[i - 1];
						results[i - 1] = tmp;
					}
				}
		}

	}
}
