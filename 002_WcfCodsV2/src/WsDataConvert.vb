Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Data

''' <summary>
''' Writes a DataRow as one JSON object that has a property for each column of the row's table, in
''' column order. For example, columns Id and Name give {"Id":…,"Name":…}.
''' </summary>
Public Class DataRowConverter
    Inherits JsonConverter
 
    Public Overrides Function CanConvert(ByVal valueType As Type) As Boolean
        Return GetType(DataRow).IsAssignableFrom(valueType)
    End Function

    ''' <summary>
    ''' Always throws, so these converters only write. Deserializing with a serializer that has them
    ''' registered fails for DataRow, DataTable and DataSet targets.
    ''' </summary>
    Public Overrides Function ReadJson(ByVal reader As JsonReader, ByVal objectType As Type, ByVal existingValue As Object, ByVal serializer As JsonSerializer) As Object
        'Do not implement this method
        Throw New NotImplementedException()
    End Function

    Public Overrides Sub WriteJson(ByVal writer As JsonWriter, ByVal value As Object, ByVal serializer As JsonSerializer)
        ' The implicit cast assumes the serializer only routes DataRow values here, which
        ' CanConvert enforces.
        Dim row As DataRow = value

        writer.WriteStartObject()

        For Each column As DataColumn In row.Table.Columns
            If column.GetType() Is GetType(DataTable) Then
                Dim tableCon As DataTableConverter = New DataTableConverter()
                tableCon.WriteJson(writer, column, serializer)
            End If

            writer.WritePropertyName(column.ColumnName)
            ' Each cell value goes back through the caller's serializer, so its settings and
            ' registered converters decide how the value is written.
            serializer.Serialize(writer, row(column))

        Next

        writer.WriteEndObject()
    End Sub
End Class

''' <summary>
''' Writes a DataTable as {"Rows":[…]}, with each element being one row object from
''' DataRowConverter. Column types and the table name are not written.
''' </summary>
Public Class DataTableConverter
    Inherits JsonConverter

    Public Overrides Function CanConvert(ByVal valueType As Type) As Boolean
        Return GetType(DataTable).IsAssignableFrom(valueType)
    End Function

    Public Overrides Function ReadJson(ByVal reader As JsonReader, ByVal objectType As Type, ByVal existingValue As Object, ByVal serializer As JsonSerializer) As Object
        'Do not implement this method
        Throw New NotImplementedException()
    End Function

    Public Overrides Sub WriteJson(ByVal writer As JsonWriter, ByVal value As Object, ByVal serializer As JsonSerializer)
        Dim table As DataTable = value
        ' One row converter is reused for the whole table because it keeps no state between calls.
        Dim rowCon As DataRowConverter = New DataRowConverter()
        writer.WriteStartObject()
        writer.WritePropertyName("Rows")
        writer.WriteStartArray()
        ' A table with no rows still produces {"Rows":[]}.
        For Each row As DataRow In table.Rows
            rowCon.WriteJson(writer, row, serializer)
        Next
        writer.WriteEndArray()
        writer.WriteEndObject()

    End Sub
End Class

''' <summary>
''' Writes a DataSet as {"Tables":[…]}. Table names are not emitted, so a reader can tell the tables
''' apart only by their position.
''' </summary>
Public Class DataSetConverter
    Inherits JsonConverter

    Public Overrides Function CanConvert(ByVal valueType As Type) As Boolean
        Return GetType(DataSet).IsAssignableFrom(valueType)
    End Function

    Public Overrides Function ReadJson(ByVal reader As JsonReader, ByVal objectType As Type, ByVal existingValue As Object, ByVal serializer As JsonSerializer) As Object
        'Do not implement this method
        Throw New NotImplementedException()
    End Function

    Public Overrides Sub WriteJson(ByVal writer As JsonWriter, ByVal value As Object, ByVal serializer As JsonSerializer)
        Dim ds As DataSet = value
        Dim tableCon As DataTableConverter = New DataTableConverter
        writer.WriteStartObject()
        writer.WritePropertyName("Tables")
        writer.WriteStartArray()

        ' For example, a set with two tables, the second one empty, gives
        ' {"Tables":[{"Rows":[…]},{"Rows":[]}]}.
        For Each tb As DataTable In ds.Tables
            tableCon.WriteJson(writer, tb, serializer)
        Next

        writer.WriteEndArray()
        writer.WriteEndObject()

    End Sub
End Class
