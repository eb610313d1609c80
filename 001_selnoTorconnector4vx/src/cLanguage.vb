' Looks up interface captions by numeric ID from an XML resource embedded in the assembly. The
' resource is loaded once into the shared DataSet and read through a DataView sorted on ID.
' GetLngString triggers that load on first use, then reads the column for cAllgemein.LanguageID,
' falling back to S001. It then expands line-break markers and numbered placeholders.
Imports System.IO
Imports System.Reflection
Public Class cLanguage
    Private Shared ds As New DataSet
    Private Shared dv As DataView
    Public Shared Function GetLngString(ByVal CaptionID As Integer, Optional ByVal ParameterList() As String = Nothing) As String
        If CaptionID = 0 Then
            Return String.Empty
        End If

        Dim myID As Integer
        Dim lng As Integer

        lng = cAllgemein.LanguageID

        If dv Is Nothing Then
            If Not InitLanguageData() Then
                Return String.Empty
            End If
        End If
        ' Find depends on the Sort set in InitLanguageData; an unknown ID gives -1 and an empty
        ' result.
        myID = dv.Find(CaptionID)
        If myID = -1 Then
            Return String.Empty
        End If

        Dim result As String
        Dim myRowResult As String = dv.Item(myID).Item("S001")

        If lng = 0 Then
            result = myRowResult
        ElseIf dv.Item(myID).Item(Format(lng, "S00#")) Is System.DBNull.Value Then
            result = myRowResult
        Else
            result = dv.Item(myID).Item(Format(lng, "S00#"))
        End If

        result = result.Replace("%r ", vbCr)
        result = result.Replace("%R ", vbCr)

        If Not ParameterList Is Nothing Then
            Dim Count As Integer = ParameterList.Length
            Dim I As Integer
            Dim sb As New Text.StringBuilder(result)
            ' Placeholders are 1-based: with {"3","5"}, "%1 of %2" becomes "3 of 5".
            For I = 1 To Count
                sb.Replace("%" & I.ToString, ParameterList(I - 1))
            Next
            result = sb.ToString
        End If

        Return result
    End Function
    Private Shared Function InitLanguageData() As Boolean
        Try
            Using sFile As Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream("selnoTor.connector4vx.language.xml")
                ds.Clear()
                ds.ReadXml(sFile)
            End Using

            dv = New DataView
            dv.Table = ds.Tables("Captions")
            dv.Sort = "ID"

            Return True
        Catch ex As Exception
            ' Leaving dv as Nothing makes the next GetLngString call try the load again.
            dv = Nothing
            Return False
        End Try
    End Function
End Class
