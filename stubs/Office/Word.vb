' Stand-in for Word's automation interface: only the members that the connector calls. Open
' remembers the file, SaveAs writes a copy of it under the given name.
Namespace Word
    Public Enum WdAlertLevel
        wdAlertsNone = 0
        wdAlertsAll = -1
    End Enum

    Public Class Application
        Public DisplayAlerts As WdAlertLevel = WdAlertLevel.wdAlertsAll
        Public ReadOnly Documents As New Documents

        Public ReadOnly Property ActiveDocument As Document
            Get
                Return Documents.Active
            End Get
        End Property

        Public Sub Quit(Optional ByVal saveChanges As Object = Nothing)
            Documents.Active = Nothing
        End Sub
    End Class

    Public Class Documents
        Friend Active As Document

        Public Function Open(ByVal fileName As String, Optional ByVal confirmConversions As Object = Nothing, Optional ByVal openReadOnly As Object = Nothing, Optional ByVal addToRecentFiles As Object = Nothing, Optional ByVal password As Object = Nothing) As Document
            If Not System.IO.File.Exists(fileName) Then Throw New System.IO.FileNotFoundException("Die Datei wurde nicht gefunden.", fileName)
            Active = New Document With {.FileName = fileName}
            Return Active
        End Function
    End Class

    Public Class Document
        Friend FileName As String

        Public Sub SaveAs(ByVal fileName As String, Optional ByVal fileFormat As Object = Nothing, Optional ByVal lockComments As Object = Nothing, Optional ByVal password As Object = Nothing)
            System.IO.File.Copy(Me.FileName, fileName, True)
            Me.FileName = fileName
        End Sub

        Public Sub Close(Optional ByVal saveChanges As Object = Nothing)
        End Sub
    End Class
End Namespace
