' Stand-in for the Access database engine's OLE DB provider (Microsoft.ACE.OLEDB.12.0), which runs
' on Windows alone. It holds only the members that Form1 calls, in the global namespace, where Visual
' Basic looks before Form1's Imports System.Data.OleDb. The database file is SQLite: the work is
' handed to Mono.Data.Sqlite, which binds ? parameters by position, as OLE DB does.

Public Class OleDbConnection
    Implements IDisposable
    Friend ReadOnly Connection As SqliteConnection

    ' Mono.Data.Sqlite takes the file that Data Source names and passes over the Provider key.
    Public Sub New(ConnectionString As String)
        Connection = New SqliteConnection(ConnectionString & ";FailIfMissing=True")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Connection.Dispose()
    End Sub
End Class

Public Class OleDbCommand
    Implements IDisposable
    Friend ReadOnly Command As SqliteCommand
    Public ReadOnly Parameters As OleDbParameterCollection

    Public Sub New(CommandText As String, Connection As OleDbConnection)
        Command = New SqliteCommand(CommandText, Connection.Connection)
        Parameters = New OleDbParameterCollection(Command.Parameters)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Command.Dispose()
    End Sub
End Class

Public Class OleDbParameter
    Public Property SourceColumn As String
    Public Property SourceVersion As DataRowVersion = DataRowVersion.Current
End Class

Public Class OleDbParameterCollection
    Private ReadOnly Parameters As SqliteParameterCollection

    Friend Sub New(Parameters As SqliteParameterCollection)
        Me.Parameters = Parameters
    End Sub

    ' Unnamed, so that it binds to the next ? of the statement.
    Public Function Add(Parameter As OleDbParameter) As OleDbParameter
        Parameters.Add(New SqliteParameter With {.SourceColumn = Parameter.SourceColumn, .SourceVersion = Parameter.SourceVersion})
        Return Parameter
    End Function
End Class

Public Class OleDbDataAdapter
    Implements IDisposable
    Private ReadOnly Adapter As SqliteDataAdapter
    Public Property InsertCommand As OleDbCommand
    Public Property UpdateCommand As OleDbCommand

    Public Sub New(SelectCommandText As String, Connection As OleDbConnection)
        Adapter = New SqliteDataAdapter(SelectCommandText, Connection.Connection)
    End Sub

    Public Function Fill(Table As DataTable) As Integer
        Return Adapter.Fill(Table)
    End Function

    ' Added rows go to the INSERT, modified ones to the UPDATE.
    Public Function Update(Table As DataTable) As Integer
        Adapter.InsertCommand = InsertCommand?.Command
        Adapter.UpdateCommand = UpdateCommand?.Command
        Return Adapter.Update(Table)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Adapter.Dispose()
    End Sub
End Class
