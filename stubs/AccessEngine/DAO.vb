' Stand-in for DAO (Microsoft DAO 3.6 Object Library, COM): DBEngine.OpenDatabase, Database.OpenRecordset,
' and a Recordset that adds rows (AddNew, Fields(name).Value, Update) to a table of the SQLite file of the
' Jet stand-in (AccessEngine.Jet).
Imports System.Data.SQLite
Imports AccessEngine

Namespace DAO
    Public Class DBEngine
        Public Function OpenDatabase(Name As String) As Database
            Return New Database With {.Db = Jet.Open(Name)}
        End Function
    End Class

    Public Class DBEngineClass
        Inherits DBEngine
    End Class

    Public Class Database
        Friend Db As SQLiteConnection

        Public Function OpenRecordset(Name As String) As Recordset
            Return New Recordset(Db, Name)
        End Function

        Public Sub Close()
            Db.Dispose()
        End Sub
    End Class

    Public Class Recordset
        Private ReadOnly db As SQLiteConnection
        Private ReadOnly table As String
        Private ReadOnly flds As New Dictionary(Of String, Field)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(db As SQLiteConnection, table As String)
            Me.db = db
            Me.table = table
            For Each r As DataRow In Jet.Query(db, "select name from pragma_table_info(@p0)", table).Rows
                flds(r(0)) = New Field With {.Name = r(0)}
            Next
            If flds.Count = 0 Then Throw New ArgumentException("The Microsoft Jet database engine cannot find the input table '" & table & "'.")
        End Sub

        Public ReadOnly Property Fields(Index As Object) As Field
            Get
                Return flds(CStr(Index))
            End Get
        End Property

        Public Sub AddNew()
            For Each f In flds.Values
                f.Value = DBNull.Value
            Next
        End Sub

        ''' <summary>Saves the row begun by AddNew.</summary>
        Public Sub Update(Optional UpdateType As Integer = 1, Optional Force As Boolean = False)
            ' Always inserts every field as a new row and ignores UpdateType and Force; DAO raises
            ' an error when Update comes without AddNew or Edit first.
            Dim f = flds.Values.ToList()
            Jet.Exec(db, "insert into [" & table & "] ([" & String.Join("],[", f.Select(Function(x) x.Name)) & "]) values (" &
                     String.Join(",", f.Select(Function(x, i) "@p" & i)) & ")", f.Select(Function(x) x.Value).ToArray())
        End Sub

        Public Sub Close()
        End Sub
    End Class

    Public Class Field
        Public Property Name As String
        Public Property Value As Object
    End Class
End Namespace
