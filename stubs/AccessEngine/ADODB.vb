' Stand-in for ADODB (Microsoft ActiveX Data Objects, COM): the Connection that feeds ADOX catalogs,
' opened on the SQLite file of the Jet stand-in (AccessEngine.Jet).
Imports System.Data.SQLite

Namespace ADODB
    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Class Connection
        Friend Db As SQLiteConnection

        Public Sub Open(Optional ConnectionString As String = "", Optional UserID As String = "", Optional Password As String = "", Optional Options As Integer = -1)
            Db = AccessEngine.Jet.Open(ConnectionString)
        End Sub

        Public ReadOnly Property State As Integer
            Get
                Return If(Db IsNot Nothing AndAlso Db.State = ConnectionState.Open, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property

        Public Sub Close()
            If Db IsNot Nothing Then Db.Dispose()
            Db = Nothing
        End Sub
    End Class
End Namespace
