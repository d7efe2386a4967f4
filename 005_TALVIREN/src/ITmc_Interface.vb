' Declares a contract for building text files from DataTable rows and sending files to a host
' given as IP and port strings, with a TMC_Tools.dd_SendShow delegate passed to every build and
' send member.
Imports System.Runtime.InteropServices

Public Interface ITmc_Interface
    Property spno_len As Integer
    Property supdateConfig As String
    Property sTmcPath As String
    Property sIpConfig As String

    Function MakeTmcTextFile(ByVal dTmcTab As DataTable, ByVal sSendfile As String, ByVal sTmcField As String, ByVal d_SendShow As TMC_Tools.dd_SendShow) As String
    Function MakeHotKeyTextFile(ByVal dHotKeyTab As DataTable, ByVal sSendfile As String, ByVal sTmcField As String, ByVal d_SendShow As TMC_Tools.dd_SendShow) As String
    Sub sendToTmcOneFile(ByVal sFile As String, ByVal sTmcIp As String, ByVal sTmcPort As String, ByVal d_SendShow As TMC_Tools.dd_SendShow, Optional ByVal dShowPBar As Boolean = True)
    ''' <summary>
    ''' Unlike the other send members, this one also receives nKeyCount alongside the file.
    ''' </summary>
    Sub sendHotKeyToTmc(ByVal dHotKeyFile As String, ByVal nKeyCount As Integer, ByVal sTmcIp As String, ByVal sTmcPort As String, ByVal d_SendShow As TMC_Tools.dd_SendShow)
    Sub sendMessageToTmc(ByVal sMessageFile As String, ByVal sTmcIp As String, ByVal sTmcPort As String, ByVal d_SendShow As TMC_Tools.dd_SendShow)
    Sub sendToTmc(Optional ByVal dShowBox As Boolean = False, Optional ByVal dDelFile As Boolean = True)
    Function Compare(ByVal x As Object, ByVal y As Object) As Integer
    ''' <summary>
    ''' Dispose is declared directly rather than inherited from IDisposable, so a variable typed as
    ''' this interface cannot go in a Using block.
    ''' </summary>
    Sub Dispose()
End Interface
