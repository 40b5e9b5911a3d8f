' Copies a template database into place when the target file is missing, then runs the import on a
' background worker so the form stays responsive. The worker loads every existing table row,
' merges in pipe-delimited records from the text file keyed on FileName, and writes the changes
' back through one data adapter. When the worker finishes, a message box shows either success or
' the error. Form1_Load must create the worker before the button is clicked.
Imports System.ComponentModel, System.Data.OleDb, Microsoft.VisualBasic.FileIO

Public Class Form1
    Private FilePath As String = "C:\reflib.txt"
    Private ConnectionString As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=C:\RefLib.accdb"

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The copy runs only when the file is absent, so existing data is never overwritten.
        If Not System.IO.File.Exists("C:\RefLib.accdb") Then
            System.IO.File.Copy("C:\Database1.accdb", "C:\RefLib.accdb")
        End If
        If Not Import.IsBusy Then Import.RunWorkerAsync()
    End Sub
    Private Sub Import_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles Import.DoWork
        Using Connection As New OleDbConnection(ConnectionString), _
              Adapter As New OleDbDataAdapter(SelectStatement, Connection), _
              InsertCommand As New OleDbCommand(InsertStatement, Connection), _
              UpdateCommand As New OleDbCommand(UpdateStatement, Connection)

            Adapter.InsertCommand = InsertCommand
            Adapter.UpdateCommand = UpdateCommand

            ' OLE DB parameters are positional, so this order must match the ? markers in the
            ' insert and update statements.
            For Each ColumnName As String In {"Model", "Document", "Description", "ByteSize", "FileSize", "Status", "Location", "Crc32", "FileName", "Site"}
                InsertCommand.Parameters.Add(New OleDbParameter With {.SourceColumn = ColumnName})
                UpdateCommand.Parameters.Add(New OleDbParameter With {.SourceColumn = ColumnName})
            Next
            ' The eleventh update parameter fills the WHERE clause with the row's original
            ' FileName, so the statement still finds the stored record even if the key column
            ' changed.
            UpdateCommand.Parameters.Add(New OleDbParameter With {.SourceColumn = "FileName", .SourceVersion = DataRowVersion.Original})

            Dim Table As New DataTable
            Adapter.Fill(Table)

            ' Without this key, LoadDataRow could not match rows and every record would be
            ' appended.
            Table.PrimaryKey = New DataColumn() {Table.Columns("FileName")}

            Using Parser As New TextFieldParser(FilePath)
                Parser.SetDelimiters("|")
                While Not Parser.EndOfData
                    ' Fields map to columns by position. A record whose FileName matches an
                    ' existing row overwrites it and marks it Modified; otherwise it is added as
                    ' Added.
                    Table.LoadDataRow(Parser.ReadFields(), False)
                End While
            End Using

            ' Modified rows go through UpdateCommand and Added rows through InsertCommand.
            Adapter.Update(Table)
        End Using
    End Sub

    Private Sub Import_RunWorkerCompleted(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Import.RunWorkerCompleted
        MessageBox.Show(If(e.Error Is Nothing, "Finished", e.Error.Message))
    End Sub

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Import = New BackgroundWorker
        With Import
            .WorkerReportsProgress = False
            .WorkerSupportsCancellation = True
        End With
    End Sub


End Class
