// Stand-in for System.Data.OleDb with the Jet provider, which Mono does not implement (its
// OleDbConnection throws NotImplementedException) and which is a Windows-only database engine.
// Compiled into CSDemo, these classes win over Mono's (warning CS0436) and hand every query, fill
// and update to Mono.Data.Sqlite: the connection string's Data Source names an SQLite file.
// Only the members that frmDemo10 calls are here.
using System;
using System.Data;
using System.Data.Common;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
	public class OleDbConnection : IDisposable
	{
		internal readonly SqliteConnection Inner = new SqliteConnection();
		private string connectionString;

		/// <summary>Keeps the Data Source; Provider and the other keys are Jet's own.</summary>
		public string ConnectionString
		{
			get { return connectionString; }
			set
			{
				connectionString = value;
				DbConnectionStringBuilder b = new DbConnectionStringBuilder();
				b.ConnectionString = value;
				// Jet paths are written with backslashes; the file lies at the same path here.
				Inner.ConnectionString = "Data Source=" + b["Data Source"].ToString().Replace('\\', '/');
			}
		}

		public void Open() { Inner.Open(); }
		public void Close() { Inner.Close(); }
		public void Dispose() { Inner.Dispose(); }
	}

	public class OleDbDataAdapter : IDisposable
	{
		internal readonly SqliteDataAdapter Inner;

		public OleDbDataAdapter(string selectCommandText, OleDbConnection connection)
		{
			Inner = new SqliteDataAdapter(selectCommandText, connection.Inner);
		}

		public SqliteCommand DeleteCommand { get { return Inner.DeleteCommand; } set { Inner.DeleteCommand = value; } }
		public SqliteCommand UpdateCommand { get { return Inner.UpdateCommand; } set { Inner.UpdateCommand = value; } }
		public SqliteCommand InsertCommand { get { return Inner.InsertCommand; } set { Inner.InsertCommand = value; } }

		public int Fill(DataSet dataSet, string srcTable) { return Inner.Fill(dataSet, srcTable); }
		public int Update(DataTable dataTable) { return Inner.Update(dataTable); }
		public void Dispose() { Inner.Dispose(); }
	}

	public class OleDbCommandBuilder : IDisposable
	{
		private readonly SqliteCommandBuilder inner;

		public OleDbCommandBuilder(OleDbDataAdapter adapter) { inner = new SqliteCommandBuilder(adapter.Inner); }

		public SqliteCommand GetDeleteCommand() { return inner.GetDeleteCommand(); }
		public SqliteCommand GetUpdateCommand() { return inner.GetUpdateCommand(); }
		public SqliteCommand GetInsertCommand() { return inner.GetInsertCommand(); }
		public void Dispose() { inner.Dispose(); }
	}
}
