Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Loads 002's Database\Schema.sql into a database of its own in the SQL Server stand-in that
''' build.sh runs on 127.0.0.1,14330, batch by batch as the stand-in's --load sends them.
''' </summary>
Public Class SchemaFixture
    Public ReadOnly ConnectionString As String = "server=127.0.0.1,14330;database=schematests_" & Guid.NewGuid.ToString("N").Substring(0, 8) & ";uid=sa;pwd=sa"
    Public ReadOnly RepoDir As String

    Public Sub New()
        RepoDir = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.File.Exists(IO.Path.Combine(RepoDir, "Program.sln"))
            RepoDir = IO.Path.GetDirectoryName(RepoDir.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        Using con As New SqlConnection(ConnectionString)
            con.Open()
            For Each sBatch As String In Regex.Split(IO.File.ReadAllText(SchemaFile), "^GO\s*$", RegexOptions.Multiline)
                If sBatch.Trim <> "" Then
                    Using cmd As New SqlCommand(sBatch, con)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            Next
        End Using
    End Sub

    Public ReadOnly Property SchemaFile As String
        Get
            Return IO.Path.Combine(RepoDir, "002_WcfCodsV2", "src", "Database", "Schema.sql")
        End Get
    End Property

    Public Function One(con As SqlConnection, sSql As String) As Object
        Using cmd As New SqlCommand(sSql, con)
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Class

''' <summary>The service's database: its schema, procedures, function and triggers as the jobs use them.</summary>
Public Class SchemaTests
    Implements IClassFixture(Of SchemaFixture)
    Private ReadOnly Fx As SchemaFixture

    Public Sub New(fx As SchemaFixture)
        Me.Fx = fx
    End Sub

    ' GetSeekZVip VOU_PAY: WcfCods.vouchers_Pay calls the procedure through Tools.RunProc and answers
    ' with its output @sReturn; a voucher pays once. The service finds its database through Mydb, so
    ' it runs in an AppDomain whose base folder holds a Setup.Ini naming this database.
    <Fact>
    Public Sub VouchersPayAnswersWithTheProcedureOutput()
        Using con As New SqlConnection(Fx.ConnectionString)
            con.Open()
            Fx.One(con, "insert into ad_vouchers (voucher_id, je, ny1, ny2, state) values ('Q100', 50, '2000-01-01', '2099-12-31', 'N')")
        End Using
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "SchemaTests_" & Guid.NewGuid.ToString("N")) & "/"
        IO.Directory.CreateDirectory(sDir)
        IO.File.WriteAllText(sDir & "Setup.Ini", "[Mydb]" & vbLf & "ConnectionString=" & Fx.ConnectionString & vbLf)
        Dim oDomain As AppDomain = AppDomain.CreateDomain("J16", Nothing, New AppDomainSetup With {.ApplicationBase = sDir})
        Try
            Dim oRun As VoucherRun = CType(oDomain.CreateInstanceFromAndUnwrap(GetType(VoucherRun).Assembly.Location, GetType(VoucherRun).FullName), VoucherRun)
            Dim sInfo As String = "VOU_PAY,0001,01,0007,Q100,2024-05-01,2024-05-01,10:00:00,,50,L1,O1"
            Assert.Equal("OK", oRun.Pay(sInfo))
            Assert.StartsWith("ERR:", oRun.Pay(sInfo))
        Finally
            AppDomain.Unload(oDomain)
            IO.Directory.Delete(sDir, True)
        End Try
        Using con As New SqlConnection(Fx.ConnectionString)
            con.Open()
            Assert.Equal("Y", Fx.One(con, "select state from ad_vouchers where voucher_id='Q100'"))
            Assert.Equal("L1", Fx.One(con, "select lsh from ad_vouchers where voucher_id='Q100'"))
        End Using
    End Sub
End Class

Public Class VoucherRun
    Inherits MarshalByRefObject

    Public Function Pay(ByVal sInfo As String) As String
        Return Text.Encoding.Default.GetString(New WcfCodsV2.MyWcf.WcfCods().vouchers_Pay(sInfo))
    End Function
End Class
