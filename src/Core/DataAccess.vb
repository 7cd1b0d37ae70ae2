Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' The data helper: one connection to the database named by the "CAS" connection string, with
    ''' an optional transaction. Values go in as parameters @p0, @p1, … in the order given.
    ''' </summary>
    Public Class DataAccess
        Implements IDisposable

        ''' <summary>
        ''' The one connection every command of this instance runs on; the constructor opens it and
        ''' only Dispose closes it.
        ''' </summary>
        Private ReadOnly _connection As NpgsqlConnection
        ''' <summary>
        ''' Set only when the instance was made with a transaction and cleared by Commit, so Dispose
        ''' rolls back exactly the work that was never committed.
        ''' </summary>
        Private _transaction As NpgsqlTransaction

        ''' <summary>
        ''' The connection opens at once, so a missing "CAS" entry or an unreachable server fails
        ''' here, before any query runs.
        ''' </summary>
        Public Sub New(Optional ByVal withTransaction As Boolean = False)
            _connection = New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            _connection.Open()
            If withTransaction Then _transaction = _connection.BeginTransaction()
        End Sub

        Private Function Command(ByVal sql As String, ByVal values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, _connection, _transaction)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Public Function Table(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using adapter As New NpgsqlDataAdapter(Command(sql, values))
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

        Public Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
            ' Nothing comes back when no row is found, and DBNull when the value is NULL;
            ' Convert.ToString turns both into "".
            Return Command(sql, values).ExecuteScalar()
        End Function

        Public Function Execute(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            ' The count of changed rows lets callers tell whether the WHERE clause matched
            ' anything.
            Return Command(sql, values).ExecuteNonQuery()
        End Function

        Public Sub Commit()
            _transaction.Commit()
            _transaction = Nothing
        End Sub

        ''' <summary>A transaction that was not committed is rolled back here.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If _transaction IsNot Nothing Then _transaction.Rollback()
            _connection.Dispose()
        End Sub

        Public Shared Function GetTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Using db As New DataAccess
                Return db.Table(sql, values)
            End Using
        End Function

        Public Shared Function GetScalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
            Using db As New DataAccess
                Return db.Scalar(sql, values)
            End Using
        End Function

    End Class

End Namespace
