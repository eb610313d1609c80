''' <summary>
''' Mehrere wiederkehrende Konvertierungen als statische Methoden.
''' Dadurch kann der Umweg über Zeichenketten bei Konvertierung in
''' andere Typen eingespart werden.
''' </summary>
Public Class cConvert
    ' Zeichenketten bleiben unverändert. Null oder DBNull wird in Zeichenkette
    ' gewandelt, um gleiches Verhalten der Rückgabe zu den anderen Methoden
    ' dieser Klasse zu erreichen.
    Public Shared Function ConvertToString(ByVal oValue As Object) As String
        If oValue Is Nothing Then Return ""
        If TypeOf oValue Is DBNull Then Return ""
        Return oValue.ToString
    End Function

    ' Als Ganzzahl wird eine Zahl über Long verstanden.
    ' Null, DBNull und Leerzeichenkette werden in 0 gewandelt.
    Public Shared Function ConvertToLong(ByVal oValue As Object) As Long
        If oValue Is Nothing Then Return 0
        If TypeOf oValue Is DBNull Then Return 0
        ' Empty text would make Convert throw FormatException. Text of only spaces still throws.
        If oValue.ToString = "" Then Return 0
        ' Fractions round to the nearest even value: 2.5 gives 2, 3.5 gives 4. Non-numeric text
        ' throws.
        Return System.Convert.ToInt64(oValue)
    End Function

    ' Als Dezimalzahl wird eine Zahl über Double verstanden.
    ' Null, DBNull und Leerzeichenkette werden in 0 gewandelt.
    Public Shared Function ConvertToDouble(ByVal oValue As Object) As Double
        If oValue Is Nothing Then Return 0
        If TypeOf oValue Is DBNull Then Return 0
        If oValue.ToString = "" Then Return 0
        Return System.Convert.ToDouble(oValue)
    End Function

    ' Wahrheitswerte werden als Boolean verstanden.
    ' Null, DBNull und Leerzeichenkette werden in False gewandelt.
    ' Nicht konvertierbare Werte ergeben ebenfalls False.
    Public Shared Function ConvertToBoolean(ByVal oValue As Object) As Boolean
        If oValue Is Nothing Then Return False
        If TypeOf oValue Is DBNull Then Return False
        If oValue.ToString = "" Then Return False
        Try
            ' Text must read True or False in any case. "1" or "yes" as text throws and yields
            ' False, while the number 1 yields True.
            Return System.Convert.ToBoolean(oValue)
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
