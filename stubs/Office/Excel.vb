' Stand-in for Excel's automation interface: only the members that the connector calls. Open
' remembers the file, SaveAs writes a copy of it under the given name.
Namespace Excel
    Public Enum XlRunAutoMacro
        xlAutoOpen = 1
    End Enum

    Public Class Application
        Public DisplayAlerts As Boolean = True
        Public UserControl As Boolean
        Public ReadOnly Workbooks As New Workbooks

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Workbooks.Active
            End Get
        End Property

        Public Sub Quit()
            Workbooks.Active = Nothing
        End Sub
    End Class

    Public Class Workbooks
        Friend Active As Workbook

        Public Function Open(ByVal fileName As String, Optional ByVal updateLinks As Object = Nothing, Optional ByVal openReadOnly As Object = Nothing, Optional ByVal format As Object = Nothing, Optional ByVal password As Object = Nothing) As Workbook
            If Not System.IO.File.Exists(fileName) Then Throw New System.IO.FileNotFoundException("Die Datei wurde nicht gefunden.", fileName)
            Active = New Workbook With {.FileName = fileName}
            Return Active
        End Function
    End Class

    Public Class Workbook
        Friend FileName As String

        Public Sub RunAutoMacros(ByVal which As XlRunAutoMacro)
        End Sub

        Public Sub SaveAs(ByVal fileName As String, Optional ByVal fileFormat As Object = Nothing, Optional ByVal password As Object = Nothing)
            System.IO.File.Copy(Me.FileName, fileName, True)
            Me.FileName = fileName
        End Sub

        Public Sub Close(Optional ByVal saveChanges As Object = Nothing)
        End Sub
    End Class
End Namespace
