''' <summary>
''' Groups four header strings, all empty by default, with an untyped item list.
''' </summary>
Public Class DokEdi
    Public PozycjeEdi As New ArrayList
    Public NIP As String = ""
    Public Data As String = ""
    Public NrDok As String = ""
    Public Nazwa As String = ""
End Class
