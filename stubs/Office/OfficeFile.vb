' Stand-in for what Word's documents and Excel's workbooks share in the members that the connector
' calls: Open remembers the file, SaveAs writes a copy of it under the given name.
Public Class OfficeFile
    Friend FileName As String

    Public Sub SaveAs(ByVal fileName As String, Optional ByVal fileFormat As Object = Nothing, Optional ByVal option2 As Object = Nothing, Optional ByVal option3 As Object = Nothing)
        System.IO.File.Copy(Me.FileName, fileName, True)
        Me.FileName = fileName
    End Sub

    Public Sub Close(Optional ByVal saveChanges As Object = Nothing)
    End Sub
End Class

Public Class OfficeFiles(Of T As {OfficeFile, New})
    Friend Active As T

    Public Function Open(ByVal fileName As String, Optional ByVal option1 As Object = Nothing, Optional ByVal option2 As Object = Nothing, Optional ByVal option3 As Object = Nothing, Optional ByVal password As Object = Nothing) As T
        If Not System.IO.File.Exists(fileName) Then Throw New System.IO.FileNotFoundException("Die Datei wurde nicht gefunden.", fileName)
        Active = New T With {.FileName = fileName}
        Return Active
    End Function
End Class
