Imports System.IO
Imports RenriTec

''' <summary>The jobs of 001_RenriTec, each through FormWeWy as the program shows it.</summary>
Public Class TestyRenriTec

    ''' <summary>Shows FormWeWy as the program does, runs the body, then closes it.</summary>
    Private Sub ZFormularzem(ByVal Uzytk As Uzytkownik, ByVal Cialo As Action(Of FormWeWy))
        Dim Forma As New FormWeWy
        Forma.Show()
        Application.DoEvents()
        Try
            Cialo(Forma)
        Finally
            Forma.Close()
            Uzytk.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Status_wypelnia_dane_kolektora()
        Ustawienia()
        Baza()
        Kolektor("PelmeRex ver.3.52 PJE", "sn.txt", "KOL42", "data.txt", "2026-12-01 10:00:00")
        NaWatkuOkna(Sub()
                        Dim U As New Uzytkownik
                        ZFormularzem(U, Sub(F)
                                            Kliknij(F, "ButStatus")
                                            Assert.Equal("KOL42", Tekst(F, "LblNumerSeryjny"))
                                            Assert.Equal("PelmeRex ver.3.52 PJE", Tekst(F, "LblWersjaProgramu"))
                                            Assert.Equal("0", Tekst(F, "LblIleTowarow"))
                                            Assert.Equal("2026-12-01 10:00:00", Tekst(F, "LblDataBazyDanychKolekt"))
                                            Assert.Empty(U.Komunikaty)
                                        End Sub)
                    End Sub)
    End Sub
End Class
