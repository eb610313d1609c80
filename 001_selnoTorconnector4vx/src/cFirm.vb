Public Class cFirm
    ''' <summary>
    ''' Shared, so callers read and set it on cFirm itself rather than on an instance.
    ''' </summary>
    Public Shared Property Mandantenfaehig() As Boolean
        Get
            ' Always False, whatever Set stored.
            Return False
        End Get
        Set(ByVal value As Boolean)
            m_Mandantenfaehig = value
        End Set
    End Property
    ''' <summary>
    ''' One value for the whole application, written only by the Mandantenfaehig setter.
    ''' </summary>
    Private Shared m_Mandantenfaehig As Boolean
End Class
