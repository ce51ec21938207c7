using System;
using System.Data;
using System.IO;
using System.Xml;

using Ixnetra.News.Olap;
using IDbConnection = Ixnetra.News.Olap.IDbConnection;
using IDbCommand = Ixnetra.News.Olap.IDbCommand;
using IDbTransaction = Ixnetra.News.Olap.IDbTransaction;
using IDbDataParameter = Ixnetra.News.Olap.IDbDataParameter;

namespace Ixnetra.News.DataProviders
{
	/// <summary>
	/// An MDX statement sent as XMLA Execute on its XmlaConnection's catalog.
	/// </summary>
	public class XmlaCommand : IDbCommand, IDbCommandEx
	{
		private XmlaConnection connection;
		private string commandText = "";
		private CommandType commandType = CommandType.Text;
		private UpdateRowSource updatedRowSource = UpdateRowSource.None;

		public XmlaCommand(XmlaConnection connection)
		{
			this.connection = connection;
		}

		#region IDbCommandEx

		/// <summary>
		/// Runs the statement and returns the reader over the server's answer (an MDDataSet, or
		/// the server's error) that the product's CellSet / QueryResults read.
		/// </summary>
		public XmlReader ExecuteXml()
		{
			return connection.Send(Envelope(commandText, "Multidimensional"), "Execute", connection.User, connection.Password);
		}

		#endregion

		#region IDbCommand

		public DataTable DrillThrough(int StartRow, int MaxRows, string ScriptParam)
		{
			return DrillThrough(StartRow, MaxRows, ScriptParam, connection.User, connection.Password);
		}

		/// <summary>
		/// The fact rows under the cell the SELECT names: DRILLTHROUGH MAXROWS StartRow + MaxRows,
		/// then the first StartRow rows are dropped. ScriptParam, when given, is added to the
		/// statement's end.
		/// </summary>
		public DataTable DrillThrough(int StartRow, int MaxRows, string ScriptParam, string Username, string Password)
		{
			string statement = "DRILLTHROUGH " + (MaxRows > 0 ? "MAXROWS " + (StartRow + MaxRows) + " " : "") + commandText;
			if (ScriptParam != null && ScriptParam.Trim() != "")
				statement += " " + ScriptParam;
			DataTable table = XmlaConnection.ReadRowset(connection.SendAndRead(Envelope(statement, "Tabular"), "Execute", Username, Password));
			table.TableName = "DrillThrough";
			for (int i = 0; i < StartRow && table.Rows.Count > 0; i++)
				table.Rows.RemoveAt(0);
			return table;
		}

		private string Envelope(string statement, string format)
		{
			StringWriter text = new StringWriter();
			XmlWriter w = XmlaConnection.StartEnvelope(text, "Execute");
			w.WriteStartElement("Command", XmlaConnection.XMLA);
			w.WriteElementString("Statement", XmlaConnection.XMLA, statement);
			w.WriteEndElement();
			connection.WriteProperties(w, connection.Database, format);
			return XmlaConnection.EndEnvelope(w, text);
		}

		public string CommandText
		{
			get { return commandText; }
			set { commandText = value; }
		}

		public CommandType CommandType
		{
			get { return commandType; }
			set { commandType = value; }
		}

		public IDbConnection Connection
		{
			get { return connection; }
			set { connection = (XmlaConnection)value; }
		}

		public UpdateRowSource UpdatedRowSource
		{
			get { return updatedRowSource; }
			set { updatedRowSource = value; }
		}

		public IDataParameterCollection Parameters
		{
			get { throw new NotSupportedException("MDX statements take no parameters."); }
		}

		public IDbDataParameter CreateParameter()
		{
			throw new NotSupportedException("MDX statements take no parameters.");
		}

		public IDbTransaction Transaction
		{
			get { return null; }
			set { throw new NotSupportedException("An OLAP connection has no transactions."); }
		}

		public void Cancel()
		{
		}

		public void Prepare()
		{
		}

		public void Dispose()
		{
		}

		#endregion
	}
}
