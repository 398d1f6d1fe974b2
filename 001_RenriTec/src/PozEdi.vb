''' <summary>
''' Holds a Kod, a decimal Ilosc and a LiniaTxt, starting empty or zero.
''' </summary>
Public Class PozEdi
    Public Kod As String = ""
    Public Ilosc As Decimal = 0
    Public LiniaTxt As String = ""
End Class
