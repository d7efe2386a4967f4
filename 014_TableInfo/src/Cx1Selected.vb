''' <summary>
''' Serializable record like Cx0Selected plus nMoney and nXpoint, so one string and seven Decimals;
''' since Decimals already default to zero, the constructor mainly makes sSpno start empty.
''' </summary>
<System.Serializable()> _
Public Class Cx1Selected
    Public sSpno As String
    Public nSl As Decimal
    Public nMoney As Decimal
    Public nUsesl As Decimal
    Public nCxsl As Decimal
    Public nXpoint As Decimal
    Public nOtherJe As Decimal
    Public nCanuseSl As Decimal
    Sub New()

        sSpno = ""
        nSl = 0
        nMoney = 0
        nUsesl = 0
        nCxsl = 0
        nXpoint = 0
        nOtherJe = 0
        nCanuseSl = 0


    End Sub
End Class
