Imports Xunit

Public Class WcfDataSetTests
    ' J03, first step: 001 (MeCanSendData, MeCanGetXsCount) makes AccWcfData(Setup.Ini, ToServer) and
    ' counts the sales rows into Setup\DataChanged.Ini. AccWcfData finds its folders under the
    ' program's folder (ApplicationBase), so it runs in an AppDomain whose base is a folder in /tmp.
    <Fact>
    Public Sub GetAccXsCountCountsSalesRows()
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "WcfDataSetTests_" & Guid.NewGuid.ToString("N")) & "/"
        IO.Directory.CreateDirectory(sDir & "Setup")
        IO.Directory.CreateDirectory(sDir & "XsData")
        IO.File.WriteAllText(sDir & "Setup.Ini", "[wcf]" & vbLf & "Dbtype=Sqlite" & vbLf)
        Dim oDomain As AppDomain = AppDomain.CreateDomain("J03", Nothing, New AppDomainSetup With {.ApplicationBase = sDir})
        Try
            Dim oRun As XsCountRun = CType(oDomain.CreateInstanceFromAndUnwrap(GetType(XsCountRun).Assembly.Location, GetType(XsCountRun).FullName), XsCountRun)
            oRun.Run(sDir & "Setup.Ini")
        Finally
            AppDomain.Unload(oDomain)
        End Try
        Dim sChanged As String = sDir & "Setup/DataChanged.Ini"
        Assert.Equal("2", MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sChanged, "Count", "Xs", ""))
        Assert.Equal("True", MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sChanged, "Send", "canSend", ""))
        IO.Directory.Delete(sDir, True)
    End Sub
End Class

Public Class XsCountRun
    Inherits MarshalByRefObject

    Public Sub Run(ByVal sSetupFile As String)
        ' the sales file where AccWcfData (ToServer) looks for it: XsData\XsShared.Mdb
        Dim oDb As New DbFactory.DbFactory(DbFactory.DbFactory.DbType.Sqlite)
        oDb.Path = AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "XsData\"
        oDb.DbName = "XsShared.Mdb"
        oDb.CreateDB()
        oDb.RunSqlIud("create table xs (spno varchar(20), ny varchar(10), ctime varchar(8))")
        oDb.RunSqlIud("insert into xs values ('0001', '2024-05-01', '10:00:00')")
        oDb.RunSqlIud("insert into xs values ('0002', '2024-05-01', '10:05:00')")
        oDb.RunSqlIud("insert into xs values ('CHG_SKY', '2024-05-01', '10:06:00')")
        oDb.Close()

        Dim oAcc As New GetWcfDataSet.AccWcfData(sSetupFile, GetWcfDataSet.AccWcfData.SendMode.ToServer)
        Try
            oAcc.GetAccXsCount()
        Finally
            oAcc.CloseClient()
            oAcc.Dispose()
        End Try
    End Sub
End Class
