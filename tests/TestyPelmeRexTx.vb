Imports System.IO
Imports PelmeRexTx

''' <summary>002_PelmeRexTx, run as the program runs Form1: on its own from start to close.</summary>
Public Class TestyPelmeRexTx

    ''' <summary>Runs Form1 as the program does, with a user answering its boxes.</summary>
    Private Shared Function Uruchom(ByVal ParamArray Odpowiedzi() As Object) As Uzytkownik
        ' Runs Form1 from construction to close on the window thread. The Uzytkownik is created on
        ' that thread so that its timer ticks inside Application.Run's message loop, and inside
        ' each modal box's loop, and can press the buttons of the boxes Form1 shows. The returned
        ' user holds every box text seen, in order.
        Dim U As Uzytkownik = Nothing
        ' Inwent under the start folder holds both the file Form1 locks and the Błędne_kody.txt
        ' log, so it has to exist before the form starts.
        Directory.CreateDirectory(Application.StartupPath & "/Inwent")
        NaWatkuOkna(Sub()
                        U = New Uzytkownik(Odpowiedzi)
                        Dim F As New Form1
                        Application.Run(F)
                        U.Dispose()
                        ' The program's process ends here, and with it its hold on the lock file.
                        Dim Zamek As FileStream = Pole(Of FileStream)(F, "StrumienTmp")
                        If Zamek IsNot Nothing Then Zamek.Close()
                    End Sub)
        Return U
    End Function

    Private Shared Function Podsumowanie(ByVal Dodane As Integer, ByVal Zaktualizowane As Integer) As String
        Return "Transmisja zakończona pomyślnie, data bazy w kolektorze zaktualizowana." & vbLf & "Liczba towarów dodanych: " & Dodane & vbLf & "Liczba towarów zaktualizowanych: " & Zaktualizowane
    End Function

    <Fact>
    Public Sub Start_wysyla_zmiany_z_wybranych_grup_zapisuje_kopie_i_zamyka()
        ' Only Napoje is checked and product 3 is moved to group 2, so it stays out. Product 4's
        ' 14-character code goes to the log instead of the collector, which leaves Woda and Sok as
        ' the 2 added records.
        Ustawienia("Tow z wybranych grup", "Tak")
        Zaznacz("Napoje")
        Baza(Wiersz(1, "5901234123457", "Woda", 10D, 2300), Wiersz(2, "12345678", "Sok", 4D, 800), Wiersz(3, "5901234123471", "Cukierki", 1D, 800),
             Wiersz(4, "59012341234570", "Za długi", 1D, 800))
        Wykonaj("UPDATE Towar SET AsId = 2 WHERE TowId = 3")
        Kolektor("PelmeRex ver.3.52 PJE", "sn.txt", "KOL42")
        Dim Dziennik As String = Application.StartupPath & "/Inwent/Błędne_kody.txt"
        File.Delete(Dziennik)
        Assert.Equal({Podsumowanie(2, 0)}, Uruchom().Komunikaty)
        ' Raising Sok's retail price from 4 to 5 makes the second run update exactly one record: 5
        ' × (1 + 800/10000) = 5.40, the price field at offset 93.
        Wykonaj("UPDATE Towar SET CenaDet = 5 WHERE TowId = 2")
        Assert.Equal({Podsumowanie(0, 1)}, Uruchom().Komunikaty)
        Assert.Equal({"12345678", "5901234123457"}, Pamieci("produkty.txt").Select(Function(r) r.Substring(0, 13).Trim).OrderBy(Function(k) k))
        Assert.Equal("5.40    ", Produkt("12345678").Substring(93, 8))
        ' 202 characters is the full record for a collector whose program text has P and J after
        ' "ver.".
        Assert.Equal(202, Produkt("12345678").Length)
        ' The copy is kept per serial number. Its first line is the collector's database date and
        ' the rest are its records in any order.
        Dim Kopia() As String = File.ReadAllLines(Application.UserAppDataPath & "/Baza KOL42.txt")
        Assert.Equal(Pamieci("data.txt")(0), Kopia(0))
        Assert.Equal(Pamieci("produkty.txt").OrderBy(Function(r) r), Kopia.Skip(1).OrderBy(Function(r) r))
        Assert.EndsWith(" - Za długi kod: 59012341234570 (Za długi )", File.ReadAllLines(Dziennik).Last)
        ' A record the full collector refuses stops the run, and the copy stays as it was.
        Kolektor("PelmeRex ver.3.52 PJE", 300, "sn.txt", "KOL42")
        Assert.Equal({BladZapisu}, Uruchom().Komunikaty)
        Assert.Equal(Kopia, File.ReadAllLines(Application.UserAppDataPath & "/Baza KOL42.txt"))
    End Sub

    <Fact>
    Public Sub Metody_synchronizacji_z_ustawien_decyduja_co_wyslac()
        ' With the default settings a change of stock alone is not sent, hence (0, 0).
        Ustawienia()
        Baza(Wiersz(1, "5901234123457", "Woda", 10D, 2300))
        Kolektor("PelmeRex ver.3.52 PJE", "sn.txt", "KOL42")
        Uruchom()
        Wykonaj("UPDATE Istw SET StanMag = 11")
        Assert.Equal({Podsumowanie(0, 0)}, Uruchom().Komunikaty)
        Ustawienia("Metoda synchronizacji", "wszystkie zmiany poza stanem magazynu")
        File.WriteAllLines(Application.UserAppDataPath & "/Baza KOL42.txt", Pamieci("data.txt").Concat(Pamieci("produkty.txt")))
        Wykonaj("UPDATE Towar SET CenaEw = 6")
        Assert.Equal({Podsumowanie(0, 1)}, Uruchom().Komunikaty)
        Ustawienia("Metoda synchronizacji", "wszystkie zmiany")
        Wykonaj("UPDATE Istw SET StanMag = 12")
        Assert.Equal({Podsumowanie(0, 1)}, Uruchom().Komunikaty)
    End Sub

    <Fact>
    Public Sub Start_odmawia_gdy_program_juz_dziala_kolektor_ma_nieznana_wersje_lub_komputer_nie_jest_transmisyjny()
        Ustawienia()
        Kolektor("PelmeRex ver.3.52 PJE")
        Directory.CreateDirectory(Application.StartupPath & "/Inwent")
        ' While this file is held open, Form1 cannot take its lock and stops at the start with the
        ' configuration box.
        Using Zamek As FileStream = File.Open(Application.StartupPath & "/Inwent/a", FileMode.Create, FileAccess.ReadWrite)
            Dim U = Uruchom()
            Assert.Single(U.Komunikaty)
            Assert.StartsWith("Upewnij się, że konfiguracja programu PC-Market jest prawidłowa", U.Komunikaty(0))
        End Using
        Baza(Wiersz(1, "5901234123457", "Woda", 10D, 2300))
        Kolektor("Inwentaryzator ver.3.52 PJE")
        Assert.Equal({"Nieobsługiwana wersja oprogramowania w kolektorze"}, Uruchom().Komunikaty)
        Assert.Empty(Pamieci("produkty.txt"))
        ' Removing the Transmisyjny value makes Form1 refuse before it talks to the collector, so
        ' no DATE-DB ever writes data.txt.
        Ustawienia("Transmisyjny", Nothing)
        Assert.Equal({"Ten komputer nie jest skonfigurowany jako transmisyjny do kolektora."}, Uruchom().Komunikaty)
        Assert.Empty(Pamieci("data.txt"))
    End Sub
End Class
