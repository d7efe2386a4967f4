' Stand-in for JRO (Microsoft Jet and Replication Objects, COM): CompactDatabase copies the SQLite file of the
' Jet stand-in (AccessEngine.Jet) into a new, compacted file.
Namespace JRO
    Public Class JetEngineClass
        Public Sub CompactDatabase(SourceConnection As String, Destconnection As String)
            Using db = AccessEngine.Jet.Open(SourceConnection)
                AccessEngine.Jet.Exec(db, "vacuum into @p0", AccessEngine.Jet.FileOf(Destconnection))
            End Using
        End Sub
    End Class
End Namespace
