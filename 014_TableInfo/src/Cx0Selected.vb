''' <summary>
''' Serializable record of one string and five Decimals; the constructor mainly makes sSpno start
''' empty rather than Nothing.
''' </summary>
<System.Serializable()> _
Public Class Cx0Selected
    Public sSpno As String
    Public nSl As Decimal
    Public nUsesl As Decimal
    Public nCxsl As Decimal
    Public nOtherje As Decimal
    Public nCanuseSl As Decimal
    Sub New()
        sSpno = ""
        nSl = 0
        nUsesl = 0
        nCxsl = 0
        nOtherje = 0
        nCanuseSl = 0
    End Sub
End Class
