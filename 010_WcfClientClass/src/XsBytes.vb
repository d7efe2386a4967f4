''' <summary>
''' Serializable holder for a byte array plus a short and a full file-name string, sent as a list
''' through IService1.SendXs. Both names start as empty strings, while Bytes stays Nothing until
''' assigned.
''' </summary>
<Serializable()> _
Public Class XsBytes

    Private _Bytes() As Byte
    Private _FileName As String = ""
    Private _FullFileName As String = ""

    Public Property FullFileName() As String
        Get
            Return _FullFileName
        End Get
        Set(value As String)
            _FullFileName = value
        End Set
    End Property

    Public Property Bytes() As Byte()
        Get
            Return _Bytes
        End Get
        Set(ByVal value() As Byte)
            _Bytes = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property

End Class
