' Stand-in for ADOX (Microsoft ADO Ext. for DDL and Security, COM): Catalog, Tables, Table, Columns, Column,
' Indexes and Index, as DDL on the SQLite file of the Jet stand-in (AccessEngine.Jet). Text columns compare
' without case, as Jet's do; a primary key is a unique index marked in its CREATE INDEX text.
Imports System.Data.SQLite
Imports AccessEngine

Namespace ADOX
    Public Enum DataTypeEnum
        adNumeric = 131
        adVarWChar = 202
    End Enum

    Public Enum ColumnAttributesEnum
        adColFixed = 1
        adColNullable = 2
    End Enum

    Public Class Catalog
        ''' <summary>An ADODB.Connection (the stand-in's), as callers assign it.</summary>
        Public Property ActiveConnection As Object

        ''' <summary>
        ''' Only creates the file: ADOX's Create also opens a connection to the new database, sets
        ''' ActiveConnection to it and returns it, while here ActiveConnection stays as it was.
        ''' </summary>
        Public Sub Create(ConnectString As String)
            Jet.Create(ConnectString)
        End Sub

        Public ReadOnly Property Tables As Tables
            Get
                Return New Tables(CType(ActiveConnection, ADODB.Connection).Db)
            End Get
        End Property
    End Class

    Public Class Tables
        Implements IEnumerable
        Private ReadOnly db As SQLiteConnection
        Private ReadOnly list As New List(Of Table)

        Friend Sub New(db As SQLiteConnection)
            Me.db = db
            ' Only user tables are listed, read afresh on each call; real ADOX Tables also holds
            ' views and system tables.
            For Each r As DataRow In Jet.Query(db, "select name from sqlite_master where type='table' and name not like 'sqlite%' order by name").Rows
                list.Add(New Table With {.Name = r(0), .Db = db})
            Next
        End Sub

        Public Sub Append(Item As Object)
            Dim t As Table = Item
            Jet.Exec(db, "create table [" & t.Name & "] (" & String.Join(", ", t.Columns.Cast(Of Column)().Select(Function(c) c.Sql)) & ")")
            t.Db = db
            list.Add(t)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator()
        End Function
    End Class

    Public Class Table
        Public Property Name As String
        ''' <summary>Set once the table is in the database; until then Columns and Indexes only collect.</summary>
        Friend Db As SQLiteConnection
        Private _columns As Columns
        Private _indexes As Indexes

        Public ReadOnly Property Columns As Columns
            Get
                If _columns Is Nothing Then _columns = New Columns(Me)
                Return _columns
            End Get
        End Property

        Public ReadOnly Property Indexes As Indexes
            Get
                If _indexes Is Nothing Then _indexes = New Indexes(Me)
                Return _indexes
            End Get
        End Property
    End Class

    Public Class Column
        Public Property Name As String
        Public Property Type As DataTypeEnum = DataTypeEnum.adVarWChar
        Public Property DefinedSize As Integer
        Public Property Attributes As ColumnAttributesEnum = ColumnAttributesEnum.adColFixed
        Public Property Precision As Integer
        Public Property NumericScale As Byte

        ''' <summary>
        ''' Every type other than adNumeric becomes a case-blind varchar and Attributes is never
        ''' read, where real ADOX makes the type given and honours adColNullable.
        ''' </summary>
        Friend ReadOnly Property Sql As String
            Get
                If Type = DataTypeEnum.adNumeric Then Return "[" & Name & "] decimal(" & If(Precision > 0, Precision, 18) & "," & NumericScale & ")"
                Return "[" & Name & "] varchar(" & If(DefinedSize > 0, DefinedSize, 255) & ") collate nocase"
            End Get
        End Property
    End Class

    ''' <summary>The columns of a table (Append and Delete change the table in the database) or of an index.</summary>
    Public Class Columns
        Implements IEnumerable
        Private ReadOnly tbl As Table
        Private ReadOnly list As New List(Of Column)

        Friend Sub New(tbl As Table)
            Me.tbl = tbl
            If tbl?.Db Is Nothing Then Return
            ' Columns of a table already in the database come back with their name only; Type and
            ' DefinedSize keep their defaults instead of the stored ones ADOX reports.
            For Each r As DataRow In Jet.Query(tbl.Db, "select name from pragma_table_info(@p0)", tbl.Name).Rows
                list.Add(New Column With {.Name = r(0)})
            Next
        End Sub

        ''' <summary>Item is a Column, or a column name with its type and size.</summary>
        Public Sub Append(Item As Object, Optional Type As DataTypeEnum = DataTypeEnum.adVarWChar, Optional DefinedSize As Integer = 0)
            Dim c As Column = TryCast(Item, Column)
            If c Is Nothing Then c = New Column With {.Name = Item, .Type = Type, .DefinedSize = DefinedSize}
            If tbl?.Db IsNot Nothing Then Jet.Exec(tbl.Db, "alter table [" & tbl.Name & "] add column " & c.Sql)
            list.Add(c)
        End Sub

        Public Sub Delete(Item As Object)
            If tbl?.Db IsNot Nothing Then Jet.Exec(tbl.Db, "alter table [" & tbl.Name & "] drop column [" & Item & "]")
            list.RemoveAll(Function(c) String.Equals(c.Name, CStr(Item), StringComparison.OrdinalIgnoreCase))
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator()
        End Function
    End Class

    Public Class Index
        Public Property Name As String
        Public Property PrimaryKey As Boolean
        Public Property Unique As Boolean
        Public ReadOnly Property Columns As New Columns(Nothing)
    End Class

    Public Class Indexes
        Implements IEnumerable
        Private ReadOnly tbl As Table
        Private ReadOnly list As New List(Of Index)

        Friend Sub New(tbl As Table)
            Me.tbl = tbl
            If tbl.Db Is Nothing Then Return
            For Each i In Jet.Indexes(tbl.Db, tbl.Name)
                Dim x As New Index With {.Name = i.Name, .PrimaryKey = i.Primary, .Unique = i.Unique}
                i.Columns.ForEach(Sub(c) x.Columns.Append(c))
                list.Add(x)
            Next
        End Sub

        Public Sub Append(Item As Object)
            Dim x As Index = Item
            If tbl.Db IsNot Nothing Then
                Jet.Exec(tbl.Db, "create " & If(x.Unique OrElse x.PrimaryKey, "unique ", "") & "index [" & x.Name & "] on [" & tbl.Name & "] (" &
                         If(x.PrimaryKey, Jet.PkMark, "") & String.Join(",", x.Columns.Cast(Of Column)().Select(Function(c) "[" & c.Name & "]")) & ")")
            End If
            list.Add(x)
        End Sub

        Public Sub Delete(Item As Object)
            If tbl.Db IsNot Nothing Then Jet.Exec(tbl.Db, "drop index [" & Item & "]")
            list.RemoveAll(Function(x) String.Equals(x.Name, CStr(Item), StringComparison.OrdinalIgnoreCase))
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator()
        End Function
    End Class
End Namespace
