Imports Xunit

Public Class IniGaleTests
    ' J26: load an INI file, edit a key and add one, save, and read the saved file back.
    <Fact>
    Public Sub LoadEditSave()
        ' A unique file per run; the Finally deletes it even when an assertion fails.
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "IniGaleTest_" & Guid.NewGuid.ToString("N") & ".ini")
        ' A "#" comment line comes before the first section. The count of 2 shows it is not taken
        ' as a section.
        IO.File.WriteAllText(sFile, "# comment" & vbCrLf & "[Setup]" & vbCrLf & "WcfMode=LOCAL" & vbCrLf & "No1=0002" & vbCrLf & "[tmc]" & vbCrLf & "md=0002" & vbCrLf)
        Try
            Dim oIni As New IniGale.IniGale
            oIni.Load(sFile)
            Assert.Equal(2, oIni.TotalSections())
            Assert.Equal("0002", oIni.GetKeyValue("Setup", "No1"))
            oIni.SetKeyValue("Setup", "WcfMode", "END")
            ' Section New is not in the file, so setting a key adds it. Reading the file back with
            ' a second instance shows Save wrote it along with the untouched [tmc] key.
            oIni.SetKeyValue("New", "Key", "Value")
            oIni.Save(sFile)

            Dim oBack As New IniGale.IniGale
            oBack.Load(sFile)
            Assert.Equal("END", oBack.GetKeyValue("Setup", "WcfMode"))
            Assert.Equal("Value", oBack.GetKeyValue("New", "Key"))
            Assert.Equal("0002", oBack.GetKeyValue("tmc", "md"))
        Finally
            IO.File.Delete(sFile)
        End Try
    End Sub
End Class
