using System;
using System.Data;
using System.Data.Common;
using System.Xml;
using System.Xml.Serialization;

namespace Ixnetra.News.Olap
{
    // Represents a parameter to a System.Data.IDbCommand, and optionally, its mapping to System.Data.DataSet columns.
    public interface IDataParameter
    {
        /// <summary>
        /// These contracts copy the System.Data interfaces but are separate types in this
        /// namespace.
        /// </summary>
        ParameterDirection Direction { get; set; }
        DbType DbType { get; set; }
        object Value { get; set; }
        bool IsNullable { get; }
        DataRowVersion SourceVersion { get; set; }
        string ParameterName { get; set; }
        string SourceColumn { get; set; }
    }

    // Represents a SQL statement or stored procedure to execute against a data source.
    public interface IDbCommand : IDisposable
    {
        void Cancel();
        void Prepare();
        CommandType CommandType { get; set; }
        IDbDataParameter CreateParameter();
        IDbConnection Connection { get; set; }
        UpdateRowSource UpdatedRowSource { get; set; }
        string CommandText { get; set; }
        IDataParameterCollection Parameters { get; }
        IDbTransaction Transaction { get; set; }


        /// <summary>
        /// Returns rows starting at StartRow, at most MaxRows of them; the second overload passes
        /// separate credentials.
        /// </summary>
        DataTable DrillThrough(int StartRow, int MaxRows, string ScriptParam);
        DataTable DrillThrough(int StartRow, int MaxRows, string ScriptParam, string Username, string Password);

    }

    public interface IDbCommandEx
    {

        XmlReader ExecuteXml();

    }

    public interface IDbCommandPlain
    {

        /// <summary>
        /// Returns the result as plain strings, with the column headers from a separate call.
        /// </summary>
        string[] ExecutePlain();
        string[] ExecutePlainHeaders();

    }


    // Represents a transaction concept
    public interface IDbTransaction
    {
        void Rollback();
        void Commit();
        IDbConnection Connection { get; }
        IsolationLevel IsolationLevel { get; }
    }


    /// <summary>
	/// Represents a parameter to a System.Data.IDbCommand, and optionally, its mapping to System.Data.DataSet columns.
	/// </summary>
	public interface IDbDataParameter
	{
		byte Precision {get; set;}
		byte Scale {get; set;}
		int Size {get; set;}
	}

    // Represents a connection to a database.
    public interface IDbConnection : IDisposable
    {
        string ConnectionString { get; set; }
        int ConnectionTimeout { get; }
        string Database { get; }
        ConnectionState State { get; }

        /// <summary>
        /// Reads provider schema rows for the given schema GUID, filtered by the restriction
        /// values.
        /// </summary>
        DataTable GetOleDbSchemaTable(Guid schema, params object[] restrictions);

        IDbTransaction BeginTransaction();
        IDbTransaction BeginTransaction(IsolationLevel level);
        void ChangeDatabase(string dbName);
        void Open();
        void Close();
        IDbCommand CreateCommand();
    }


}
