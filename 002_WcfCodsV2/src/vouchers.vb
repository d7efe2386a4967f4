Imports System.Xml


''' <summary>
''' Holds the fields for checking and then redeeming a barcode voucher over HTTP. It builds the
''' signed post bodies and keeps the last raw response and the parsed result in oReturn.
''' </summary>
Public Class vouchers_DDB
    Public Property apptx As String = ""
    Public Property khorderid As String = ""
    Public Property chargeTime As String = ""
    Public Property barcodeval As String = ""
    Public Property timestamp As String = ""
    ''' <summary>
    ''' Used only inside the MD5 signatures and never sent as a field itself.
    ''' </summary>
    Public Property signPwd As String = "YOUR_SIGN_PASSWORD"
    Public Property sReturnXml As String = ""
    Public Property oReturn As New vouchers_return

    ''' <summary>
    ''' The signature is Tools.getMD5 over barcodeval, signPwd and timestamp, joined in that order.
    ''' The timestamp must be set before this is called, as check_State does, because the same value
    ''' is both signed and sent.
    ''' </summary>
    Public Function getStatePostPara() As String
        Dim sPostPara As String = ""
        Dim sSign As String = ""
        sSign = Tools.getMD5(barcodeval & signPwd & timestamp)

        sPostPara = "sign=" & sSign & "&barcodeval=" & barcodeval & "&timestamp=" & timestamp
        Return sPostPara
    End Function

    ''' <summary>
    ''' The pay signature joins fields in a different order: khorderid, timestamp, signPwd,
    ''' barcodeval. apptx and chargeTime are sent but are not part of the signature.
    ''' </summary>
    Public Function getPayPostPara() As String
        Dim sPostPara As String = ""
        Dim sSign As String = ""

        sSign = Tools.getMD5(khorderid & timestamp & signPwd & barcodeval)
        sPostPara = "apptx=" & apptx & "&timestamp=" & timestamp & "&sign=" & sSign & "&barcodeval=" & barcodeval & _
                    "&khorderid=" & khorderid & "&chargeTime=" & chargeTime
        Return sPostPara
    End Function

    ''' <summary>
    ''' Each failing step replaces oReturn with a new result that carries a step code ("Safe",
    ''' "GET_DATA" or "JSON_ERROR") and then returns. After this call, oReturn is therefore never
    ''' Nothing.
    ''' </summary>
    Sub check_State()

        Dim sPostPara As String = ""
        ' Fourteen digits from year to second, in local time.
        timestamp = Format(Now, "yyyyMMddHHmmss")
        sPostPara = getStatePostPara()

        Try
            Tools.SetAllowUnsafeHeaderParsing20(True)
        Catch ex As Exception
            oReturn = New vouchers_return()
            oReturn.respCode = "Safe"
            oReturn.respDesc = "SetAllowUnsafeHeaderParsing20(True)设置失败"
            Exit Sub
        End Try

        Try
            sReturnXml = Tools.GetUrlData("http://application.dodopal.com:9997/fapayc/checkbarcodeservlet", sPostPara)
        Catch ex As Exception
            oReturn = New vouchers_return()
            oReturn.respCode = "GET_DATA"
            oReturn.respDesc = "GET:" & ex.Message
            Exit Sub
        End Try

        Try
            ' The response is parsed as JSON into a vouchers_return.
            oReturn = Tools.Json_To_Object(sReturnXml, GetType(vouchers_return))
        Catch ex As Exception
            oReturn = New vouchers_return()
            oReturn.respCode = "JSON_ERROR"
            oReturn.respDesc = "JSON:" & sReturnXml & ex.Message
            Exit Sub
        End Try


        ' If parsing yields Nothing, a placeholder with code "xxxx" is stored so that later reads
        ' of oReturn, such as is_Ok in pay_voucher, do not fail.
        If oReturn Is Nothing Then
            oReturn = New vouchers_return()
            oReturn.respCode = "xxxx"
            oReturn.respDesc = "服务器连接失败"
        End If

    End Sub

    ''' <summary>
    ''' Runs check_State first and stops unless its respCode is "0000". In that case the check
    ''' result stays in oReturn for the caller.
    ''' </summary>
    Public Sub pay_voucher()
        Dim sPostPara As String = ""
        check_State()
        If oReturn.is_Ok <> "OK" Then
            Exit Sub
        End If
        ' A fresh timestamp replaces the one used by the check, so the pay signature matches this
        ' request's time.
        timestamp = Format(Now, "yyyyMMddHHmmss")
        apptx = Tools.getRndNumber(20, 4)
        ' chargeTime is set to the current time plus one day, in the same fourteen-digit format.
        chargeTime = Format(Now.AddDays(1.0), "yyyyMMddHHmmss")
        sPostPara = getPayPostPara()

        Try
            Tools.SetAllowUnsafeHeaderParsing20(True)
        Catch ex As Exception
            oReturn = New vouchers_return()
            oReturn.respCode = "Safe"
            oReturn.respDesc = "SetAllowUnsafeHeaderParsing20(True)设置失败"
            Exit Sub
        End Try

        Try
            sReturnXml = Tools.GetUrlData("http://application.dodopal.com:9997/fapayc/changebarcodeservlet", sPostPara)
        Catch ex As Exception
            oReturn = New vouchers_return()
            oReturn.respCode = "GET_DATA"
            ' Unlike the check step, this error text also names the endpoint that failed.
            oReturn.respDesc = "GET:" & "http://application.dodopal.com:9997/fapayc/changebarcodeservlet" & ex.Message
            Exit Sub
        End Try

        Try
            oReturn = Tools.Json_To_Object(sReturnXml, GetType(vouchers_return))
        Catch ex As Exception
            oReturn = New vouchers_return()
            oReturn.respCode = "JSON_ERROR"
            oReturn.respDesc = "JSON:" & sReturnXml & ex.Message
            Exit Sub
        End Try

        If oReturn Is Nothing Then
            oReturn = New vouchers_return()
            oReturn.respCode = "xxxx"
            oReturn.respDesc = "服务器连接失败"
        End If

    End Sub

End Class

''' <summary>
''' Holds a voucher service reply. It is filled either from JSON by Json_To_Object or from XML by
''' get_DDB_ReturnFromXML.
''' </summary>
Public Class vouchers_return
    Public Property respCode As String = ""
    Public Property apptx As String = ""
    Public Property usedtime As String = ""
    Public Property khorderid As String = ""
    Public Property respDesc As String = ""

    ''' <summary>
    ''' Copies each child of the root element into the property with the same name, using its inner
    ''' XML as the value. For example, &lt;r&gt;&lt;respCode&gt;0000&lt;/respCode&gt;&lt;/r&gt; sets
    ''' respCode to "0000". Errors are logged under "APP" and swallowed, so any properties set
    ''' before the error keep their values.
    ''' </summary>
    Sub get_DDB_ReturnFromXML(ByVal sXml As String)
        Dim xmlDocument As XmlDocument = Nothing
        Dim pElmt As System.Xml.XmlElement = Nothing
        Dim xmlChilds As XmlNodeList
        Try
            xmlDocument = New XmlDocument
            xmlDocument.LoadXml(sXml)

            pElmt = xmlDocument.DocumentElement
            xmlChilds = pElmt.ChildNodes

            ' The loop variable is typed XmlElement, so a text or comment child under the root
            ' raises an invalid cast and goes to the Catch.
            For Each childNode As XmlElement In xmlChilds
                Tools.set_Property_Value(Me, childNode.Name, childNode.InnerXml)
            Next

        Catch ex As Exception
            Acctools.WriteFile("【get_DDB_ReturnFromXML】" & vbCrLf & ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
        Finally
            If Not xmlDocument Is Nothing Then
                xmlDocument = Nothing
            End If
            If Not pElmt Is Nothing Then
                pElmt = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns "OK" only for respCode "0000". Otherwise it returns a message of the form prefix,
    ''' respDesc, then the code in parentheses: respDesc "x" with code "1001" gives
    ''' "错误!-&gt;x(1001)".
    ''' </summary>
    Function is_Ok() As String
        If Me.respCode = "0000" Then
            is_Ok = "OK"
        Else
            is_Ok = "错误!->" & Me.respDesc & "(" & Me.respCode & ")"
        End If
    End Function

End Class
