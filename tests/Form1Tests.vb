<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test drives Form1 through its real entry point or button, using WinForms timers to close
''' the forms so the blocking calls can return.
''' </summary>
Public Class Form1Tests
    <Fact>
    Public Sub StartOpensForm1()
        Dim Opened As Form = Nothing
        ' The Tick runs on the UI thread once Application.Run starts pumping, so it can still fire
        ' while the Invoke below is blocked.
        Dim Closer As New Timer With {.Interval = 500}
        AddHandler Closer.Tick, Sub()
                                    Closer.Stop()
                                    Opened = Application.OpenForms(0)
                                    Opened.Close()
                                End Sub
        Closer.Start()
        ' The entry point is called with an empty argument array, and it returns only after the
        ' timer has closed the opened form.
        GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}})
        Assert.IsType(Of Form1)(Opened)
    End Sub

    ' Clicks Button1 twice, the second time while the import is busy, then reads and closes the box
    ' that RunWorkerCompleted shows. Mono's MessageBox keeps its text in the field msgbox_text.
    Private Shared Function ClickButton1(Form As Form1, Lines As String, Optional Expected As String = "Finished") As DataTable
        ' Passing Nothing deletes the input file, and the caller then expects a message containing
        ' "reflib.txt" rather than "Finished".
        If Lines Is Nothing Then File.Delete("C:\reflib.txt") Else File.WriteAllText("C:\reflib.txt", Lines)
        Dim Message As String = Nothing
        Using Closer As New Timer With {.Interval = 100}
            AddHandler Closer.Tick, Sub()
                                        ' The last open form is Form1 itself until the message box
                                        ' appears, so that tick does nothing and the next one
                                        ' tries again.
                                        Dim Box = Application.OpenForms(Application.OpenForms.Count - 1)
                                        If Box Is Form Then Return
                                        Message = Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box)
                                        Box.Close()
                                    End Sub
            Closer.Start()
            Dim Button1 = CType(Form.Controls("Button1"), Button)
            Button1.PerformClick()
            Button1.PerformClick()
            ' DoEvents pumps timer ticks and the worker's completion, and the loop ends only once
            ' a box's text has been read.
            While Message Is Nothing
                Application.DoEvents()
            End While
        End Using
        Assert.Contains(Expected, Message)
        Dim Table As New DataTable
        Using Connection As New OleDbConnection("Data Source=C:\RefLib.accdb"),
              Adapter As New OleDbDataAdapter("SELECT * FROM AssistDB ORDER BY FileName", Connection)
            ' ORDER BY FileName gives the rows a fixed order that the assertions rely on.
            Adapter.Fill(Table)
        End Using
        Return Table
    End Function

    <Fact>
    Public Sub Button1InsertsNewRowsAndUpdatesStoredOnesByFileName()
        ' The template path is resolved before the current directory is changed, because
        ' GetFullPath uses the current directory.
        Dim Template = Path.GetFullPath("Database1.accdb")
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        File.Copy(Template, "C:\Database1.accdb")
        Using Form As New Form1
            Form.Show()
            Dim Table = ClickButton1(Form, "M1|D1|First|100|100 B|New|Shelf 1|0A|one.pdf|S1" & vbLf &
                                           "M2|D2|Second|200|200 B|New|Shelf 2|0B|two.pdf|S2")
            Assert.Equal(2, Table.Rows.Count)
            Assert.Equal(2, ClickButton1(Form, Nothing, "reflib.txt").Rows.Count)

            ' one.pdf is already stored, so it is updated, and three.pdf is inserted, for 3 rows
            ' in all.
            Table = ClickButton1(Form, "M1|D9|First changed|150|150 B|Old|Shelf 9|0C|one.pdf|S9" & vbLf &
                                       "M3|D3|Third|300|300 B|New|Shelf 3|0D|three.pdf|S3")
            Assert.Equal({"one.pdf", "three.pdf", "two.pdf"}, From Row As DataRow In Table.Rows Select CStr(Row("FileName")))
            ' Row 0 is one.pdf, and all ten of its fields now hold the second import's values.
            Assert.Equal({"M1", "D9", "First changed", "150", "150 B", "Old", "Shelf 9", "0C", "one.pdf", "S9"},
                         From Value In Table.Rows(0).ItemArray Select CStr(Value))
        End Using
    End Sub
End Class
