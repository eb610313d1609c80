' Stand-in for Word's automation interface: only the members that the connector calls.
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

        ''' <summary>
        ''' Ignores saveChanges; Word's Quit closes all documents, honouring that option.
        ''' </summary>
        Public Sub Quit(Optional ByVal saveChanges As Object = Nothing)
            Documents.Active = Nothing
        End Sub
    End Class

    Public Class Documents
        Inherits OfficeFiles(Of Document)
    End Class

    Public Class Document
        Inherits OfficeFile
    End Class
End Namespace
