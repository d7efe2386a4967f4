''' <summary>
''' The SQL builders that every row-holder class hands itself to. A row holder is any object whose
''' public properties are InfoBase columns and that has a TableName function.
''' </summary>
Public Module SharedTools

    ''' <summary>The column of oInfo whose property name is sName, ignoring case; Nothing if none.</summary>
    Private Function GetInfo(ByVal oInfo As Object, ByVal sName As String) As InfoBase
        For Each p As System.Reflection.PropertyInfo In oInfo.GetType.GetProperties()
            If UCase(p.Name) = UCase(Trim(sName)) Then Return TryCast(p.GetValue(oInfo, Nothing), InfoBase)
        Next
        Return Nothing
    End Function

    Private Function InList(ByVal sList As String, ByVal sName As String) As Boolean
        If sList Is Nothing Then Return False
        For Each s As String In sList.Split(","c)
            If UCase(Trim(s)) = UCase(sName) Then Return True
        Next
        Return False
    End Function

    ''' <summary>The key condition, without Where: "ny='A7' and onlyid='X1'".</summary>
    Public Function MakeOnlyidString(ByVal oInfo As Object, ByVal sKeyList As String) As String
        Dim aWhere As New List(Of String)
        For Each sName As String In sKeyList.Split(","c)
            Dim oItem As InfoBase = GetInfo(oInfo, sName)
            If Not oItem Is Nothing Then aWhere.Add(oItem.fieldName & "=" & oItem.toSqlString)
        Next
        Return String.Join(" and ", aWhere)
    End Function

    ''' <summary>
    ''' Insert into the table every column but those in sNoInsert. Where sOnlyId is given, the
    ''' columns named in sOnlyidList take it as their value.
    ''' </summary>
    Public Function MakeDbInsert(ByVal oInfo As Object, ByVal sOnlyId As String, ByVal sOnlyidList As String, ByVal sNoInsert As String) As String
        Dim aNames As New List(Of String), aValues As New List(Of String)
        For Each p As System.Reflection.PropertyInfo In oInfo.GetType.GetProperties()
            Dim oItem As InfoBase = TryCast(p.GetValue(oInfo, Nothing), InfoBase)
            If oItem Is Nothing OrElse InList(sNoInsert, oItem.fieldName) Then Continue For
            aNames.Add(oItem.fieldName)
            If Not sOnlyId Is Nothing AndAlso InList(sOnlyidList, oItem.fieldName) Then
                aValues.Add("'" & sOnlyId.Replace("'", "''") & "'")
            Else
                aValues.Add(oItem.toSqlString)
            End If
        Next
        Return "Insert into " & Trim(oInfo.TableName) & " (" & String.Join(",", aNames) & ") values (" & String.Join(",", aValues) & ")"
    End Function

    ''' <summary>
    ''' Update the table. sUpdateString, when given, is the set list; otherwise every column but those
    ''' in sNoUpDate is set. sWhere, when given, is the condition; otherwise it is made from
    ''' sWhereFieldList, a key list or a condition already made.
    ''' </summary>
    Public Function MakeDbUpdate(ByVal oInfo As Object, ByVal sUpdateString As String, ByVal sWhereFieldList As String, ByVal sNoUpDate As String, ByVal sWhere As String) As String
        If sUpdateString Is Nothing Then
            Dim aSet As New List(Of String)
            For Each p As System.Reflection.PropertyInfo In oInfo.GetType.GetProperties()
                Dim oItem As InfoBase = TryCast(p.GetValue(oInfo, Nothing), InfoBase)
                If oItem Is Nothing OrElse InList(sNoUpDate, oItem.fieldName) Then Continue For
                aSet.Add(oItem.fieldName & "=" & oItem.toSqlString)
            Next
            sUpdateString = String.Join(",", aSet)
        End If
        If sWhere Is Nothing AndAlso sWhereFieldList <> "" Then
            sWhere = If(sWhereFieldList.Contains("="), sWhereFieldList, MakeOnlyidString(oInfo, sWhereFieldList))
        End If
        Return "Update " & Trim(oInfo.TableName) & " set " & sUpdateString & If(sWhere <> "", " Where " & sWhere, "")
    End Function

    ''' <summary>" Where f1='v1' and f2='v2'" from two comma lists; "" when there is no field.</summary>
    Public Function GetSelectWhere(ByVal sFieldList As String, ByVal sValueList As String) As String
        If sFieldList = "" Then Return ""
        Dim aFields() As String = sFieldList.Split(","c)
        Dim aValues() As String = If(sValueList, "").Split(","c)
        Dim aWhere As New List(Of String)
        For i As Integer = 0 To aFields.Length - 1
            aWhere.Add(Trim(aFields(i)) & "='" & If(i < aValues.Length, aValues(i), "").Replace("'", "''") & "'")
        Next
        Return " Where " & String.Join(" and ", aWhere)
    End Function

    ''' <summary>A column value as a DataRow takes it: Nothing becomes DBNull.</summary>
    Public Function ReturnValue(ByVal value As Object) As Object
        If value Is Nothing Then Return DBNull.Value
        Return value
    End Function
End Module

''' <summary>How a column's decimals are treated; NoChange keeps them as given.</summary>
Public Enum EnThInfo As Short
    NoChange = 0
End Enum
