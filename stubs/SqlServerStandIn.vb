' Stand-in for SQL Server, on SQLite: an ADO.NET provider that runs the T-SQL of LINQ to SQL on a
' SQLite file, built on first use from the script of the same name (Cadastro.sql for Cadastro.db),
' whose stored procedures it keeps in the file and runs on EXEC.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Public Class StandInFactory
    Inherits DbProviderFactory

    Public Shared ReadOnly Instance As New StandInFactory()

    Public Overrides Function CreateConnection() As DbConnection
        Return New StandInConnection()
    End Function
End Class

Public Class StandInConnection
    Inherits SqliteConnection

    ' LINQ to SQL picks its T-SQL dialect from this.
    Public Overrides ReadOnly Property ServerVersion As String
        Get
            Return "10.50.0000"
        End Get
    End Property

    ' |DataDirectory| stands for the program's folder, as in a SQL Server connection string.
    Public Overrides Property ConnectionString As String
        Get
            Return MyBase.ConnectionString
        End Get
        Set(value As String)
            MyBase.ConnectionString = Replace(value, "|DataDirectory|", AppDomain.CurrentDomain.BaseDirectory & Path.DirectorySeparatorChar)
        End Set
    End Property

    Protected Overrides Function CreateDbCommand() As DbCommand
        Return New StandInCommand() With {.Connection = Me}
    End Function

    Public Overrides Sub Open()
        MyBase.Open()
        If CLng(Run("SELECT count(*) FROM sqlite_master")) > 0 Then Return
        Dim script = File.ReadAllText(Path.ChangeExtension(DataSource, "sql"))
        Run("CREATE TABLE __procedures (name TEXT PRIMARY KEY, body TEXT NOT NULL)")
        For Each batch In Regex.Split(script, "^GO$", RegexOptions.Multiline)
            Dim procedure = Regex.Match(batch, "CREATE PROCEDURE (\w+).*?\sAS\s(.*)", RegexOptions.Singleline)
            If procedure.Success Then
                Run("INSERT INTO __procedures (name, body) VALUES (@name, @body)", procedure.Groups(1).Value, procedure.Groups(2).Value)
            Else
                Run(batch.Replace("INT IDENTITY(1,1)", "INTEGER"))
            End If
        Next
    End Sub

    Friend Function Run(sql As String, ParamArray values() As String) As Object
        Using command = CreateCommand()
            command.CommandText = sql
            For Each match As Match In Regex.Matches(sql, "@\w+")
                command.Parameters.AddWithValue(match.Value, values(command.Parameters.Count))
            Next
            Return command.ExecuteScalar()
        End Using
    End Function
End Class

Public Class StandInCommand
    Inherits SqliteCommand

    Protected Overrides Function CreateDbParameter() As DbParameter
        Return New StandInParameter()
    End Function

    Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
        Translate()
        Return MyBase.ExecuteDbDataReader(behavior)
    End Function

    Public Overrides Function ExecuteNonQuery() As Integer
        Translate()
        Return MyBase.ExecuteNonQuery()
    End Function

    ' The id made by an insert, and EXEC: the procedure's body with the call's arguments.
    Private Sub Translate()
        CommandText = CommandText.Replace("SELECT CONVERT(Int,SCOPE_IDENTITY())", ";SELECT last_insert_rowid()")
        Dim execute = Regex.Match(CommandText, "^EXEC @RETURN_VALUE = \[(\w+)\](.*)")
        If Not execute.Success Then Return
        For Each argument As Match In Regex.Matches(execute.Groups(2).Value, "(@\w+) = (@\w+)")
            Parameters.AddWithValue(argument.Groups(1).Value, Parameters(argument.Groups(2).Value).Value)
        Next
        CommandText = CStr(CType(Connection, StandInConnection).Run("SELECT body FROM __procedures WHERE name = @name", execute.Groups(1).Value))
    End Sub
End Class

' LINQ to SQL gives a stored procedure's call an output parameter for its return value.
Public Class StandInParameter
    Inherits SqliteParameter

    Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
End Class
