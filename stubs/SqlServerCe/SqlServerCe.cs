// Stand-in for SQL Server Compact (System.Data.SqlServerCe), which no registry serves.
// It holds only the members that 002 DranoRia and 005 BriravelStart call: a connection opens
// when its Data Source file exists, and the engine compacts by copying that file. It runs no SQL.
using System.Data.Common;
using System.IO;

namespace System.Data.SqlServerCe
{
    public class SqlCeConnection : IDisposable
    {
        private readonly string dataSource;

        public SqlCeConnection(string connectionString)
        {
            dataSource = SqlCeEngine.DataSourceOf(connectionString);
        }

        public void Open()
        {
            if (!File.Exists(dataSource))
                throw new FileNotFoundException("The database file cannot be found.", dataSource);
        }

        public void Dispose() { }
    }

    public class SqlCeCommand : IDisposable
    {
        public SqlCeCommand(string commandText, SqlCeConnection connection)
        {
            CommandText = commandText;
        }

        public string CommandText { get; set; }

        public int ExecuteNonQuery()
        {
            throw new NotSupportedException("The SQL Server Compact stand-in runs no SQL: " + CommandText);
        }

        public void Dispose() { }
    }

    public class SqlCeEngine : IDisposable
    {
        private readonly string dataSource;

        public SqlCeEngine(string connectionString)
        {
            dataSource = DataSourceOf(connectionString);
        }

        /// <summary>Writes the database to the destination's Data Source, which must not exist yet.</summary>
        public void Compact(string destinationConnectionString)
        {
            File.Copy(dataSource, DataSourceOf(destinationConnectionString), false);
        }

        public void Dispose() { }

        internal static string DataSourceOf(string connectionString)
        {
            var builder = new DbConnectionStringBuilder { ConnectionString = connectionString };
            return builder.ContainsKey("Data Source") ? ((string)builder["Data Source"]).Trim() : string.Empty;
        }
    }
}
