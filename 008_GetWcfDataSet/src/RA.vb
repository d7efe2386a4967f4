''' <summary>
''' Wraps one RemoteAccess proxy created at construction and exposed read-only through RAcess; the
''' URL overload sets the proxy's Url only when sUrl is neither Nothing nor empty.
''' </summary>
Public Class RA
    Private m_RemoteProc As Global.GetWcfDataSet.RAccess.RemoteAccess

    Public ReadOnly Property RAcess() As Global.GetWcfDataSet.RAccess.RemoteAccess
        Get
            Return m_RemoteProc
        End Get
    End Property

    Public Sub New(ByVal sUrl As String)
        '变量初始化
        m_RemoteProc = New Global.GetWcfDataSet.RAccess.RemoteAccess
        If sUrl Is Nothing = False And sUrl = "" = False Then
            m_RemoteProc.Url = sUrl
        End If
    End Sub

    Public Sub New()
        m_RemoteProc = New Global.GetWcfDataSet.RAccess.RemoteAccess
    End Sub
End Class
