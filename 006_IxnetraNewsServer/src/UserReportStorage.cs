/*
 * Report and folder store for the per-user scope, with the same members and forwarding as
 * SystemReportStorage, but backed by its own static BaseReportStorage built with arguments 2 and
 * true. Every method hands its arguments unchanged to that shared object and returns its result,
 * so lookups, saves, moves, copies and deletes keep BaseReportStorage's rules for paths, missing
 * items and errors. Items are again addressed by Guid, path plus name or Folder plus name, with
 * optional SortOrderEnum and iFrom..iTo paging.
 */
using System;
using System.Security.Cryptography;

using Ixnetra.News.Server.Persistance;
using Ixnetra.News.Entities;


namespace Ixnetra.News.Server
{
	public class UserReportStorage
	{
		/// <summary>
		/// One instance for the whole type, separate from SystemReportStorage.Base; switching a
		/// caller between the two classes switches which store it reads and writes.
		/// </summary>
		internal static BaseReportStorage Base =
		new BaseReportStorage(2,true);

		/// <summary>
		/// The explicit empty static constructor makes Base initialise just before the first use of
		/// UserReportStorage.
		/// </summary>
		static UserReportStorage()
		{
		}

		/// <summary>
		/// Looking up by Guid does not involve a path, so the result does not depend on where the
		/// report sits in the folder tree.
		/// </summary>
		public Report GetReport(Guid id)
		{
			return Base.baseGetReport(id);
		}
		public Report GetReport(string path,string name)
		{
			return Base.baseGetReport(path,name);
		}
		public Report GetReport(Folder folder,string name)
		{
			return Base.baseGetReport(folder,name);
		}

		public ReportContent GetReportContent(string path,string name)
		{
			return Base.baseGetReportContent(path,name);
		}
		public string GetReportFullPath(Guid id)
		{
			return Base.baseGetReportFullPath(id);
		}
		public string GetReportFullPath(Report report)
		{
			return Base.baseGetReportFullPath(report);
		}
		public string GetFolderFullPath(Guid id)
		{
			return Base.baseGetFolderFullPath(id);
		}
		public bool ExistsFolder(string path)
		{
			return Base.baseExistsFolder(path);
		}
		public bool ExistsReport(string path, string name)
		{
			return Base.baseExistsReport(path,name);
		}
		public bool ExistsReport(Folder folder, string name)
		{
			return Base.baseExistsReport(folder,name);
		}
		public string GetFolderFullPath(Folder folder)
		{
			return Base.baseGetFolderFullPath(folder);
		}
		public int GetReportType(Guid id)
		{
			return Base.baseGetReportType(id);
		}
		public int GetReportType(Report r)
		{
			return Base.baseGetReportType(r);
		}
		public int GetFolderType(Guid id)
		{
			return Base.baseGetFolderType(id);
		}
		public int GetFolderType(Folder folder)
		{
			return Base.baseGetFolderType(folder);
		}
		public ReportContent GetReportContent(Report report)
		{
			return Base.baseGetReportContent(report);
		}
		/// <summary>
		/// Returns the report and its content in one call, as a BaseStorageElement array filled by
		/// BaseReportStorage.
		/// </summary>
		public BaseStorageElement[] GetReportAndContent(string path,string name)
		{
			return Base.baseGetReportAndContent(path,name);
		}
		public BaseStorageElement[] GetReportAndContent(Folder folder, string name)
		{
			return Base.baseGetReportAndContent(folder, name);
		}
		public void SaveReport(Report report, string path)
		{
			Base.baseSaveReport(report,path);
		}
		public void SaveReport(Report report, Guid parentid)
		{
			Base.baseSaveReport(report,parentid);
		}
		public void SaveReport(Report report)
		{
			Base.baseSaveReport(report);
		}
		public void SaveReport(ReportContent content)
		{
			Base.baseSaveReport(content);
		}
		public void SaveReport(Report report, ReportContent content)
		{
			// The save target is read from report.Parent, which must be set beforehand.
			Base.baseSaveReport(report,content,report.Parent);
		}
		public void SaveReport(Report report, ReportContent content, string path)
		{
			Base.baseSaveReport(report,content,path);
		}
		public void SaveReport(Report report, ReportContent content, Guid parentid)
		{
			Base.baseSaveReport(report,content,parentid);
		}
		public Folder GetFolder(string path)
		{
			return Base.baseGetFolder(path);
		}
		public Folder GetFolder(Guid id)
		{
			return Base.baseGetFolder(id);
		}
		public Folder[] GetFolders(string path)
		{
			return Base.baseGetFolders(path);
		}
		public Folder[] GetFolders(Folder f)
		{
			return Base.baseGetFolders(f);
		}
		public Report[] GetReports(string path)
		{
			return Base.baseGetReports(path);
		}
		/// <summary>
		/// The range bounds are passed through unchecked; validation, if any, happens in
		/// BaseReportStorage.
		/// </summary>
		public Report[] GetReports(string path,int iFrom,int iTo)
		{
			return Base.baseGetReports(path,iFrom,iTo);
		}
		/// <summary>
		/// The sort is applied before the iFrom..iTo window, so paging follows the chosen order.
		/// </summary>
		public Report[] GetReports(string path,SortOrderEnum sort,int iFrom,int iTo)
		{
			return Base.baseGetReports(path,sort,iFrom,iTo);
		}
		public Report[] GetReports(string path,SortOrderEnum sort)
		{
			return Base.baseGetReports(path,sort);
		}
		public Report[] GetReports(Folder f, SortOrderEnum sort)
		{
			return Base.baseGetReports(f,sort);
		}
		public Report[] GetReports(Folder f, SortOrderEnum sort,int iFrom,int iTo)
		{
			return Base.baseGetReports(f,sort,iFrom,iTo);
		}
		public Report[] GetReports(Folder f,int iFrom,int iTo)
		{
			return Base.baseGetReports(f,iFrom,iTo);
		}
		public Report[] GetReports(Folder f)
		{
			return Base.baseGetReports(f);
		}
		public void SaveFolder(Folder folder, string path)
		{
			Base.baseSaveFolder(folder,path);
		}
		public void SaveFolder(Folder folder)
		{
			Base.baseSaveFolder(folder);
		}
		public void DeleteFolder(Folder folder)
		{
			Base.baseDeleteFolder(folder);
		}
		public void DeleteFolder(string fullPath)
		{
			Base.baseDeleteFolder(fullPath);
		}
		public void DeleteReport(Report report)
		{
			Base.baseDeleteReport(report);
		}
		public void DeleteReport(string path, string name)
		{
			Base.baseDeleteReport(path,name);
		}
		public void DeleteReport(Folder folder, string name)
		{
			Base.baseDeleteReport(folder,name);
		}
		public void MoveReport(Report report, Folder target)
		{
			Base.baseMoveReport(report,target);
		}
		public void MoveReport(string path,string name,string newpath)
		{
			Base.baseMoveReport(path,name,newpath);
		}
		public void MoveReport(Report report, string newpath)
		{
			Base.baseMoveReport(report,newpath);
		}
		public void RenameReport(string path,string name,string newname)
		{
			Base.baseRenameReport(path,name,newname);
		}
		public void RenameReport(Folder folder,string name,string newname)
		{
			Base.baseRenameReport(folder,name,newname);
		}
		public void RenameReport(Report report, string newname)
		{
			Base.baseRenameReport(report,newname);
		}
		public void CopyReport(Report report, string newpath)
		{
			Base.baseCopyReport(report,newpath);
		}
		/// <summary>
		/// This is the only CopyReport overload that takes a new name for the copy.
		/// </summary>
		public void CopyReport(string path, string name, string newpath, string newname)
		{
			Base.baseCopyReport(path,name,newpath,newname);
		}
		public void CopyReport(Report report, Folder folder)
		{
			Base.baseCopyReport(report,folder);
		}
		public void CopyFolder(string fullPath, string newpath)
		{
			Base.baseCopyFolder(fullPath,newpath);
		}
		public void CopyFolder(Folder folder, string newpath)
		{
			Base.baseCopyFolder(folder,newpath);
		}
		public void CopyFolder(Folder folder, Folder target)
		{
			Base.baseCopyFolder(folder,target);
		}
		public void MoveFolder(Folder folder, Folder target)
		{
			Base.baseMoveFolder(folder,target);
		}
		public void MoveFolder(string fullPath, string newpath)
		{
			Base.baseMoveFolder(fullPath,newpath);
		}
		public void MoveFolder(Folder folder, string newpath)
		{
			Base.baseMoveFolder(folder,newpath);
		}
		/// <summary>
		/// Renaming a folder is only possible by path here.
		/// </summary>
		public void RenameFolder(string path,string newname)
		{
			Base.baseRenameFolder(path,newname);
		}
	};
}
