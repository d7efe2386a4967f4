Imports Xunit
Imports MicrocodeShared

Public Class MicrocodeSharedTests
    ''' <summary>
    ''' Returns a new unique path on each call and does not create the file; the missing-file part
    ''' of the first test relies on that.
    ''' </summary>
    Private Shared Function TempIni() As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "MicrocodeShared_" & Guid.NewGuid.ToString("N") & ".ini")
    End Function

    ' RIni/WIni as the Windows profile calls: section and key match without regard to case,
    ' a missing key or file gives the default, WIni creates the file and keeps the other keys.
    <Fact>
    Public Sub RIniWIniIgnoreCaseAndDefaults()
        Dim sFile As String = TempIni()
        ' The file uses LF endings, spaces around one "=", a ";" line and a quoted value. The
        ' asserts below show RIni trims " ACCESS", skips the commented Gateway line and drops the
        ' quotes to give LANEND.
        IO.File.WriteAllText(sFile, "[Wcf]" & vbLf & "Dbtype = ACCESS" & vbLf & ";Gateway=commented" & vbLf & "Gateway=""LANEND""" & vbLf & "[Path]" & vbLf & "CODS=/x" & vbLf)
        Try
            Assert.Equal("ACCESS", MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "DBTYPE", "Sqlite"))
            Assert.Equal("LANEND", MicrocodeStrIoClass.GetS.RIni(sFile, "WCF", "gateway", ""))
            ' A key absent from an existing section gives the default as passed.
            Assert.Equal("30000", MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "VerCheckTime", "30000"))
            Assert.Equal("dflt", MicrocodeStrIoClass.GetS.RIni(sFile, "nosection", "CODS", "dflt"))

            Assert.True(MicrocodeStrIoClass.GetS.WIni(sFile, "path", "cods", "/y"))
            ' WIni takes any object: the integer 60000 reads back as "60000", and DBNull reads
            ' back as "" rather than the default.
            MicrocodeStrIoClass.GetS.WIni(sFile, "wcf", "VerCheckTime", 60000)
            MicrocodeStrIoClass.GetS.WIni(sFile, "New", "Key", DBNull.Value)
            Assert.Equal("/y", MicrocodeStrIoClass.GetS.RIni(sFile, "Path", "CODS", ""))
            Assert.Equal("60000", MicrocodeStrIoClass.GetS.RIni(sFile, "Wcf", "verchecktime", ""))
            Assert.Equal("ACCESS", MicrocodeStrIoClass.GetS.RIni(sFile, "Wcf", "Dbtype", ""))
            Assert.Equal("", MicrocodeStrIoClass.GetS.RIni(sFile, "new", "key", "dflt"))
            ' Splitting on both spellings gives one more piece than there are headers; 1 header
            ' means writing to "path" reused [Path] instead of adding [path].
            Assert.Equal(1, IO.File.ReadAllText(sFile).Split(New String() {"[Path]", "[path]"}, StringSplitOptions.None).Length - 1)
        Finally
            IO.File.Delete(sFile)
        End Try

        Dim sMissing As String = TempIni()
        ' Reading a missing file gives the default and does not create the file; WIni below does
        ' create it.
        Assert.Equal("dflt", MicrocodeStrIoClass.GetS.RIni(sMissing, "wcf", "Dbtype", "dflt"))
        Assert.False(IO.File.Exists(sMissing))
        Try
            Assert.True(MicrocodeStrIoClass.GetS.WIni(sMissing, "Last", "Mode", "OK"))
            Assert.Equal("OK", MicrocodeStrIoClass.GetS.RIni(sMissing, "last", "mode", ""))
        Finally
            IO.File.Delete(sMissing)
        End Try
    End Sub

    ' The Ini index walk (002 GetParaTable): sections and keys by 0-based index, values by RIni.
    <Fact>
    Public Sub IniIndexWalk()
        Dim sFile As String = TempIni()
        IO.File.WriteAllText(sFile, "[Setup]" & vbLf & "WcfMode=LOCAL" & vbLf & ";note" & vbLf & "No1=0002" & vbLf & "[Xsitems]" & vbLf & "a1=x;y" & vbLf)
        Try
            Dim lRows As New List(Of String)
            ' TotalSections and NumKeys are counts, so indexes run from 0 to count - 1; GetSection
            ' and GetKey take a Short index.
            For i As Integer = 0 To MicrocodeStrIoClass.Ini.TotalSections(sFile) - 1
                Dim sSection As String = MicrocodeStrIoClass.Ini.GetSection(sFile, CShort(i))
                For j As Integer = 0 To MicrocodeStrIoClass.Ini.NumKeys(sFile, sSection) - 1
                    Dim sKey As String = MicrocodeStrIoClass.Ini.GetKey(sFile, sSection, CShort(j))
                    lRows.Add(sSection & "." & sKey & "=" & MicrocodeStrIoClass.GetS.RIni(sFile, sSection, sKey, ""))
                Next
            Next
            ' The ";note" line is not counted as a key, and "x;y" keeps its text after the ";"
            ' because the ";" is not at the start of the line.
            Assert.Equal(New String() {"Setup.WcfMode=LOCAL", "Setup.No1=0002", "Xsitems.a1=x;y"}, lRows.ToArray)
            ' NumKeys on a file that does not exist gives 0.
            Assert.Equal(0, MicrocodeStrIoClass.Ini.NumKeys(sFile & ".none", "Xsitems"))
        Finally
            IO.File.Delete(sFile)
        End Try
    End Sub
End Class
