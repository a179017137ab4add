// Stand-in for System.Data.OleDb (SQL Server through Provider=SQLOLEDB): declares the OleDb names the
// code uses as subclasses of the stand-in's classes (stubs/SqlServer, PostgreSQL through Npgsql).
// Under Mono every real System.Data.OleDb call throws; a type declared in the project's own source
// wins over the framework's (warning CS0436: that is the point), and internal keeps each project's copy to itself.
// A C# project that uses OleDb adds these two lines to its .csproj:
//   <ProjectReference Include="../../stubs/SqlServer/SqlServer.csproj" />
//   <Compile Include="../../stubs/SqlServer/OleDbShim.cs" Link="OleDbShim.cs" />
namespace System.Data.OleDb
{
    internal class OleDbConnection : global::SqlServer.OleDbConnection
    {
        public OleDbConnection() { }
        public OleDbConnection(string connectionString) : base(connectionString) { }
    }

    internal class OleDbCommand : global::SqlServer.OleDbCommand
    {
        public OleDbCommand() { }
        public OleDbCommand(string cmdText) : base(cmdText) { }
        public OleDbCommand(string cmdText, global::SqlServer.OleDbConnection connection) : base(cmdText, connection) { }
        public OleDbCommand(string cmdText, global::SqlServer.OleDbConnection connection, global::SqlServer.OleDbTransaction transaction) : base(cmdText, connection, transaction) { }
    }

    internal class OleDbDataAdapter : global::SqlServer.OleDbDataAdapter
    {
        public OleDbDataAdapter() { }
        public OleDbDataAdapter(global::SqlServer.OleDbCommand selectCommand) : base(selectCommand) { }
        public OleDbDataAdapter(string selectCommandText, global::SqlServer.OleDbConnection selectConnection) : base(selectCommandText, selectConnection) { }
        public OleDbDataAdapter(string selectCommandText, string selectConnectionString) : base(selectCommandText, selectConnectionString) { }
    }

    internal class OleDbParameter : global::SqlServer.OleDbParameter
    {
        public OleDbParameter() { }
        public OleDbParameter(string name, object value) : base(name, value) { }
    }
}
