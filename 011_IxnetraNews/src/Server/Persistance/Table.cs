using System;
using System.Data;
using System.IO;
using Ixnetra.News.Serializing;
using System.Data.SqlClient;
using System.Reflection;
using System.Data.Odbc;
using System.Collections.Specialized;
using Ixnetra.News.Server.Persistance;

namespace Ixnetra.News.Server.Persistance
{
	/// <summary>
	/// Table factory.
	/// </summary>
    public class Table
    {
        /// <summary>
        /// The defining assembly and the calling assembly are both checked once, before the first
        /// table is opened.
        /// </summary>
        static Table()
        {
            Library.Load(typeof(Table).Assembly);
            Library.Load(Assembly.GetCallingAssembly());
        }

		/// <summary>
		/// Table provider by persist type, connection string and class type.
		/// </summary>
		/// <param name="persist">Persist type.</param>
		/// <param name="connectionString">Connection string.</param>
		/// <param name="tableType">Type</param>
		/// <returns>Table result.</returns>
		public static ITable Open(PersistTypeEnum persist, string connectionString, Type tableType)
		{
			// There is no MYSQL case, so that setting reaches the exception.
			switch (persist)
			{
				case PersistTypeEnum.MSSQL: return new TableDB(connectionString, tableType);
				case PersistTypeEnum.FILESYSTEM: return new TableXML(connectionString, tableType);
				case PersistTypeEnum.MSACCESS: return new TableDBAccess(connectionString, tableType);
			}
			throw new Exception("A valid StorageType provider must be specified.");
		}
	}

	/// <summary>
	/// Database storage.
	/// </summary>
	public class TableDB : TableBase, ITable
	{
		/// <summary>
		/// Database storage constructor.
		/// </summary>
		/// <param name="connectionString">Database connection string.</param>
		/// <param name="tableType">Type of entity to store.</param>
		public TableDB(string connectionString, Type tableType) : base(connectionString, tableType)
		{
			// The table is created on first use if it does not exist yet.
			CheckAndCreateTable();
		}
		
		/// <summary>
		/// Get entity by id.
		/// </summary>
		/// <param name="id">Id.</param>
		/// <returns>Entity.</returns>
		public object Get(Guid id)
		{
			SqlConnection sc = new SqlConnection(_connectionString);
			// Ids are written in braces, e.g. '{0f8fad5b-...}', which SQL Server accepts as a
			// uniqueidentifier literal.
			string sqlCommand = "select * from " + _tableName + " where id = '{" + id.ToString() + "}'";
			SqlDataAdapter sda = new SqlDataAdapter(sqlCommand, sc);
			DataSet ds = new DataSet();
			sda.Fill(ds);
			
			return FieldToObject(ds.Tables[0].DefaultView, false);
		}
		
		/// <summary>
		/// Get by parent id and name.
		/// </summary>
		/// <param name="parentid">Parent id.</param>
		/// <param name="name">Name.</param>
		/// <returns>Parent id and name.</returns>
		public object Get(Guid parentid, string name)
		{
			try
			{
				SqlConnection sc = new SqlConnection(_connectionString);
				string sqlCommand = "select * from " + _tableName + " where " + (parentid == Guid.Empty ? "parent is null" : "parent = '{" + parentid.ToString() + "}'") + " AND name=@name";
				SqlDataAdapter sda = new SqlDataAdapter(sqlCommand, sc);
				sda.SelectCommand.Parameters.AddWithValue("@name", name);
				DataSet ds = new DataSet();
				sda.Fill(ds);
				
				return FieldToObject(ds.Tables[0].DefaultView, false);
			}
			catch (Exception e)
			{
				throw e;
			}
		}
		
		/// <summary>
		/// Set by object.
		/// </summary>
		/// <param name="value">Object value.</param>
		public void Set(BaseStorageElement value)
		{
			try
			{
				string sqlCommand;
				// The new flag picks INSERT or UPDATE. It is cleared only after the command
				// succeeds, so a failed insert is retried as an insert.
				if (BaseManager.getNew(value))
					sqlCommand = "insert into " + _tableName + " (id, parent, name, content) values (@1, @2, @3, @4)";
				else
					sqlCommand = "update " + _tableName + " set parent = @2, name = @3, content = @4  where id = @1";
				
				SqlConnection sc = new SqlConnection(_connectionString);
				sc.Open();
				
				SqlCommand command = new SqlCommand(sqlCommand, sc);
				command.Parameters.Add("@1", SqlDbType.UniqueIdentifier, 16);
				command.Parameters["@1"].Value = value.id;
				command.Parameters.Add("@2", SqlDbType.UniqueIdentifier, 16);
				// Guid.Empty is stored as NULL so root elements have no parent row; reading maps
				// NULL back to Guid.Empty.
				if (value.Parent != Guid.Empty)
					command.Parameters["@2"].Value = value.Parent;
				else
					command.Parameters["@2"].Value = System.DBNull.Value;
				command.Parameters.Add("@3", SqlDbType.VarChar, 255);
				command.Parameters["@3"].Value = value.Name;
				byte[] content = ObjectToField(value);
				// The image parameter size is the exact length of the serialized content.
				command.Parameters.Add("@4", SqlDbType.Image, content.Length);
				command.Parameters["@4"].Value = content;
				command.Prepare();
				
				command.ExecuteNonQuery();
				BaseManager.setNew(value, false);
				sc.Close();
			}
			catch (Exception e)
			{
				throw e;
			}
		}
		
		/// <summary>
		/// List elements by parent id.
		/// </summary>
		/// <param name="parentId">Parent id.</param>
		/// <param name="arrayType">Class type.</param>
		/// <returns>Object array list.</returns>
		public object[] List(Guid parentId, Type arrayType)
		{
			SqlConnection sc = new SqlConnection(_connectionString);
			string sqlCommand = "select * from " + _tableName + " where " + (parentId == Guid.Empty ? "parent is null" : "parent = '{" + parentId.ToString() + "}'") + " order by Name";
			SqlDataAdapter sda = new SqlDataAdapter(sqlCommand, sc);
			DataSet ds = new DataSet();
			sda.Fill(ds);
			
			return (object[])FieldToObject(ds.Tables[0].DefaultView, true, arrayType);
		}
		
		/// <summary>
		/// Delete element from database by id.
		/// </summary>
		/// <param name="id">Id.</param>
		public void Delete(Guid id)
		{
			SqlConnection sc = new SqlConnection(_connectionString);
			string sqlCommand = "delete from " + _tableName + " where id = '{" + id.ToString() + "}'";
			SqlCommand command = new SqlCommand(sqlCommand, sc);
			
			sc.Open();
			command.ExecuteNonQuery();
			sc.Close();
		}
		
		/// <summary>
		/// Delete element from table by parent.
		/// </summary>
		/// <param name="parentId">Parent Id.</param>
		public void DeleteByParent(Guid parentId)
		{
			SqlConnection sc = new SqlConnection(_connectionString);
			string sqlCommand = "delete from " + _tableName + " where parent = '{" + parentId.ToString() + "}'";
			SqlCommand command = new SqlCommand(sqlCommand, sc);
			
			sc.Open();
			command.ExecuteNonQuery();
			sc.Close();
		}
		
		private void CheckAndCreateTable()
		{
			SqlConnection conn = new SqlConnection(_connectionString);
			conn.Open();
			// Any failure of this probe query is taken to mean the table is missing, and the table
			// is then created.
			string sqlCommand = "select top 1 *  from " + _tableName;
			try
			{
				SqlCommand command;
				try
				{
					command = new SqlCommand(sqlCommand, conn);
					command.ExecuteNonQuery();
				}
				catch
				{
					sqlCommand = "create table " + _tableName + " ([id] uniqueidentifier, parent uniqueidentifier, [name] varchar (255), content image)";
					command = new SqlCommand(sqlCommand, conn);
					command.ExecuteNonQuery();
				}
			}
			finally
			{
				conn.Close();
			}
		}
	}

	/// <summary>
	/// Database access storage.
	/// </summary>
	public class TableDBAccess : TableBase, ITable
    {
		/// <summary>
		/// Database access constructor.
		/// </summary>
		/// <param name="connectionString">Connection string</param>
		/// <param name="tableType">Type of entity to store.</param>
		public TableDBAccess(string connectionString, Type tableType) : base (connectionString, tableType)
		{
			CheckAndCreateTable();
		}
		
		/// <summary>
		/// Get element by id.
		/// </summary>
		/// <param name="id">Id</param>
		/// <returns>Entity</returns>
		public object Get(Guid id)
		{
			OdbcConnection sc = new OdbcConnection(_connectionString);
			string sqlCommand = "select * from " + _tableName + " where id = '{" + id.ToString() + "}'";
			OdbcDataAdapter sda = new OdbcDataAdapter(sqlCommand, sc);
			DataSet ds = new DataSet();
			sda.Fill(ds);
			
			return FieldToObject(ds.Tables[0].DefaultView, false);
		}
		
		/// <summary>
		/// Get element by parent id and name.
		/// </summary>
		/// <param name="parentid">Parent id.</param>
		/// <param name="name">Name.</param>
		/// <returns>Object.</returns>
		public object Get(Guid parentid, string name)
		{
			try
			{
				OdbcConnection sc = new OdbcConnection(_connectionString);
				// ODBC binds "?" placeholders by position, not by name; the "@name" label is
				// ignored.
				string sqlCommand = "select * from " + _tableName + " where " + (parentid == Guid.Empty ? "parent is null" : "parent = '{" + parentid.ToString() + "}'") + " AND name=?";
				OdbcDataAdapter sda = new OdbcDataAdapter(sqlCommand, sc);
				sda.SelectCommand.Parameters.AddWithValue("@name", name);
				DataSet ds = new DataSet();
				sda.Fill(ds);
				
				return FieldToObject(ds.Tables[0].DefaultView, false);
			}
			catch (Exception e)
			{
				throw e;
			}
		}
		
		/// <summary>
		/// Set element by object.
		/// </summary>
		/// <param name="value">Object value.</param>
		public void Set(BaseStorageElement value)
		{
			try
			{
				string sqlCommand;
				if (BaseManager.getNew(value))
					sqlCommand = "insert into " + _tableName + " (parent, name, content, id) values (?, ?, ?, ?)";
				else
					sqlCommand = "update " + _tableName + " set parent = ?, name = ?, content = ?  where id = ?";
				
				OdbcConnection sc = new OdbcConnection(_connectionString);
				sc.Open();
				
				OdbcCommand command = new OdbcCommand(sqlCommand, sc);
				command.Parameters.Add("@2", OdbcType.UniqueIdentifier, 16);
				if (value.Parent != Guid.Empty)
					command.Parameters["@2"].Value = value.Parent;
				else
					command.Parameters["@2"].Value = System.DBNull.Value;
				command.Parameters.Add("@3", OdbcType.VarChar, 255);
				command.Parameters["@3"].Value = value.Name;
				byte[] content = ObjectToField(value);
				command.Parameters.Add("@4", OdbcType.Image, content.Length);
				command.Parameters["@4"].Value = content;
				// @1 is added last because the id is the final "?" in both statements.
				command.Parameters.Add("@1", OdbcType.UniqueIdentifier, 16);
				command.Parameters["@1"].Value = value.id;
				command.Prepare();
				
				command.ExecuteNonQuery();
				BaseManager.setNew(value, false);
				sc.Close();
			}
			catch (Exception e)
			{
				throw e;
			}
		}
		
		/// <summary>
		/// List elements by parent id.
		/// </summary>
		/// <param name="parentId">Parent id.</param>
		/// <param name="arrayType">Entity type.</param>
		/// <returns>Object array list.</returns>
		public object[] List(Guid parentId, Type arrayType)
		{
			OdbcConnection sc = new OdbcConnection(_connectionString);
			string sqlCommand = "select * from " + _tableName + " where " + (parentId == Guid.Empty ? "parent is null" : "parent = '{" + parentId.ToString() + "}'") + " order by Name";
			OdbcDataAdapter sda = new OdbcDataAdapter(sqlCommand, sc);
			DataSet ds = new DataSet();
			sda.Fill(ds);
			
			return (object[])FieldToObject(ds.Tables[0].DefaultView, true, arrayType);
		}
		
		/// <summary>
		/// Delete element from database by id.
		/// </summary>
		/// <param name="id">Id.</param>
		public void Delete(Guid id)
		{
			OdbcConnection sc = new OdbcConnection(_connectionString);
			string sqlCommand = "delete from " + _tableName + " where id = '{" + id.ToString() + "}'";
			OdbcCommand command = new OdbcCommand(sqlCommand, sc);
			
			sc.Open();
			command.ExecuteNonQuery();
			sc.Close();
		}
		
		/// <summary>
		/// Delete element from table by parent.
		/// </summary>
		/// <param name="parentId">Parent Id.</param>
		public void DeleteByParent(Guid parentId)
		{
			OdbcConnection sc = new OdbcConnection(_connectionString);
			string sqlCommand = "delete from " + _tableName + " where parent = '{" + parentId.ToString() + "}'";
			OdbcCommand command = new OdbcCommand(sqlCommand, sc);
			
			sc.Open();
			command.ExecuteNonQuery();
			sc.Close();
		}
		
		private void CheckAndCreateTable()
		{
			OdbcConnection conn = new OdbcConnection(_connectionString);
			conn.Open();
			string sqlCommand = "select top 1 *  from " + _tableName;
			try
			{
				OdbcCommand command;
				try
				{
					command = new OdbcCommand(sqlCommand, conn);
					command.ExecuteNonQuery();
				}
				catch
				{
					// Access stores ids and parents as text, so reads go through the string path
					// of GetGUID.
					sqlCommand = "create table " + _tableName + " ([id] text primary key, parent text, [name] text, content OLEObject)";
					command = new OdbcCommand(sqlCommand, conn);
					command.ExecuteNonQuery();
				}
			}
			finally
			{
				conn.Close();
			}
		}
	}

	/// <summary>
	/// XML File Storage.
	/// </summary>
	public class TableXML : TableBase, ITable
	{
		/// <summary>
		/// Caches each non-large table by name across instances, together with its file write time
		/// for staleness checks.
		/// </summary>
		private static ListDictionary _TablesCache = new ListDictionary();
		private static ListDictionary _TablesCacheTime = new ListDictionary();
		
		/// <summary>
		/// XML File Storage constructor.
		/// </summary>
		/// <param name="connectionString">Path where the file will be stored.</param>
		/// <param name="tableType">Type of entity to store.</param>
		public TableXML(string connectionString, Type tableType) : base (connectionString, tableType)
		{
		}
		
		/// <summary>
		/// Large entities get one file per id, under a folder named after the table; other types
		/// share one .dat file per table.
		/// </summary>
		private string BuildPath(Guid targetId)
		{
			string targetPath = _connectionString;
			
			// The condition is true unless the path ends with both separators at once, so a
			// separator is appended almost always.
			if (!targetPath.EndsWith("\\") || !targetPath.EndsWith("/"))
				targetPath += "\\";

			//12/09/2007
            //Fix for norlevex.Server.dll
            targetPath = targetPath.Replace("/", "\\");
			
			if (_isLargeEntity)
			{
				targetPath = targetPath + _tableName + "\\{" + targetId.ToString() + "}.dat";
			}
			else
			{
				targetPath = targetPath + _tableName + ".dat";
			}

			return targetPath;
		}

		/// <summary>
		/// For tables that are not large, the id is irrelevant, so Guid.Empty is used.
		/// </summary>
		private DataTable GetDataTable(bool forWrite)
		{
			if (_isLargeEntity)
				throw new Exception("Id must be specified for this entity.");
			else
				return GetDataTable(forWrite, Guid.Empty);
		}
		
		private DataTable GetDataTable(bool forWrite, Guid targetId)
		{
			string targetPath = BuildPath(targetId);

			// A missing file is created with an empty, keyed schema, so the read below always
			// finds a file.
			if (!File.Exists(targetPath))
			{
				DataTable dt = new DataTable(_tableName);
				DataColumn col;
				
				col = new DataColumn();
				col.DataType = typeof(Guid);
				col.ColumnName = "Id";
				col.ReadOnly = false;
				col.Unique = true;
				col.AllowDBNull = true;
				dt.Columns.Add(col);
				
				col = new DataColumn();
				col.DataType = typeof(string);
				col.ColumnName = "Name";
				col.ReadOnly = false;
				col.AllowDBNull = false;
				dt.Columns.Add(col);
				
				col = new DataColumn();
				col.DataType = typeof(Guid);
				col.ColumnName = "Parent";
				col.ReadOnly = false;
				col.AllowDBNull = true;
				dt.Columns.Add(col);
				
				col = new DataColumn();
				col.DataType = typeof(byte[]);
				col.ColumnName = "Content";
				col.ReadOnly = false;
				col.AllowDBNull = true;
				dt.Columns.Add(col);
				
				// Id is the primary key and the sort order, which DefaultView.Find relies on.
				dt.PrimaryKey = new DataColumn[]{dt.Columns[0]};
				dt.DefaultView.Sort = "Id";
				
				SaveDataTable(dt, targetId);
			}

			// The cached table is reused only while the file's write time still matches the time
			// recorded when it was cached.
			if (!_isLargeEntity && _TablesCache.Contains(_tableName))
			{
				DateTime lastCachedModification = File.GetLastWriteTime(targetPath);
				DateTime lastTableModification = (DateTime)_TablesCacheTime[_tableName];
				if (lastCachedModification == lastTableModification)
				{
					DataTable dt = (System.Data.DataTable)_TablesCache[_tableName];

					//10/07/2007. Fix defecto detectado originado de la optimizacion de la cache.
					if (dt.DefaultView.Sort != "Id")
						dt.DefaultView.Sort = "Id";

					return dt;
				}
			}
			
			//Carga anterior objeto
			FileStream fs = new FileStream(targetPath, FileMode.Open);
			System.Runtime.Serialization.Formatters.Binary.BinaryFormatter bf = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
			DataTable output = (DataTable)bf.Deserialize(fs);
			fs.Close();
			
			// Restores the sort, because it is not kept by the binary file.
			output.DefaultView.Sort = "Id";
			if (!_isLargeEntity)
			{
				_TablesCache[_tableName] = output;
				_TablesCacheTime[_tableName] = File.GetLastWriteTime(targetPath);
			}

			return output;
		}
		
		private void SaveDataTable(DataTable dataTable, Guid targetId)
		{
			lock (_TablesCache)
			{
				string targetPath = BuildPath(targetId);
				// The parent directory is created for large entities, whose files live in a
				// per-table folder.
				string targetDirectory = targetPath.Substring(0, targetPath.LastIndexOf("\\"));
				if (!Directory.Exists(targetDirectory))
					Directory.CreateDirectory(targetDirectory);
				
				//Guarda objeto
				MemoryStream ms = new MemoryStream();
				FileStream fs = new FileStream(targetPath, FileMode.Create);
				System.Runtime.Serialization.Formatters.Binary.BinaryFormatter bf = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
				bf.Serialize(fs, dataTable);
				fs.Close();

				if (!_isLargeEntity)
				{
					_TablesCache[_tableName] = dataTable;
					// The write time is recorded after the file is closed so the next read sees
					// the cache as current.
					_TablesCacheTime[_tableName] = File.GetLastWriteTime(targetPath);
				}
			}

		}
		
		/// <summary>
		/// Get object from XML File Storage by id.
		/// </summary>
		/// <param name="id">Id.</param>
		/// <returns>Entity.</returns>
		public object Get(Guid id)
		{
			lock (_TablesCache)
			{
				DataTable output = GetDataTable(false, id);
				
				//Busca elemento
				int pos = output.DefaultView.Find(id);
				
				//Make return object
				object o = FieldToObject(output.DefaultView, false, pos);
				
				return o;
			}
		}
		
		/// <summary>
		/// Get object from XML File Storage by parent id and name.
		/// </summary>
		/// <param name="id">Parent id.</param>
		/// <param name="name">Name.</param>
		/// <returns>Entity.</returns>
		public object Get(Guid id, string name)
		{
			lock (_TablesCache)
			{
				if (_isLargeEntity)
					throw new Exception("Cannot retrieve large entities by parent.");
				
				DataTable dt = GetDataTable(false, id);
				
				//Busqueda segun parte de la clave primaria
				DataView dv = new DataView(dt);
				// Single quotes in the name are doubled so the RowFilter expression stays valid.
				string filter = (id == Guid.Empty ? "[Parent] IS NULL" : "[Parent] = '" + id.ToString() + "'") + " AND name='" + name.Replace("'", "''") + "'";
				dv.RowFilter = filter;
				
				//Make return object
				object o = FieldToObject(dv, false);
				
				dv.Dispose();
				
				return o;
			}
		}
		
		/// <summary>
		/// Set an entity to the XML storage.
		/// </summary>
		/// <param name="value">Entity.</param>
		public void Set(BaseStorageElement value)
		{
			lock (_TablesCache)
			try
			{
				DataTable dt = GetDataTable(true, value.id);
				DataView view = dt.DefaultView;
				
				int pos = view.Find(value.id);
				bool isNewRow; DataRow r;
				// An existing row is updated in place; otherwise a new row is added.
				if (pos != -1)
				{
					r = view[pos].Row;
					isNewRow = false;
				}
				else
				{
					isNewRow = true;
					r = dt.NewRow();
				}
				
				r["Id"] = value.id;
				r["Name"] = value.Name;
				if (value.Parent != Guid.Empty)
					r["Parent"] = value.Parent;
				else
					r["Parent"] = System.DBNull.Value;
				
				byte[] content = ObjectToField(value);
				r["Content"] = content;
				
				if (isNewRow)
					dt.Rows.Add(r);
				
				SaveDataTable(dt, value.id);
				
				BaseManager.setNew(value, false);
				view.Dispose();
			}
			catch (Exception e)
			{
				throw e;
			}
		}
		
		/// <summary>
		/// List entities by parent id.
		/// </summary>
		/// <param name="parent">Parent id.</param>
		/// <param name="arrayType">Entity type.</param>
		/// <returns>Object array list.</returns>
		public object[] List(Guid parent, Type arrayType)
		{
			if (_isLargeEntity)
				throw new Exception("Cannot list large entities by parent.");
			
			DataTable dt = GetDataTable(false);
			
			DataView dv = new DataView(dt);
			string filter = parent == Guid.Empty ? "[Parent] IS NULL" : "[Parent] = '" + parent.ToString() + "'";
			dv.RowFilter = filter;
			// The sort by name matches the database backends' order by Name.
			dv.Sort = "Name";
			
			object[] o = (object[])FieldToObject(dv, true, arrayType);
			
			dv.Dispose();
			
			return o;
		}
		
		/// <summary>
		/// Delete Entity by id.
		/// </summary>
		/// <param name="id">Id</param>
		public void Delete(Guid id)
		{
			
			lock (_TablesCache)
			try
			{
				DataTable dt = GetDataTable(true, id);
				DataView view = dt.DefaultView;
				int pos = view.Find(id);
				if (pos > -1)
					dt.Rows.Remove(view[pos].Row);
				SaveDataTable(dt, id);
				view.Dispose();
			}
			catch (Exception e)
			{
				throw e;
			}
		}
		
		/// <summary>
		/// Delete entity by parent id.
		/// </summary>
		/// <param name="parentId">Parent id.</param>
		public void DeleteByParent(Guid parentId)
		{
			if (_isLargeEntity)
				throw new Exception("Cannot delete large entities by parent.");
			
			lock (_TablesCache)
			try
			{
				DataTable dt = GetDataTable(true, parentId);
				DataView view = new DataView(dt);
				// FindRows on this view returns every matching row, so all child rows are
				// removed.
				view.Sort = "[Parent]";
				DataRowView[] found = view.FindRows(parentId);
				foreach (DataRowView rv in found)
					dt.Rows.Remove(rv.Row);
				SaveDataTable(dt, parentId);
				view.Dispose();
			}
			catch (Exception e)
			{
				throw e;
			}
		}
	}
	
	/// <summary>
	/// Interface for database table.
	/// </summary>
	public interface ITable
	{
		/// <summary>
		/// Get an object by storage element id.
		/// </summary>
		/// <param name="id">Identifier of the storage element.</param>
		/// <returns>Generic storage element.</returns>
		object Get(Guid id);

		/// <summary>
		/// Get object by parent id and name.
		/// </summary>
		/// <param name="parentId">Identifier of parent element.</param>
		/// <param name="name">Name of the element.</param>
		/// <returns>Object.</returns>
		object Get(Guid parentId, string name);

		/// <summary>
		/// List objects by parent id.
		/// </summary>
		/// <param name="parent">Identifier of parent element.</param>
		/// <param name="arrayType">Type of array, it helps to cast when return.</param>
		/// <returns>Collection of the list. Intern DataView.</returns>
		object[] List(Guid parent, Type arrayType);

		/// <summary>
		/// Set or update one element.
		/// </summary>
		/// <param name="value">Object with content of element.</param>
		void Set(BaseStorageElement value);
		
		/// <summary>
		/// Delete element by id.
		/// </summary>
		/// <param name="id">Id to delete.</param>
		void Delete(Guid id);
		
		/// <summary>
		/// Delete element(s) by parent.
		/// </summary>
		/// <param name="parentId">Parent to delete elements.</param>
		void DeleteByParent(Guid parentId);
	}
}
