''' <summary>
''' Holds the import SQL. Its positional ? markers must follow Form1's parameter order, and the
''' update's final marker matches rows by FileName.
''' </summary>
Module Module1
    Public SelectStatement As String = "SELECT * FROM AssistDB"
    Public UpdateStatement As String = "UPDATE AssistDB SET Model = ?, Document = ?, Description = ?, ByteSize = ?, FileSize = ?, Status = ?, Location = ?, Crc32 = ?, FileName = ?, Site = ? WHERE FileName = ?"
    Public InsertStatement As String = "INSERT INTO AssistDB (Model, Document, Description, ByteSize, FileSize, Status, Location, Crc32, FileName, Site) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
End Module
