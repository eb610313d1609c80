' Stand-in for Excel's automation interface: only the members that the connector calls.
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
        Inherits OfficeFiles(Of Workbook)
    End Class

    Public Class Workbook
        Inherits OfficeFile

        ''' <summary>
        ''' Empty here; Excel runs the workbook's Auto_Open macros for xlAutoOpen.
        ''' </summary>
        Public Sub RunAutoMacros(ByVal which As XlRunAutoMacro)
        End Sub
    End Class
End Namespace
