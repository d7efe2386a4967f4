''' <summary>
''' Serializable result record with a file name and a state string, both starting empty rather than
''' Nothing; IService1.SendXs returns an array of these.
''' </summary>
<Serializable()> _
Public Class SendXsReturn

    Private _FileName As String = ""
    Private _State As String = ""

    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            _FileName = value
        End Set
    End Property

    Public Property State() As String
        Get
            Return _State
        End Get
        Set(value As String)
            _State = value
        End Set
    End Property

End Class
