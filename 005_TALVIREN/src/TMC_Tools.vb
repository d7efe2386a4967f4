''' <summary>
''' getAclasByType builds the object for a scale type and returns it as Object for the caller to
''' cast: 1 gives PluStruClass_A, 2 gives DH_Gm built with nTmc_Ext, and 0 or any other value gives
''' PluStruClass. autoBh pads a string to width iCd by adding sChar once per missing unit,
''' prepending when sQh is "Q" and appending otherwise. HzLenV2 measures that width, counting a
''' character whose Asc is above 255 or below 0 as two and any other as one. For example, "AB" with
''' iCd 5 and "0" gives "000AB", and a string already at width iCd or wider is returned unchanged.
''' </summary>
Public Module TMC_Tools
    Public Enum TMC_Type
        寺岗SM80_TCP_IP = 0
        顶尖条码秤_LSX = 1
        大华条码秤 = 2
    End Enum
    Public Delegate Sub dd_SendShow(ByVal sBz As String, ByVal sShow As String) '标识 展示内容

    Public Function getAclasByType(ByVal sType As TMC_Type, ByVal nTmc_Ext As Integer) As Object
        Select Case sType
            Case TMC_Tools.TMC_Type.寺岗SM80_TCP_IP
                Return New PluStruClass
            Case TMC_Tools.TMC_Type.顶尖条码秤_LSX
                Return New PluStruClass_A
            Case TMC_Tools.TMC_Type.大华条码秤
                Return New DH_Gm(nTmc_Ext) '这里是差异大地方 [大华秤 需要传入ID号]
            Case Else
                Return New PluStruClass
        End Select
    End Function

    Public Function autoBh(ByVal sString As String, ByVal iCd As Short, ByVal sChar As String, Optional ByVal sQh As String = "Q") As String
        Dim iLen As Short = HzLenV2(sString)
        Dim sBh As String = sString
        For j As Short = iLen To iCd - 1
            If sQh = "Q" Then
                sBh = sChar & sBh
            Else
                sBh = sBh & sChar
            End If
        Next
        Return sBh
    End Function

    Public Function HzLenV2(ByVal sC As String) As Short
        HzLenV2 = 0
        Dim sChar As String
        Dim iChar As Short
        For i As Short = 1 To Len(sC)
            sChar = Mid(sC, i, 1)
            iChar = Asc(sChar)
            If (iChar > 255 Or iChar < 0) Then
                HzLenV2 = HzLenV2 + 2
            Else
                HzLenV2 = HzLenV2 + 1
            End If
        Next
    End Function

End Module
