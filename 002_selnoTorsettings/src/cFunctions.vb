Public Class cFunctions
    'Fenstertitel, mit dem andere Programme dieses über WM_SETTEXT beenden (im Connector: cAllgemein)
    Public Shared sWindowsTextCharToCheck As String = "U"
End Class
