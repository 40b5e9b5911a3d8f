<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Form1Tests
    <Fact>
    Public Sub StartOpensForm1()
        Dim Opened As Form = Nothing
        Dim Closer As New Timer With {.Interval = 500}
        AddHandler Closer.Tick, Sub()
                                    Closer.Stop()
                                    Opened = Application.OpenForms(0)
                                    Opened.Close()
                                End Sub
        Closer.Start()
        GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}})
        Assert.IsType(Of Form1)(Opened)
    End Sub

    ' Records the worker's outcome in place of RunWorkerCompleted, whose "Finished" box would block.
    Private Class RecordingWorker
        Inherits BackgroundWorker
        Public Done As Boolean
        Public [Error] As Exception

        Protected Overrides Sub OnRunWorkerCompleted(e As RunWorkerCompletedEventArgs)
            [Error] = e.Error
            Done = True
        End Sub
    End Class

    Private Shared Function ClickButton1(Form As Form1, Lines As String) As DataTable
        File.WriteAllText("C:\reflib.txt", Lines)
        Dim Worker As New RecordingWorker
        Form.Import = Worker
        CType(Form.Controls("Button1"), Button).PerformClick()
        While Not Worker.Done
            Application.DoEvents()
        End While
        Assert.Null(Worker.Error)
        Dim Table As New DataTable
        Using Connection As New OleDbConnection("Data Source=C:\RefLib.accdb"),
              Adapter As New OleDbDataAdapter("SELECT * FROM AssistDB ORDER BY FileName", Connection)
            Adapter.Fill(Table)
        End Using
        Return Table
    End Function

    <Fact>
    Public Sub Button1InsertsNewRowsAndUpdatesStoredOnesByFileName()
        Dim Template = Path.GetFullPath("Database1.accdb")
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        File.Copy(Template, "C:\Database1.accdb")
        Using Form As New Form1
            Form.Show()
            Dim Table = ClickButton1(Form, "M1|D1|First|100|100 B|New|Shelf 1|0A|one.pdf|S1" & vbLf &
                                           "M2|D2|Second|200|200 B|New|Shelf 2|0B|two.pdf|S2")
            Assert.Equal(2, Table.Rows.Count)

            Table = ClickButton1(Form, "M1|D9|First changed|150|150 B|Old|Shelf 9|0C|one.pdf|S9" & vbLf &
                                       "M3|D3|Third|300|300 B|New|Shelf 3|0D|three.pdf|S3")
            Assert.Equal({"one.pdf", "three.pdf", "two.pdf"}, From Row As DataRow In Table.Rows Select CStr(Row("FileName")))
            Assert.Equal({"M1", "D9", "First changed", "150", "150 B", "Old", "Shelf 9", "0C", "one.pdf", "S9"},
                         From Value In Table.Rows(0).ItemArray Select CStr(Value))
        End Using
    End Sub
End Class
