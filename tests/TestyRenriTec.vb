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

    Private Shared Function Podsumowanie(ByVal Dodane As Integer, ByVal Zaktualizowane As Integer) As String
        Return "Transmisja zakończona pomyślnie, data bazy danych w kolektorze zaktualizowana." & vbLf & "Liczba towarów dodanych: " & Dodane & vbLf & "Liczba towarów zaktualizowanych: " & Zaktualizowane
    End Function

    <Fact>
    Public Sub Wyslij_wszystko_wysyla_towary_i_zapisuje_kopie()
        Ustawienia()
        Baza(Wiersz(1, "5901234123457", "Woda", 10D, 2300), Wiersz(2, "5901234123458", "Sok", 4D, -1))
        Wykonaj("UPDATE Towar SET Producent = 1, CKU = 'C7' WHERE TowId = 2")
        Wykonaj("INSERT INTO Kontrahent VALUES (1, 'Tłocznia')")
        Wykonaj("INSERT INTO Notatki VALUES (1, 147, '3')")
        Kolektor("PelmeRex ver.3.52 PJE", "sn.txt", "KOL42")
        NaWatkuOkna(Sub()
                        Dim U As New Uzytkownik
                        ZFormularzem(U, Sub(F) Kliknij(F, "ButWyslijWszystko"))
                        Assert.Equal(Podsumowanie(2, 0), U.Wszystkie)
                    End Sub)
        Assert.Equal(2, Pamieci("produkty.txt").Length)
        Assert.Equal("5901234123457" & "Woda".PadRight(80) & "12.30   5.00    10.000    23% szt.      Id:1    1.000   T2026-12-01 10:00:00" & "".PadRight(25) & "opak.   ", Produkt("5901234123457"))
        Dim Sok As String = Produkt("5901234123458")
        Assert.Equal("4.00    ", Sok.Substring(93, 8))
        Assert.Equal("zw. ", Sok.Substring(119, 4))
        Assert.Equal("C7      ", Sok.Substring(133, 8))
        Assert.Equal("Tłocznia", Sok.Substring(169, 25).Trim)
        Dim Kopia() As String = File.ReadAllLines(Application.UserAppDataPath & "/Baza KOL42.txt")
        Assert.Equal(Pamieci("data.txt")(0), Kopia(0))
        Assert.Equal(Pamieci("produkty.txt").OrderBy(Function(r) r), Kopia.Skip(1).OrderBy(Function(r) r))
    End Sub

    <Fact>
    Public Sub Wyslij_zmiany_wysyla_tylko_zmienione_takze_kody_krotkie_i_wazone()
        Ustawienia("Kody ważone", "Tak")
        Baza(Wiersz(1, "200012300000?", "Ser", 10D, 2300), Wiersz(2, "12345678", "Sok", 4D, 800))
        Kolektor("PelmeRex ver.3.52 PJE", "sn.txt", "KOL42")
        NaWatkuOkna(Sub()
                        Dim U As New Uzytkownik
                        ZFormularzem(U, Sub(F)
                                            Kliknij(F, "ButWyslijWszystko")
                                            Kliknij(F, "ButWyslijZmiany")
                                            Kliknij(F, "ButWyslijZmiany")
                                            Wykonaj("UPDATE Towar SET CenaDet = 5 WHERE TowId = 2")
                                            Kliknij(F, "ButWyslijZmiany")
                                        End Sub)
                        Assert.Equal(4, U.Komunikaty.Count)
                        Assert.Equal(Podsumowanie(2, 0), U.Komunikaty(0))
                        Assert.Equal(Podsumowanie(0, 0), U.Komunikaty(1))
                        Assert.Equal(Podsumowanie(0, 0), U.Komunikaty(2))
                        Assert.Equal(Podsumowanie(0, 1), U.Komunikaty(3))
                    End Sub)
        Assert.Equal(3, File.ReadAllLines(Application.UserAppDataPath & "/Baza KOL42.txt").Length)
        Assert.Equal("5.40    ", Produkt("12345678").Substring(93, 8))
    End Sub
End Class
