''' <summary>
''' The settings of one download that 001's CreateCGDS fills in (001 keeps it in oGet and disposes
''' it before making the next). It holds nothing that needs releasing.
''' </summary>
Public Class GetWcfDataset
    Implements IDisposable

    Public Property WcfId As String = ""
    Public Property WcfName As String = ""
    Public Property Bz As String = ""
    Public Property No1 As String = ""
    Public Property LastDate As String = ""
    Public Property LastTime As String = ""
    Public Property Mode As String = ""
    Public Property RemoteServer As String = ""
    Public Property WcfMode As String = ""
    Public Property sDownLoadPath As String = ""
    Public Property sDataPath As String = ""
    Public Property sDataBackPath As String = ""
    Public Property sLogFile As String = ""
    Public Property dError As Boolean = False

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
