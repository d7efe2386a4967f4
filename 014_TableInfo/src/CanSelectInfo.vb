''' <summary>
''' Plain record of three strings and two Decimals; the constructor gives GlobalType a fixed label
''' and empties or zeroes the rest.
''' </summary>
Public Class CanSelectInfo
    Public GlobalId, GlobalType, sSpno As String
    Public nCxsl As Decimal
    Public nMoney As Decimal
    Sub New()
        GlobalId = ""
        GlobalType = "金额优惠"
        sSpno = ""
        nCxsl = 0
        nMoney = 0
    End Sub
End Class
