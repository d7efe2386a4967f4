' Receives compressed sales files uploaded to the service and either stores them in a shared
' folder tree or loads their contents into the database, with file logging and path helpers around
' that. SendXs reads the shared and backup roots from Setup.Ini and dispatches on mode.
' SendXsToLanEnd unzips each upload into a folder derived from its name, keeps a backup copy, then
' reports and deletes Y_*.Ini files. SendXsToDb unzips each upload to a temporary file for
' SaveXsToDb, which reads four INI sections through the Get...FromFile readers, parses each entry
' with SetValueFromString and runs a check-and-insert per record on one connection.
' GetPathFromName and IsInFolder keep derived paths under their root folders, and failures are
' logged through WriteFile rather than thrown to the caller.
Imports System.IO
Imports System.Text

Imports GetWcfDataSet

Namespace MyWcf
Partial Public Class WcfCods
    Implements WcfClientClass.IService1
    Implements IDisposable


    ''' <summary>
    ''' Filters rows whose id column equals sId, then returns the value column of the first such row
    ''' whose Key matches sKey ignoring case; a null table, no matching rows or no key match all
    ''' give sDefault.
    ''' </summary>
    Private Function GetParaFromTable(dTab As DataTable, sId As String, sKey As String, sDefault As String) As String
        If dTab Is Nothing Then
            Return sDefault
        End If
        ' sId is wrapped in single quotes inside the filter expression, so the id column is
        ' compared as a string.
        Dim dRows() As DataRow = dTab.Select("id='" & sId & "'")
        If dRows Is Nothing Then
            Return sDefault
        End If
        If dRows.Length <= 0 Then
            Return sDefault
        End If

        For Each drow As DataRow In dRows
            If UCase(drow("Key")) = UCase(sKey) Then
                Return drow("value")
            End If
        Next
        Return sDefault
    End Function


    ''' <summary>
    ''' Looks up a table by name ignoring case; the first match in dSet.Tables wins, and Nothing
    ''' means no table has that name.
    ''' </summary>
    Private Function FindDataTable(sName As String, dSet As DataSet) As DataTable
        For Each oT As DataTable In dSet.Tables
            If UCase(oT.TableName) = UCase(sName) Then
                Return oT
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Appends one timestamped line to a per-day log rooted at ApplicationBase plus Log_ and the
    ''' tag, e.g. tag X gives Log_X\yyyyMMdd\yyyyMMdd.Log; every exception, including a failed
    ''' directory create or open, is swallowed so logging cannot break the caller.
    ''' </summary>
    Private Sub WriteFile_user(sF_Tag As String, sString As String, Optional sMode As String = "APP")

        Dim sSaveFileName As String = ""
        Dim swriter As StreamWriter = Nothing

        Dim sLogPath As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Log_" & sF_Tag
        Try
            sSaveFileName = sLogPath & "\" & Format(Date.Now, "yyyyMMdd") & "\" &
                    Format(Date.Now, "yyyyMMdd") & ".Log"
            ' Runs before the write so a log that grew too large in earlier calls is renamed away,
            ' and the writer below then starts a fresh file under the same daily name.
            checkFileSize(sSaveFileName)

            If Not Directory.Exists(sLogPath & "\" & Format(Date.Now, "yyyyMMdd")) Then
                Directory.CreateDirectory(sLogPath & "\" & Format(Date.Now, "yyyyMMdd"))
            End If
            ' True opens in append mode, with the system's default encoding.
            swriter = New StreamWriter(sSaveFileName, True, Encoding.Default)
            swriter.WriteLine(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & "    " & sString)
        Catch ex As Exception

        Finally
            If Not swriter Is Nothing Then
                swriter.Close()
                swriter.Dispose()
                swriter = Nothing
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Same daily layout as WriteFile but rooted at ApplicationBase plus sBz plus Log, so an empty
    ''' sBz writes into the same folder as WriteFile; lines here carry no timestamp.
    ''' </summary>
    Private Sub WriteFile_Bz(sString As String, Optional sBz As String = "", Optional sMode As String = "APP")

        Dim sSaveFileName As String = ""
        Dim swriter As StreamWriter = Nothing

        Dim sLogPath As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase + sBz + "Log"
        Try
            sSaveFileName = sLogPath & "\" & Format(Date.Now, "yyyyMMdd") & "\" &
                    Format(Date.Now, "yyyyMMdd") & ".Log"
            checkFileSize(sSaveFileName)

            If Not Directory.Exists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase + sBz + "Log\" & Format(Date.Now, "yyyyMMdd")) Then
                Directory.CreateDirectory(AppDomain.CurrentDomain.SetupInformation.ApplicationBase + sBz + "Log\" & Format(Date.Now, "yyyyMMdd"))
            End If

            ' APP appends; any other mode truncates the day's file and writes a header line naming
            ' the mode before the text.
            If sMode = "APP" Then
                swriter = New StreamWriter(sSaveFileName, True, Encoding.Default)
            Else
                swriter = New StreamWriter(sSaveFileName, False, Encoding.Default)
                swriter.WriteLine("重写:wcfsendandAcc:" & sMode)
            End If
            swriter.WriteLine(sString)
        Catch ex As Exception

        Finally
            If Not swriter Is Nothing Then
                swriter.Close()
                swriter.Dispose()
                swriter = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' General service log at ApplicationBase\Log\yyyyMMdd\yyyyMMdd.Log, appended by default and
    ''' overwritten with a mode header otherwise; every error path in this class reports through it,
    ''' and its own failures are swallowed.
    ''' </summary>
    Private Sub WriteFile(sString As String, Optional sMode As String = "APP")

        Dim sSaveFileName As String = ""
        Dim swriter As StreamWriter = Nothing

        Dim sLogPath As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Log"
        Try
            sSaveFileName = sLogPath & "\" & Format(Date.Now, "yyyyMMdd") & "\" &
                    Format(Date.Now, "yyyyMMdd") & ".Log"
            checkFileSize(sSaveFileName)

            If Not Directory.Exists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Log\" & Format(Date.Now, "yyyyMMdd")) Then
                Directory.CreateDirectory(AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Log\" & Format(Date.Now, "yyyyMMdd"))
            End If
            If sMode = "APP" Then
                swriter = New StreamWriter(sSaveFileName, True, Encoding.Default)
            Else
                swriter = New StreamWriter(sSaveFileName, False, Encoding.Default)
                swriter.WriteLine("重写:wcfsendandAcc:" & sMode)
            End If
            swriter.WriteLine(sString)

        Catch ex As Exception

        Finally
            If Not swriter Is Nothing Then
                swriter.Close()
                swriter.Dispose()
                swriter = Nothing
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Rolls a log over once it reaches 1536000 bytes (1500 × 1024); a missing file returns early
    ''' and is left for the caller to create.
    ''' </summary>
    Private Sub checkFileSize(sFile As String)

        If Not My.Computer.FileSystem.FileExists(sFile) Then
            Exit Sub
        End If
        Dim seurl As FileInfo
        seurl = New FileInfo(sFile)
        Dim sExists As Boolean = seurl.Exists
        If seurl.Exists = False Then
            Exit Sub
        End If
        Dim sSize As Long = seurl.Length

        ' RenameFile takes only the new name, so the old log stays in its day folder, e.g. a
        ' 1,600,000-byte file checked at 14:05:09 becomes yyyyMMdd_140509.log beside it; a failed
        ' rename, such as a second rollover within the same second meeting an existing name, is
        ' ignored and the file keeps growing.
        Dim sNewfile As String = Format(Date.Now, "yyyyMMdd_HHmmss") & ".log"
        If sSize >= 1536000 Then
            Try
                My.Computer.FileSystem.RenameFile(sFile, sNewfile)
                seurl = Nothing
            Catch ex As Exception
                seurl = Nothing
            End Try
        End If
    End Sub

    '发送区域销售资料到数据库
    Function SendXs(WcfMode As String, nRetNum As Short, oXsByte As List(Of WcfClientClass.XsBytes), sXsSharedPath As String, sXsBackPath As String) As WcfClientClass.SendXsReturn() Implements WcfClientClass.IService1.SendXs
        ' Folder roots come from the File section of Setup.Ini beside the application, not from
        ' the sXsSharedPath and sXsBackPath arguments. Mode is compared ignoring case: LOCAL
        ' stores files through SendXsToLanEnd, LANEND loads them into the database through
        ' SendXsToDb, and any other mode returns Nothing.
        Dim sReturn As WcfClientClass.SendXsReturn() = Nothing

        Dim sIniFile As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\Setup.Ini"
        Dim sXsSharedPatha As String = ""
        Dim sXsBackPatha As String = ""
        ' When the keys are absent the defaults begin with @Path/, a placeholder the Send routines
        ' pass to ReplaceExp for substitution with ApplicationBase.
        sXsSharedPatha = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sIniFile, "File", "XsSharedPath", "@Path/XsShared")
        sXsBackPatha = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sIniFile, "File", "XsBackPath", "@Path/XsBackPath")

        If UCase(WcfMode) = "LOCAL" Then


            sReturn = SendXsToLanEnd(nRetNum, oXsByte, sXsSharedPatha, sXsBackPatha)

        End If

        If UCase(WcfMode) = "LANEND" Then
            sReturn = SendXsToDb(nRetNum, oXsByte, sXsSharedPatha, sXsBackPatha)

        End If

        Return sReturn

    End Function

    Private Function ReplPath(sFile As String, Optional dReplSystemPatha As Boolean = True) As String
        ReplPath = sFile
        If dReplSystemPatha Then
            ReplPath = ReplaceExp(ReplPath, "@path/", AppDomain.CurrentDomain.SetupInformation.ApplicationBase)
        End If
    End Function


    ''' <summary>
    ''' For each upload: derive and create its folders, unzip, write a uniquely named temp file into
    ''' the shared folder, load it with SaveXsToDb and delete it again. Only uploads whose load
    ''' returns Y appear in the result, so a file that failed any step, including a Nothing unzip
    ''' result, is simply absent; each item's exception is logged and the loop continues.
    ''' </summary>
    Private Function SendXsToDb(nRetNum As Short, oXsByte As List(Of WcfClientClass.XsBytes), sXsSharedPath As String, sXsBackPath As String) As WcfClientClass.SendXsReturn()
        Dim oRet As New List(Of WcfClientClass.SendXsReturn)
        Dim bXs As Byte() = Nothing
        Dim s10 As WcfClientClass.SendXsReturn = Nothing
        Dim sMySharedPath As String = ReplaceExp(sXsSharedPath, "@path/", AppDomain.CurrentDomain.SetupInformation.ApplicationBase)
        Dim sMyBackPath As String = ReplaceExp(sXsBackPath, "@path/", AppDomain.CurrentDomain.SetupInformation.ApplicationBase)
        Dim sMySharedPatha As String = ""
        Dim sMyBackPatha As String = ""
        Dim sXsffFile As String = ""
        Dim sXsItemsFile As String = ""
        Dim sReturnA As String = "N"
        For Each oByte As WcfClientClass.XsBytes In oXsByte

            Try
                sMySharedPatha = GetPathFromName(sMySharedPath, oByte.FileName, "SHARED", True, True)
                sMyBackPatha = GetPathFromName(sMyBackPath, oByte.FileName, "BACK", True, True)
                ' GetPathFromName returns an empty string for a malformed or escaping name;
                ' throwing here sends this item to the catch below.
                If sMySharedPatha = "" Then
                    Throw New IOException("文件名：" & oByte.FileName & "错误！！")
                End If
                bXs = UnZipBytes(oByte.Bytes)   '解压
                If Not bXs Is Nothing Then

                    '写文件
                    Dim gx As Guid = Guid.NewGuid()
                    ' A fresh GUID name keeps repeated or concurrent uploads of the same file name
                    ' from colliding in the shared folder.
                    sXsItemsFile = gx.ToString
                    File.WriteAllBytes(sMySharedPatha & "\" & sXsItemsFile, bXs)


                    sReturnA = "N"
                    sReturnA = SaveXsToDb(sMySharedPatha & "\" & sXsItemsFile)   '写销售资料文件到数据库
                    ' The temp file is removed whether the load gave Y or N, so no loaded copies
                    ' are left in the shared folder.
                    If My.Computer.FileSystem.FileExists(sMySharedPatha & "\" & sXsItemsFile) Then
                        My.Computer.FileSystem.DeleteFile(sMySharedPatha & "\" & sXsItemsFile)
                    End If

                    ' Entries added here always carry State Y; N results are not reported.
                    If sReturnA = "Y" Then
                        s10 = New WcfClientClass.SendXsReturn
                        s10.FileName = oByte.FileName
                        s10.State = sReturnA
                        oRet.Add(s10)
                    End If
                End If

            Catch ex As Exception
                WriteFile("当在写销售文件->" & oByte.FileName & "时出错!")
                WriteFile("SendXsToDb" & ex.ToString())
            End Try

        Next

        Return oRet.ToArray
    End Function


    ''' <summary>
    ''' Returns Y only when all four sections were read and every check-and-insert finished without
    ''' an exception; otherwise N.
    ''' </summary>
    Private Function SaveXsToDb(sFile As String) As String

        Dim tDbHelper As DbHelper = New DbHelper
        Dim tDb As Mydb = New Mydb
        Dim XsInfoItems As List(Of TableInfo.XsInfo) = Nothing
        Dim XsfkInfoItems As List(Of TableInfo.XsfkInfo) = Nothing
        Dim XsStatusInfoItems As List(Of TableInfo.XsStateInfo) = Nothing
        Dim XjInfoItems As List(Of TableInfo.XsInfo) = Nothing
        Dim IsWriteSucc As String
        Dim sCheckString As String = ""
        Dim sInsertString As String = ""
        ' All four sections are read before the connection opens. A reader that fails part way
        ' gives "N".
        Try
            XsInfoItems = GetxsItemsFromFile(sFile)
            XsfkInfoItems = GetxsFkItemsFromFile(sFile)
            XsStatusInfoItems = GetxsStateItemsFromFile(sFile)
            XjInfoItems = GetXjzkItemsFromFile(sFile)

        Catch ex As Exception
            IsWriteSucc = "N"
            Return IsWriteSucc
        End Try

        Try
            ' An open failure is logged, the connection closed and disposed, and N returned before
            ' any record is touched.
            tDb.OpenDBConnection()
        Catch ex As Exception
            WriteFile("数据库打开失败!!" & ex.ToString())
            If Not tDb Is Nothing Then
                tDb.CloseDBConnection()
                tDb.Dispose()
            End If
            If Not tDbHelper Is Nothing Then
                tDbHelper = Nothing
            End If
            IsWriteSucc = "N"
            Return IsWriteSucc
        End Try

        Try

            ' Sections run in a fixed order on the one connection: Xsitems, then XjZkItems, then
            ' XsfkItems, then XsStateItems. Each record supplies its own check query and insert
            ' statement to CheckAndRun.
            For Each Xsm As TableInfo.XsInfo In XsInfoItems
                sCheckString = Xsm.CheckString()
                sInsertString = Xsm.InsertString("onlyid", "")
                tDbHelper.CheckAndRun(sCheckString, "", sInsertString, tDb.Connection)
            Next
            For Each Xsm As TableInfo.XsInfo In XjInfoItems
                sCheckString = Xsm.CheckString()
                sInsertString = Xsm.InsertString("onlyid", "")
                tDbHelper.CheckAndRun(sCheckString, "", sInsertString, tDb.Connection)
            Next
            For Each Xsfkm As TableInfo.XsfkInfo In XsfkInfoItems
                sCheckString = Xsfkm.CheckString()
                sInsertString = Xsfkm.InsertString("onlyid", "")
                tDbHelper.CheckAndRun(sCheckString, "", sInsertString, tDb.Connection)
            Next
            For Each Xssm As TableInfo.XsStateInfo In XsStatusInfoItems
                sCheckString = Xssm.CheckString()
                sInsertString = Xssm.InsertString("onlyid", "")
                tDbHelper.CheckAndRun(sCheckString, "", sInsertString, tDb.Connection)
            Next
            IsWriteSucc = "Y"

        Catch ex As Exception
            ' No transaction wraps these loops, so rows written before the failing record stay in
            ' the database, as the log text warns; the Finally block still runs after this Return.
            WriteFile("写数据到数据库是出错!!可能有部分数据未写成功!" & ex.ToString())
            IsWriteSucc = "N"
            Return IsWriteSucc
        Finally
            ' Releases the lists and closes and disposes the connection on success and failure
            ' alike.
            If Not XsInfoItems Is Nothing Then
                XsInfoItems.Clear()

                XsInfoItems = Nothing
            End If
            If Not XsfkInfoItems Is Nothing Then
                XsfkInfoItems.Clear()

                XsfkInfoItems = Nothing
            End If
            If Not XsStatusInfoItems Is Nothing Then
                XsStatusInfoItems.Clear()

                XsStatusInfoItems = Nothing
            End If
            If Not tDb Is Nothing Then
                tDb.CloseDBConnection()
                tDb.Dispose()
            End If
            If Not tDbHelper Is Nothing Then
                tDbHelper = Nothing
            End If
        End Try
        Return IsWriteSucc
    End Function
    ''' <summary>
    ''' Reads every key of the Xsitems section by index; each value is a comma-separated list of
    ''' name=value pairs copied into a new XsInfo. A section with no keys yields an empty list, and
    ''' errors are logged and rethrown so SaveXsToDb returns N.
    ''' </summary>
    Private Function GetxsItemsFromFile(sFile As String) As List(Of TableInfo.XsInfo)
        Dim XsItems As New List(Of TableInfo.XsInfo)
        Dim nItems As Integer = 0
        Dim sKeyName As String = ""
        Dim sKeyValues As String = ""
        Dim xxfm As TableInfo.XsInfo = Nothing

        Try
            nItems = MicrocodeShared.MicrocodeStrIoClass.Ini.NumKeys(sFile, "Xsitems")

            For i As Integer = 0 To nItems - 1
                sKeyName = MicrocodeShared.MicrocodeStrIoClass.Ini.GetKey(sFile, "Xsitems", i)
                sKeyValues = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "Xsitems", sKeyName, "")
                xxfm = New TableInfo.XsInfo
                SetValueFromString(sKeyValues, xxfm)
                XsItems.Add(xxfm)
            Next
            Return XsItems
        Catch ex As Exception
            WriteFile("GetXsItemsFromFile" & ex.Message)
            ' Throw without an argument keeps the original stack trace for the caller.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same reader for the XjZkItems section; its records are also XsInfo and go through the same
    ''' insert path as the Xsitems records.
    ''' </summary>
    Private Function GetXjzkItemsFromFile(sFile As String) As List(Of TableInfo.XsInfo)
        Dim XsItems As New List(Of TableInfo.XsInfo)
        Dim nItems As Integer = 0
        Dim sKeyName As String = ""
        Dim sKeyValues As String = ""
        Dim xxfm As TableInfo.XsInfo = Nothing

        Try
            nItems = MicrocodeShared.MicrocodeStrIoClass.Ini.NumKeys(sFile, "XjZkItems")

            For i As Integer = 0 To nItems - 1
                sKeyName = MicrocodeShared.MicrocodeStrIoClass.Ini.GetKey(sFile, "XjZkItems", i)
                sKeyValues = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "XjZkItems", sKeyName, "")
                xxfm = New TableInfo.XsInfo
                SetValueFromString(sKeyValues, xxfm)
                XsItems.Add(xxfm)
            Next
            Return XsItems
        Catch ex As Exception
            WriteFile("GetXjZkItemsFromFile" & ex.Message)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Same pattern for the XsfkItems section, producing XsFkInfo records.
    ''' </summary>
    Private Function GetxsFkItemsFromFile(sFile As String) As List(Of TableInfo.XsFkInfo)
        Dim XsFkItems As New List(Of TableInfo.XsFkInfo)

        Dim nItems As Integer = 0
        Dim sKeyName As String = ""
        Dim sKeyValues As String = ""
        Dim xxfm As TableInfo.XsFkInfo = Nothing

        Try

            nItems = MicrocodeShared.MicrocodeStrIoClass.Ini.NumKeys(sFile, "XsfkItems")


            For i As Integer = 0 To nItems - 1
                sKeyName = MicrocodeShared.MicrocodeStrIoClass.Ini.GetKey(sFile, "XsfkItems", i)
                sKeyValues = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "XsfkItems", sKeyName, "")
                xxfm = New TableInfo.XsFkInfo
                SetValueFromString(sKeyValues, xxfm)
                XsFkItems.Add(xxfm)
            Next
            Return XsFkItems
        Catch ex As Exception
            WriteFile("GetXsFkItemsFromFile" & ex.Message)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Same pattern for the XsStateItems section, producing XsStateInfo records.
    ''' </summary>
    Private Function GetxsStateItemsFromFile(sFile As String) As List(Of TableInfo.XsStateInfo)
        Dim XsStateItems As New List(Of TableInfo.XsStateInfo)

        Dim nItems As Integer = 0
        Dim sKeyName As String = ""
        Dim sKeyValues As String = ""
        Dim xxfm As TableInfo.XsStateInfo = Nothing

        Try

            nItems = MicrocodeShared.MicrocodeStrIoClass.Ini.NumKeys(sFile, "XsStateItems")


            For i As Integer = 0 To nItems - 1
                sKeyName = MicrocodeShared.MicrocodeStrIoClass.Ini.GetKey(sFile, "XsStateItems", i)
                sKeyValues = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "XsStateItems", sKeyName, "")
                xxfm = New TableInfo.XsStateInfo
                SetValueFromString(sKeyValues, xxfm)
                XsStateItems.Add(xxfm)
            Next
            Return XsStateItems
        Catch ex As Exception
            WriteFile("GetXsStateItemsFromFile" & ex.Message)
            Throw
        End Try

    End Function
    'POS到LANEND
    Private Function SendXsToLanEnd(nRetNum As Short, oXsByte As List(Of WcfClientClass.XsBytes), sXsSharedPath As String, sXsBackPath As String) As WcfClientClass.SendXsReturn()
        ' Stores each upload under the shared folder derived from its name, keeps a copy in the
        ' backup tree, then reports and deletes Y_*.Ini files. Each item has its own Try, so one
        ' bad file is logged and the rest continue.
        Dim oRet As New List(Of WcfClientClass.SendXsReturn)
        Dim bXs As Byte() = Nothing
        Dim s10 As WcfClientClass.SendXsReturn = Nothing
        Dim sMySharedPath As String = ReplaceExp(sXsSharedPath, "@path/", AppDomain.CurrentDomain.SetupInformation.ApplicationBase)
        Dim sMyBackPath As String = ReplaceExp(sXsBackPath, "@path/", AppDomain.CurrentDomain.SetupInformation.ApplicationBase)

        Dim sMySharedPatha As String = ""
        Dim sMyBackPatha As String = ""
        Dim sDelFileName As String = ""

        For Each oByte As WcfClientClass.XsBytes In oXsByte

            Try
                sMySharedPatha = GetPathFromName(sMySharedPath, oByte.FileName, "SHARED", True, True)
                sMyBackPatha = GetPathFromName(sMyBackPath, oByte.FileName, "BACK", True, True)
                ' Beyond a non-empty path, the file name itself must resolve inside both folders;
                ' IsInFolder rejects names such as ..\x that would write outside them.
                If sMySharedPatha = "" OrElse sMyBackPatha = "" OrElse Not IsInFolder(sMySharedPatha, oByte.FileName) OrElse Not IsInFolder(sMyBackPatha, oByte.FileName) Then
                    Throw New IOException("文件名：" & oByte.FileName & "错误！！")
                End If
                ' A file already in the shared folder is not overwritten: bXs stays Nothing so the
                ' write below is skipped, and only a missing backup is filled from the existing
                ' copy.
                If My.Computer.FileSystem.FileExists(sMySharedPatha & "\" & oByte.FileName) Then
                    bXs = Nothing
                    If Not My.Computer.FileSystem.FileExists(sMyBackPatha & "\" & oByte.FileName) Then
                        My.Computer.FileSystem.CopyFile(sMySharedPatha & "\" & oByte.FileName, sMyBackPatha & "\" & oByte.FileName)
                    End If
                Else
                    bXs = UnZipBytes(oByte.Bytes)   '解压
                End If
                ' The backup is copied only when absent, so the first version of a name is the one
                ' kept in the backup tree.
                If Not bXs Is Nothing Then

                    '写文件
                    File.WriteAllBytes(sMySharedPatha & "\" & oByte.FileName, bXs)
                    If Not My.Computer.FileSystem.FileExists(sMyBackPatha & "\" & oByte.FileName) Then
                        My.Computer.FileSystem.CopyFile(sMySharedPatha & "\" & oByte.FileName, sMyBackPatha & "\" & oByte.FileName)
                    End If

                End If
                '删除文件操作
                GetCanDelFiles(sMySharedPatha, oRet, nRetNum, oByte.FileName, "XsShard")
                ' oRet accumulates across all uploads in this call, so this loop revisits every
                ' entry gathered so far and looks for each one in the current item's shared
                ' folder. Entries are named N plus the remainder of a Y_ file name, and Y plus
                ' that remainder restores the name to delete, e.g. Y_A.Ini is reported as N_A.Ini
                ' and deleted as Y_A.Ini.
                For Each wx As WcfClientClass.SendXsReturn In oRet
                    sDelFileName = "Y" & wx.FileName.Remove(0, 1)
                    If My.Computer.FileSystem.FileExists(sMySharedPatha & "\" & sDelFileName) Then
                        My.Computer.FileSystem.DeleteFile(sMySharedPatha & "\" & sDelFileName)
                    End If
                Next
            Catch ex As Exception
                WriteFile("当在写销售文件->" & oByte.FileName & "时出错!")
                WriteFile("SenXsToLanEnd" & ex.ToString())
            End Try

        Next

        Return oRet.ToArray
    End Function

    '返回可删除的文件名,RetNum 返回标记，为1 可删除本地文件
    Public Sub GetCanDelFiles(sSharedPath As String, ByRef oReturn As List(Of WcfClientClass.SendXsReturn), RetNum As Byte, sFileName As String, Optional sMode As String = "XsShard")
        ' Adds up to RetNum entries for Y_*.Ini files in sSharedPath, each with State Y and N
        ' replacing the first character of its name; RetNum of zero adds nothing. nSucNum counts
        ' from 1, so with RetNum 2 and three matching files the first two are added and the third
        ' sees 3 > 2 and stops. GetFiles returns files in no fixed order, so which files are
        ' picked can vary; an error is logged and entries already added stay.
        If RetNum <= 0 Then
            Return
        End If
        Dim [oF] As WcfClientClass.SendXsReturn
        Dim nSucNum As Short = 1
        Try
            Dim fso As New System.IO.DirectoryInfo(sSharedPath)
            For Each oFileInfo As System.IO.FileInfo In fso.GetFiles("Y_*.Ini")

                If nSucNum <= RetNum Then
                    nSucNum += 1
                    [oF] = New WcfClientClass.SendXsReturn
                    [oF].State = "Y"
                    [oF].FileName = "N" & oFileInfo.Name.Remove(0, 1)
                    oReturn.Add([oF])
                Else
                    Exit For
                End If

            Next
        Catch ex As Exception
            WriteFile("得到可删除的文件列表错误" & ex.ToString())
        End Try


    End Sub


    ''' <summary>
    ''' Builds a folder from the underscore-separated parts of sName, ignoring part 0: SHARED uses
    ''' parts 1 and 3, BACK parts 1 to 4. For example N_A_B_C_D.Ini splits into N, A, B, C, D.Ini,
    ''' giving A\C\ for SHARED and A\B\C\D.Ini\ for BACK. With dGetFull the result must stay inside
    ''' sDataPath and is prefixed with it; with dCreateDir the directory is created. Too few parts,
    ''' an escaping part or an I/O error is logged and returns an empty string.
    ''' </summary>
    Private Function GetPathFromName(ByVal sDataPath As String, ByVal sName As String, Optional ByVal sMode As String = "SHARED", Optional ByVal dGetFull As Boolean = False, Optional ByVal dCreateDir As Boolean = True) As String
        If sName = "" Then
            Return ""
        End If

        Dim sItems() As String = sName.Split("_")

        Dim sPath As String
        Try
            If sMode = "BACK" Then
                sPath = sItems(1) & "\" & sItems(2) & "\" & sItems(3) & "\" & sItems(4) & "\"
            Else
                sPath = sItems(1) & "\" & sItems(3) & "\"
            End If

            If dGetFull AndAlso Not IsInFolder(sDataPath, sPath) Then
                Throw New ArgumentException("文件名：" & sName & "错误！！", "sName")
            End If
            If dGetFull Then
                sPath = sDataPath & "\" & sPath
            End If
            If dCreateDir Then
                My.Computer.FileSystem.CreateDirectory(sPath)
            End If
            Return sPath
        Catch ex As Exception
            WriteFile("文件名：" & sName & "错误！！" & vbCrLf & ex.ToString())
            Return ""
        End Try

    End Function


    ''' <summary>
    ''' True only when sRelative resolves strictly below sFolder once GetFullPath has normalised
    ''' both, compared ignoring case. With folder C:\Data, A\B gives C:\Data\A\B and passes;
    ''' ..\Other gives C:\Other and fails; an empty relative gives C:\Data\, the same length as the
    ''' base, and fails. Invalid path characters make GetFullPath throw, which callers catch.
    ''' </summary>
    Private Function IsInFolder(sFolder As String, sRelative As String) As Boolean
        Dim sBase As String = Path.GetFullPath(sFolder & "\")
        Dim sFull As String = Path.GetFullPath(sFolder & "\" & sRelative)
        Return sFull.Length > sBase.Length AndAlso sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
    End Function


    ''' <summary>
    ''' Splits on commas and lets GetPv separate each piece at = into a name and a value, which
    ''' SetItemValue then assigns onto oItem; because of the comma split, a value cannot itself
    ''' contain a comma.
    ''' </summary>
    Private Sub SetValueFromString(sString As String, oItem As Object)
        Dim sItemsObject() As String = sString.Split(",")
        Dim sKey As String = ""
        Dim sValue As String = ""

        For Each sSubA As String In sItemsObject
            If Not sSubA Is Nothing Then
                GetPv(sSubA, sKey, sValue, "=")
                SetItemValue(oItem, sKey, sValue)
            End If
        Next
    End Sub


End Class
End Namespace
