Imports System.Configuration
Imports System.Data
Imports Npgsql

Namespace Data

''' <summary>
''' The "data" provider for PostgreSQL, on the table that SimpleFeedback.sql creates. Its
''' connection string is the one named "SimpleFeedback" in the configuration.
''' </summary>
Public Class PostgreSqlDataProvider
    Inherits DataProvider

    Private Const Columns As String = "SELECT ItemId, ModuleId, Field1 FROM SimpleFeedback "

    Public Overrides Function ListSimpleFeedback() As IDataReader
        Return ExecuteReader(Columns & "ORDER BY ItemId")
    End Function

    Public Overrides Function GetSimpleFeedbackByModules(ByVal ModuleId As Integer) As IDataReader
        Return ExecuteReader(Columns & "WHERE ModuleId = @ModuleId ORDER BY ItemId", New NpgsqlParameter("ModuleId", ModuleId))
    End Function

    Public Overrides Function GetSimpleFeedback(ByVal ItemID As Integer, ByVal ModuleId As Integer) As IDataReader
        Return ExecuteReader(Columns & "WHERE ItemId = @ItemId AND ModuleId = @ModuleId", New NpgsqlParameter("ItemId", ItemID), New NpgsqlParameter("ModuleId", ModuleId))
    End Function

    Public Overrides Function AddSimpleFeedback(ByVal ModuleId As Integer, ByVal Field1 As String) As Integer
        Return CInt(Execute("INSERT INTO SimpleFeedback (ModuleId, Field1) VALUES (@ModuleId, @Field1) RETURNING ItemId", New NpgsqlParameter("ModuleId", ModuleId), New NpgsqlParameter("Field1", Field1)))
    End Function

    Public Overrides Sub UpdateSimpleFeedback(ByVal ItemId As Integer, ByVal Field1 As String)
        Execute("UPDATE SimpleFeedback SET Field1 = @Field1 WHERE ItemId = @ItemId", New NpgsqlParameter("ItemId", ItemId), New NpgsqlParameter("Field1", Field1))
    End Sub

    Public Overrides Sub DeleteSimpleFeedback(ByVal ItemID As Integer)
        Execute("DELETE FROM SimpleFeedback WHERE ItemId = @ItemId", New NpgsqlParameter("ItemId", ItemID))
    End Sub

    ' A command on a newly opened connection.
    Private Function CreateCommand(ByVal sql As String, ByVal ParamArray parameters() As NpgsqlParameter) As NpgsqlCommand
        Dim connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("SimpleFeedback").ConnectionString)
        Dim cmd As New NpgsqlCommand(sql, connection)
        cmd.Parameters.AddRange(parameters)
        connection.Open()
        Return cmd
    End Function

    ' The connection closes with the reader, which CBO closes once it is read.
    Private Function ExecuteReader(ByVal sql As String, ByVal ParamArray parameters() As NpgsqlParameter) As IDataReader
        Return CreateCommand(sql, parameters).ExecuteReader(CommandBehavior.CloseConnection)
    End Function

    ' Runs the command on a connection of its own; returns the first column of the first row, if any.
    Private Function Execute(ByVal sql As String, ByVal ParamArray parameters() As NpgsqlParameter) As Object
        Using cmd As NpgsqlCommand = CreateCommand(sql, parameters)
            Using cmd.Connection
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

End Class

End Namespace
