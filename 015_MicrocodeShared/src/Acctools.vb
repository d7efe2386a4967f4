Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>Log, regex and "name=value" helpers of the shared library.</summary>
Public Module Acctools
    Private ReadOnly LogLock As New Object

    ''' <summary>
    ''' Writes a line to &lt;application base&gt;Log\yyyyMMdd\yyyyMMdd.Log: "APP" appends, any other
    ''' mode starts the day's file anew. Never throws.
    ''' </summary>
    Public Sub WriteFile(ByVal sString As String, Optional ByVal sMode As String = "APP")
        Try
            SyncLock LogLock
                Dim sDir As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Log\" & Format(Date.Now, "yyyyMMdd")
                Directory.CreateDirectory(sDir)
                Using sw As New StreamWriter(sDir & "\" & Format(Date.Now, "yyyyMMdd") & ".Log", sMode = "APP", System.Text.Encoding.Default)
                    sw.WriteLine(sString)
                End Using
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Regular-expression replace that ignores case; Nothing and DBNull count as "".</summary>
    Public Function ReplaceExp(ByVal srcstr As Object, ByVal patrn As Object, ByVal replStr As Object) As String
        Return Regex.Replace(MicrocodeStrIoClass.GetS.CVT(srcstr), MicrocodeStrIoClass.GetS.CVT(patrn), MicrocodeStrIoClass.GetS.CVT(replStr), RegexOptions.IgnoreCase)
    End Function

    ''' <summary>Splits "p=v" at the first sSplit into trimmed p and v; both are "" when sSplit is absent.</summary>
    Public Sub GetPv(ByVal sString As String, ByRef sP As String, ByRef sV As String, Optional ByVal sSplit As String = "=")
        Dim nPos As Integer = sString.IndexOf(sSplit)
        If nPos < 0 Then
            sP = ""
            sV = ""
        Else
            sP = sString.Substring(0, nPos).Trim
            sV = sString.Substring(nPos + sSplit.Length).Trim
        End If
    End Sub

    ''' <summary>GetPv at the first ":" (the rest may hold further ":" parts).</summary>
    Public Sub GetPvM(ByVal sString As String, ByRef sP As String, ByRef sV As String)
        GetPv(sString, sP, sV, ":")
    End Sub
End Module
