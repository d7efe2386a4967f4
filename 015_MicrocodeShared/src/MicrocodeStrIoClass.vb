Imports System.IO

''' <summary>
''' String, INI, key and network helpers of the shared library, reached as
''' MicrocodeStrIoClass.GetS / .Ini / .En / .Lan.
''' </summary>
Public Class MicrocodeStrIoClass

    ''' <summary>
    ''' INI access as the Windows profile calls do it: section and key match without regard to
    ''' case, values are trimmed and lose one pair of enclosing quotes, lines starting with ";"
    ''' are comments, and a missing file, section or key gives the default. 012 IniGale reads and
    ''' writes the file.
    ''' </summary>
    Public Class GetS
        Friend Shared ReadOnly IniLock As New Object

        Public Shared Function RIni(ByVal sFile As String, ByVal sSection As String, ByVal sKey As String, ByVal sDefault As String) As String
            SyncLock IniLock
                Dim oKey As IniGale.IniGale.IniSection.IniKey = FindKey(FindSection(LoadIni(sFile), sSection), sKey)
                If oKey Is Nothing Then Return sDefault
                Dim sValue As String = CVT(oKey.Value).Trim
                If sValue.Length > 1 AndAlso (sValue.StartsWith("""") AndAlso sValue.EndsWith("""") OrElse sValue.StartsWith("'") AndAlso sValue.EndsWith("'")) Then
                    sValue = sValue.Substring(1, sValue.Length - 2)
                End If
                Return sValue
            End SyncLock
        End Function

        ''' <summary>
        ''' Creates the file, section or key when missing. The value may be any object (DBNull
        ''' writes an empty value). Returns False, as the Windows call does, when the file cannot
        ''' be written.
        ''' </summary>
        Public Shared Function WIni(ByVal sFile As String, ByVal sSection As String, ByVal sKey As String, ByVal oValue As Object) As Boolean
            SyncLock IniLock
                Try
                    Dim oIni As IniGale.IniGale = LoadIni(sFile)
                    Dim oSection As IniGale.IniGale.IniSection = FindSection(oIni, sSection)
                    If oSection Is Nothing Then oSection = oIni.AddSection(sSection)
                    Dim oKey As IniGale.IniGale.IniSection.IniKey = FindKey(oSection, sKey)
                    If oKey Is Nothing Then oKey = oSection.AddKey(sKey)
                    oKey.Value = CVT(oValue)
                    oIni.Save(sFile)
                    Return True
                Catch ex As Exception
                    sLastFile = Nothing
                    Return False
                End Try
            End SyncLock
        End Function

        ''' <summary>Text of a value; Nothing and DBNull give "".</summary>
        Public Shared Function CVT(ByVal oValue As Object) As String
            If oValue Is Nothing OrElse IsDBNull(oValue) Then Return ""
            Return oValue.ToString
        End Function

        ''' <summary>A numeric value as it is; anything not numeric (DBNull, Nothing, text) gives 0.</summary>
        Public Shared Function CNT(ByVal oValue As Object) As Object
            If Not IsNumeric(oValue) Then Return 0
            Return oValue
        End Function

        ' the last file parsed, kept while its path, length and write time stay the same
        Private Shared sLastFile As String, nLastLength As Long, dLastWrite As Date, oLastIni As IniGale.IniGale

        Friend Shared Function LoadIni(ByVal sFile As String) As IniGale.IniGale
            Dim oInfo As New FileInfo(sFile)
            If oInfo.Exists AndAlso sFile = sLastFile AndAlso oInfo.Length = nLastLength AndAlso oInfo.LastWriteTimeUtc = dLastWrite Then Return oLastIni
            Dim oIni As New IniGale.IniGale
            sLastFile = Nothing
            If oInfo.Exists Then
                oIni.Load(sFile)
                sLastFile = sFile : nLastLength = oInfo.Length : dLastWrite = oInfo.LastWriteTimeUtc : oLastIni = oIni
            End If
            Return oIni
        End Function

        Friend Shared Function FindSection(ByVal oIni As IniGale.IniGale, ByVal sSection As String) As IniGale.IniGale.IniSection
            For Each oSection As IniGale.IniGale.IniSection In oIni.Sections
                If String.Equals(oSection.Name, sSection.Trim, StringComparison.OrdinalIgnoreCase) Then Return oSection
            Next
            Return Nothing
        End Function

        Friend Shared Function FindKey(ByVal oSection As IniGale.IniGale.IniSection, ByVal sKey As String) As IniGale.IniGale.IniSection.IniKey
            If oSection Is Nothing Then Return Nothing
            For Each oKey As IniGale.IniGale.IniSection.IniKey In oSection.Keys
                If Not oKey.Name.StartsWith(";") AndAlso String.Equals(oKey.Name, sKey.Trim, StringComparison.OrdinalIgnoreCase) Then Return oKey
            Next
            Return Nothing
        End Function

        Friend Shared Function KeyNames(ByVal sFile As String, ByVal sSection As String) As List(Of String)
            Dim lNames As New List(Of String)
            Dim oSection As IniGale.IniGale.IniSection = FindSection(LoadIni(sFile), sSection)
            If oSection Is Nothing Then Return lNames
            For Each oKey As IniGale.IniGale.IniSection.IniKey In oSection.Keys
                If Not oKey.Name.StartsWith(";") Then lNames.Add(oKey.Name)
            Next
            Return lNames
        End Function
    End Class

    ''' <summary>Sections and keys of an INI file by 0-based index (names; values through GetS.RIni).</summary>
    Public Class Ini
        Public Shared Function TotalSections(ByVal sFile As String) As Integer
            SyncLock GetS.IniLock
                Return GetS.LoadIni(sFile).TotalSections()
            End SyncLock
        End Function

        Public Shared Function GetSection(ByVal sFile As String, ByVal nIndex As Integer) As String
            SyncLock GetS.IniLock
                Dim lSections As List(Of IniGale.IniGale.IniSection) = GetS.LoadIni(sFile).Sections
                If nIndex < 0 OrElse nIndex >= lSections.Count Then Return ""
                Return lSections(nIndex).Name
            End SyncLock
        End Function

        Public Shared Function NumKeys(ByVal sFile As String, ByVal sSection As String) As Integer
            SyncLock GetS.IniLock
                Return GetS.KeyNames(sFile, sSection).Count
            End SyncLock
        End Function

        Public Shared Function GetKey(ByVal sFile As String, ByVal sSection As String, ByVal nIndex As Integer) As String
            SyncLock GetS.IniLock
                Dim lNames As List(Of String) = GetS.KeyNames(sFile, sSection)
                If nIndex < 0 OrElse nIndex >= lNames.Count Then Return ""
                Return lNames(nIndex)
            End SyncLock
        End Function
    End Class

    ''' <summary>Key scrambling; the algorithm is 009 DSClass's.</summary>
    Public Class En
        Public Shared Function CdkeyV2(ByVal sStr As String, ByVal oS As String) As String
            Return ZipDbClass.DSClass.CdkeyV2(sStr, oS)
        End Function

        Public Shared Function ReCdkeyV2(ByVal sStr As String, ByVal oS As String) As String
            Return ZipDbClass.DSClass.ReCdkeyV2(sStr, oS)
        End Function
    End Class

    Public Class Lan
        ''' <summary>True when the host answers an ICMP echo within a second.</summary>
        Public Shared Function Ping(ByVal sHost As String) As Boolean
            Try
                Using oPing As New Net.NetworkInformation.Ping
                    Return oPing.Send(sHost, 1000).Status = Net.NetworkInformation.IPStatus.Success
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class
End Class
