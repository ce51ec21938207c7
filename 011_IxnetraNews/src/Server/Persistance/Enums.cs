namespace Ixnetra.News.Server.Persistance
{
	/// <summary>
	/// Kind of storage used to persist the tables.
	/// </summary>
	public enum PersistTypeEnum : int
	{
		MSSQL = 1,
		FILESYSTEM = 2,
		MYSQL = 3,
		MSACCESS = 4,
	}

	/// <summary>
	/// Storage areas.
	/// </summary>
	public enum StorageEnum : int
	{
		SYSTEM_REPORTS = 1,
		USER_REPORTS = 2,
		SYSTEM_OPTIONS = 3,
		USER_OPTIONS = 4,
		SYSTEM_PERMISSIONS = 5,
	}
}
