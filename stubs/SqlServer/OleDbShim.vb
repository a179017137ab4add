' Stand-in for System.Data.OleDb (SQL Server through Provider=SQLOLEDB): declares the OleDb names the
' code uses as subclasses of the stand-in's classes (stubs/SqlServer, PostgreSQL through Npgsql).
' Under Mono every real System.Data.OleDb call throws; a type declared in the project's own source
' wins over the framework's, and Friend keeps each project's copy to itself.
' A VB project that uses OleDb adds these two lines to its .vbproj:
'   <ProjectReference Include="../../stubs/SqlServer/SqlServer.csproj" />
'   <Compile Include="../../stubs/SqlServer/OleDbShim.vb" Link="OleDbShim.vb" />
' (the compiler then warns that the source type is used instead of System.Data's: that is the point)
Namespace Global.System.Data.OleDb

    Friend Class OleDbConnection
        Inherits Global.SqlServer.OleDbConnection
        Public Sub New()
        End Sub
        Public Sub New(ByVal connectionString As String)
            MyBase.New(connectionString)
        End Sub
    End Class

    Friend Class OleDbCommand
        Inherits Global.SqlServer.OleDbCommand
        Public Sub New()
        End Sub
        Public Sub New(ByVal cmdText As String)
            MyBase.New(cmdText)
        End Sub
        Public Sub New(ByVal cmdText As String, ByVal connection As Global.SqlServer.OleDbConnection)
            MyBase.New(cmdText, connection)
        End Sub
        Public Sub New(ByVal cmdText As String, ByVal connection As Global.SqlServer.OleDbConnection, ByVal transaction As Global.SqlServer.OleDbTransaction)
            MyBase.New(cmdText, connection, transaction)
        End Sub
    End Class

    Friend Class OleDbDataAdapter
        Inherits Global.SqlServer.OleDbDataAdapter
        Public Sub New()
        End Sub
        Public Sub New(ByVal selectCommand As Global.SqlServer.OleDbCommand)
            MyBase.New(selectCommand)
        End Sub
        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As Global.SqlServer.OleDbConnection)
            MyBase.New(selectCommandText, selectConnection)
        End Sub
        Public Sub New(ByVal selectCommandText As String, ByVal selectConnectionString As String)
            MyBase.New(selectCommandText, selectConnectionString)
        End Sub
    End Class

    Friend Class OleDbParameter
        Inherits Global.SqlServer.OleDbParameter
        Public Sub New()
        End Sub
        Public Sub New(ByVal name As String, ByVal value As Object)
            MyBase.New(name, value)
        End Sub
    End Class

End Namespace
