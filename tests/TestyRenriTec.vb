Imports System.IO
Imports RenriTec

''' <summary>The jobs of 001_RenriTec, each through FormWeWy shown as the program shows it.</summary>
Public Class TestyRenriTec

    ''' <summary>
    ''' Shows FormWeWy with a user who answers its boxes (text, answer pairs), runs the body, closes
    ''' it, and returns the user with the boxes seen.
    ''' </summary>
    Friend Shared Function Okno(ByVal Cialo As Action(Of FormWeWy), ByVal ParamArray Odpowiedzi() As Object) As Uzytkownik
        ' Unlike Form1's run, FormWeWy is shown modelessly and DoEvents lets its Load handler
        ' finish before the body runs. Boxes raised while the body clicks buttons are answered by
        ' the user's timer inside their modal loops. The Finally closes the form and stops the
        ' timer even when an assertion throws, so NaWatkuOkna rethrows that failure instead of
        ' waiting out its three minutes.
        Dim U As Uzytkownik = Nothing
        NaWatkuOkna(Sub()
                        U = New Uzytkownik(Odpowiedzi)
                        Dim F As New FormWeWy
                        F.Show()
                        Application.DoEvents()
                        Try
                            Cialo(F)
                        Finally
                            F.Close()
                            U.Dispose()
                        End Try
                    End Sub)
        Return U
    End Function

    ''' <summary>
    ''' This is the expected closing box of each successful send from FormWeWy, with the counts of
    ''' new and updated records.
    ''' </summary>
    Friend Shared Function Podsumowanie(ByVal Dodane As Integer, ByVal Zaktualizowane As Integer) As String
        Return "Transmisja zakończona pomyślnie, data bazy danych w kolektorze zaktualizowana." & vbLf & "Liczba towarów dodanych: " & Dodane & vbLf & "Liczba towarów zaktualizowanych: " & Zaktualizowane
    End Function

    Friend Shared Function Kopia() As String()
        Return File.ReadAllLines(Application.UserAppDataPath & "/Baza KOL42.txt")
    End Function

    <Fact>
    Public Sub Start_wczytuje_grupy_magazyny_i_pozycje_okna()
        ' The group filter is on and Słodycze is checked in the registry, so the list must be
        ' enabled with that one item checked. The form's Left value of 120 is read from
        ' "Ustawienia okien".
        Ustawienia("Tow z wybranych grup", "Tak")
        Zaznacz("Słodycze")
        Rejestr("Ustawienia okien\\FormWeWy").SetValue("Left", "120")
        Baza()
        Dim U = Okno(Sub(F)
                         Dim Grupy = Pole(Of CheckedListBox)(F, "CheckedListaGrup")
                         Assert.Equal({"Napoje", "Słodycze"}, Grupy.Items.Cast(Of String).OrderBy(Function(g) g))
                         Assert.Equal({"Słodycze"}, Grupy.CheckedItems.Cast(Of String))
                         Assert.True(Grupy.Enabled)
                         ' Only the placeholder's place is fixed. The two warehouses are sorted
                         ' here so the check does not depend on the database's row order.
                         Assert.Equal({"<<Wybierz>>", "Sklep", "Hurtownia"}, Pole(Of ComboBox)(F, "ComboMagazyn").Items.Cast(Of String).Take(1).Concat(Pole(Of ComboBox)(F, "ComboMagazyn").Items.Cast(Of String).Skip(1).OrderByDescending(Function(m) m)))
                         Assert.Equal("Sklep", Tekst(F, "ComboMagazyn"))
                         Assert.Equal(120, F.Left)
                         ' Moving the form to 140 must reach the registry as "140" once the
                         ' Finally closes it.
                         F.Left = 140
                     End Sub)
        Assert.Empty(U.Komunikaty)
        Assert.Equal("140", Rejestr("Ustawienia okien\\FormWeWy").GetValue("Left"))
    End Sub

    <Fact>
    Public Sub Start_odmawia_bez_konfiguracji_lub_gdy_komputer_nie_jest_transmisyjny()
        ' Each pass breaks one setting. Without Driver the program counts as unconfigured, and
        ' with Transmisyjny set to "Nie" it counts as not a transmission computer. Either way both
        ' panels stay disabled and exactly one box appears.
        For Each Zmiana In {({"Driver", Nothing}), ({"Transmisyjny", "Nie"})}
            Ustawienia(Zmiana)
            Dim U = Okno(Sub(F)
                             Assert.False(Pole(Of Panel)(F, "PanelGora").Enabled)
                             Assert.False(Pole(Of Panel)(F, "PanelWew").Enabled)
                         End Sub)
            Assert.Single(U.Komunikaty)
            ' The first text is contained in the second, so the pass with "Nie" is the one that
            ' tells the two refusals apart.
            Assert.Contains(If(Zmiana(1) Is Nothing, "nie jest skonfigurowany", "nie jest skonfigurowany jako transmisyjny"), U.Komunikaty(0))
        Next
    End Sub

    <Fact>
    Public Sub Zle_haslo_do_bazy_jest_odrzucone_a_dobre_przyjete()
        For Each Haslo In {"zle", "kolektor"}
            ' Ustawienia applies the changes after its defaults, so this Pass replaces the working
            ' encrypted password for the UserPass login.
            Ustawienia("Auth", "UserPass", "Pass", New Szyfrowanie().Encrypt(Haslo))
            Baza()
            ' With the wrong password only the placeholder is in the list and one connection error
            ' box appears. With the right one the list holds the placeholder, Sklep and Hurtownia,
            ' and no box appears.
            Dim U = Okno(Sub(F) Assert.Equal(If(Haslo = "zle", 1, 3), Pole(Of ComboBox)(F, "ComboMagazyn").Items.Count))
            Assert.Equal(If(Haslo = "zle", 1, 0), U.Komunikaty.Count)
            If Haslo = "zle" Then Assert.StartsWith("Wystąpił błąd podczas połączenia z bazą danych", U.Komunikaty(0))
        Next
    End Sub

    <Fact>
    Public Sub Status_wypelnia_dane_kolektora()
        Ustawienia()
        Baza()
        ' The serial number, database date and one document line given here are what the status
        ' labels must show.
        Kolektor("PelmeRex ver.3.52 PJE", "sn.txt", "KOL42", "data.txt", "2026-12-01 10:00:00", "dokumenty.txt", "DOK|PZ|1|2026-12-01" & vbLf)
        Dim U = Okno(Sub(F)
                         Kliknij(F, "ButStatus")
                         Assert.Equal("KOL42", Tekst(F, "LblNumerSeryjny"))
                         Assert.Equal("PelmeRex ver.3.52 PJE", Tekst(F, "LblWersjaProgramu"))
                         Assert.Equal("0", Tekst(F, "LblIleTowarow"))
                         Assert.Equal("1", Tekst(F, "LblIleTransakcji"))
                         Assert.Equal("2026-12-01 10:00:00", Tekst(F, "LblDataBazyDanychKolekt"))
                         Assert.True(CInt(Tekst(F, "LblWolnaPamiec")) > 15000000)
                         Assert.InRange(Date.Parse(Tekst(F, "LblDataSystKolektora")), Now.AddMinutes(-1), Now)
                     End Sub)
        Assert.Empty(U.Komunikaty)
    End Sub

    <Fact>
    Public Sub Status_proponuje_ustawienie_zegara_rozniacego_sie_o_ponad_2_minuty()
        Ustawienia()
        ' An offset of -600 puts the collector ten minutes behind, beyond the 2-minute limit. The
        ' user answers the box with its first button, and the program's new date and time bring
        ' the stored offset back within 5 seconds.
        Kolektor("PelmeRex ver.3.52 PJE", "zegar.txt", "-600")
        Dim U = Okno(Sub(F) Kliknij(F, "ButStatus"))
        Assert.Single(U.Komunikaty)
        Assert.StartsWith("Czas systemowy kolektora różni się", U.Komunikaty(0))
        Assert.InRange(CInt(Pamieci("zegar.txt")(0)), -5, 5)
    End Sub

    <Fact>
    Public Sub Status_odrzuca_nieznana_wersje_a_litery_po_ver_wlaczaja_pola()
        Ustawienia()
        ' A program text that is not PelmeRex's is refused by the status check alone.
        Kolektor("Inwentaryzator ver.3.52 PJE")
        Assert.Equal({"Nieobsługiwana wersja oprogramowania w kolektorze"}, Okno(Sub(F) Kliknij(F, "ButStatus")).Komunikaty)
        ' These are the letters after "ver.": "PCM ver.2.14" has none, so all three flags are off;
        ' "P" turns on only the producer flag; "JE" turns on the second unit and EDI. The EndsWith
        ' checks hold because "PCM ver.2.14" ends in a digit.
        For Each Wersja In {"PCM ver.2.14", "PelmeRex ver.2.0 P", "PelmeRex ver.3.1 JE"}
            Kolektor(Wersja)
            Dim U = Okno(Sub(F)
                             Kliknij(F, "ButStatus")
                             Assert.Equal(Wersja.EndsWith("P"), Pole(Of Boolean)(F, "ProducentWbazie"))
                             Assert.Equal(Wersja.EndsWith("JE"), Pole(Of Boolean)(F, "JM2Wbazie"))
                             Assert.Equal(Wersja.EndsWith("JE"), Pole(Of Boolean)(F, "EdiObsluga"))
                         End Sub)
            Assert.Empty(U.Komunikaty)
        Next
    End Sub

    <Fact>
    Public Sub Wyslij_wszystko_wysyla_towary_i_zapisuje_kopie()
        Ustawienia()
        ' Sok's Stawka of -1 yields "zw. " and a price left at 4.00, while Woda's 2300 turns 10
        ' into 12.30.
        Baza(Wiersz(1, "5901234123457", "Woda", 10D, 2300), Wiersz(2, "5901234123458", "Sok", 4D, -1))
        ' Sok gets producer 1, which is contractor Tłocznia below, and CKU C7, which takes the
        ' place that shows "Id:1" in Woda's record.
        Wykonaj("UPDATE Towar SET Producent = 1, CKU = 'C7' WHERE TowId = 2")
        ' 12345678.5 does not fit the 10-character stock field, which then holds dashes.
        Wykonaj("UPDATE Istw SET StanMag = 12345678.5 WHERE TowId = 2")
        Wykonaj("INSERT INTO Kontrahent VALUES (1, 'Tłocznia')")
        Wykonaj("INSERT INTO Notatki VALUES (1, 147, '3')")
        Kolektor("PelmeRex ver.3.52 PJE", "sn.txt", "KOL42")
        Dim U = Okno(Sub(F) Kliknij(F, "ButWyslijWszystko"))
        Assert.Equal({Podsumowanie(2, 0)}, U.Komunikaty)
        Assert.Equal(2, Pamieci("produkty.txt").Length)
        ' The record layout by offset: code at 0 (13 characters), name at 13 (80), price at 93
        ' (8), purchase price at 101 (8), stock at 109 (10), VAT at 119 (4), unit at 123 (10), CKU
        ' at 133 (8), the quantity 1.000 at 141 (8), the flag at 149, the change date at 150 (19),
        ' the producer at 169 (25) and the second unit at 194 (8). That makes 202 in all.
        Assert.Equal("5901234123457" & "Woda".PadRight(80) & "12.30   5.00    10.000    23% szt.      Id:1    1.000   T2026-12-01 10:00:00" & "".PadRight(25) & "opak.   ", Produkt("5901234123457"))
        Dim Sok As String = Produkt("5901234123458")
        Assert.Equal("4.00    ", Sok.Substring(93, 8))
        Assert.Equal("---       ", Sok.Substring(109, 10))
        Assert.Equal("zw. ", Sok.Substring(119, 4))
        Assert.Equal("C7      ", Sok.Substring(133, 8))
        Assert.Equal("Tłocznia", Sok.Substring(169, 25).Trim)
        Assert.Equal(Pamieci("data.txt")(0), Kopia()(0))
        Assert.Equal(Pamieci("produkty.txt").OrderBy(Function(r) r), Kopia().Skip(1).OrderBy(Function(r) r))
        ' A record the full collector refuses stops the run, and no copy holds it.
        Kolektor("PelmeRex ver.3.52 PJE", 300, "sn.txt", "KOL42")
        File.Delete(Application.UserAppDataPath & "/Baza KOL42.txt")
        Assert.Equal({BladZapisu}, Okno(Sub(F) Kliknij(F, "ButWyslijWszystko")).Komunikaty)
        Assert.Single(Pamieci("produkty.txt"))
        Assert.False(File.Exists(Application.UserAppDataPath & "/Baza KOL42.txt"))
        ' A failure on the way is reported, and the buttons work again.
        Wykonaj("UPDATE Towar SET CenaEw = NULL")
        Dim U2 = Okno(Sub(F)
                          Kliknij(F, "ButWyslijWszystko")
                          Assert.True(Pole(Of Panel)(F, "PanelGora").Enabled)
                      End Sub, "usunąć z kolektora", DialogResult.No)
        Assert.StartsWith("Wystąpił błąd podczas wysyłania danych z bazy do kolektora", U2.Komunikaty.Last)
    End Sub

    <Fact>
    Public Sub Wyslij_wszystko_do_niepustego_kolektora_proponuje_skasowanie()
        Ustawienia()
        Baza(Wiersz(1, "5901234123457", "Woda", 10D, 2300))
        ' A program text with no letters gives 169-character records that end after the change
        ' date. The user answers the deletion question with its first button, so the old record
        ' goes before the new one is sent.
        Kolektor("PelmeRex ver.3.10", "produkty.txt", "1111111111111Stary" & vbLf)
        Dim U = Okno(Sub(F) Kliknij(F, "ButWyslijWszystko"))
        Assert.Equal(3, U.Komunikaty.Count)
        Assert.StartsWith("Wybrano wysłanie wszystkich towarów, a w kolektorze znajdują się już jakieś towary.", U.Komunikaty(0))
        Assert.Equal("Kasowanie zakończone powodzeniem", U.Komunikaty(1))
        Assert.Equal(Podsumowanie(1, 0), U.Komunikaty(2))
        Assert.Equal({Produkt("5901234123457").Substring(0, 13)}, Pamieci("produkty.txt").Select(Function(r) r.Substring(0, 13)))
        Assert.Equal(169, Produkt("5901234123457").Length)
    End Sub

    <Fact>
    Public Sub Wyslij_zmiany_wysyla_tylko_zmienione_takze_kody_krotkie_i_wazone()
        ' With weighed codes on, "200012300000?" is sent under its 12 characters without the "?".
        Ustawienia("Kody ważone", "Tak")
        Baza(Wiersz(1, "200012300000?", "Ser", 10D, 2300), Wiersz(2, "12345678", "Sok", 4D, 800))
        Kolektor("PelmeRex ver.3.52 PJE", "sn.txt", "KOL42")
        Dim U = Okno(Sub(F)
                         Kliknij(F, "ButWyslijWszystko")
                         ' Two sends of changes right after a full send find nothing changed, so
                         ' each reports (0, 0).
                         Kliknij(F, "ButWyslijZmiany")
                         Kliknij(F, "ButWyslijZmiany")
                         Wykonaj("UPDATE Towar SET CenaDet = 5 WHERE TowId = 2")
                         Kliknij(F, "ButWyslijZmiany")
                     End Sub)
        Assert.Equal({Podsumowanie(2, 0), Podsumowanie(0, 0), Podsumowanie(0, 0), Podsumowanie(0, 1)}, U.Komunikaty)
        ' The copy holds the date and the two records after the last run.
        Assert.Equal(3, Kopia().Length)
        Assert.Equal("5.40    ", Produkt("12345678").Substring(93, 8))
        Assert.Equal("Ser", Produkt("200012300000").Substring(13, 80).Trim)
    End Sub

    <Fact>
    Public Sub Metody_synchronizacji_wysylaja_zmiany_wlasnych_pol()
        ' For each method: does a change of stock, of purchase price, of name go out?
        Dim Oczekiwane As New Dictionary(Of String, Boolean()) From {
            {"RadioSyncWszystZmiany", {True, True, True}},
            {"RadioSyncZmianyPozaStanem", {False, True, True}},
            {"RadioSyncZmianyIstotneEtyk", {False, False, True}}}
        Ustawienia()
        Kolektor("PelmeRex ver.3.52 PJE", "sn.txt", "KOL42")
        For Each Metoda In Oczekiwane
            ' The database is rebuilt for every method, but the collector is not. From the second
            ' pass on, the full send meets a non-empty collector and the deletion box is answered
            ' No, which is why only the last three boxes are compared.
            Baza(Wiersz(1, "5901234123457", "Woda", 10D, 2300))
            Dim U = Okno(Sub(F)
                             ' Checking the radio button directly picks the method for this form
                             ' without touching the registry.
                             Pole(Of RadioButton)(F, Metoda.Key).Checked = True
                             Kliknij(F, "ButWyslijWszystko")
                             Wykonaj("UPDATE Istw SET StanMag = 11")
                             Kliknij(F, "ButWyslijZmiany")
                             Wykonaj("UPDATE Towar SET CenaEw = 6")
                             Kliknij(F, "ButWyslijZmiany")
                             Wykonaj("UPDATE Towar SET Nazwa = 'Woda gazowana'")
                             Kliknij(F, "ButWyslijZmiany")
                         End Sub, "usunąć z kolektora", DialogResult.No)
            Assert.Equal(Oczekiwane(Metoda.Key).Select(Function(w) Podsumowanie(0, If(w, 1, 0))), U.Komunikaty.Skip(U.Komunikaty.Count - 3))
        Next
    End Sub

    <Fact>
    Public Sub Kopia_z_pliku_tylko_gdy_jej_data_rowna_dacie_bazy_kolektora_inaczej_SEND_DB()
        Ustawienia()
        Baza(Wiersz(1, "5901234123457", "Woda", 10D, 2300), Wiersz(2, "5901234123458", "Sok", 4D, 800))
        Kolektor("PelmeRex ver.3.52 PJE", "sn.txt", "KOL42")
        Dim U = Okno(Sub(F)
                         Kliknij(F, "ButWyslijWszystko")
                         ' The copy is cut to its date and its first record. The date still
                         ' matches the collector's, so the program relies on the copy, takes Sok
                         ' as changed and sends it as one update.
                         File.WriteAllLines(Application.UserAppDataPath & "/Baza KOL42.txt", Kopia().Take(2))
                         Kliknij(F, "ButWyslijZmiany")
                         ' Now the copy's date differs from the collector's, so the program reads
                         ' the collector's records instead. Nothing differs, giving (0, 0), and
                         ' the copy is rewritten whole as 3 lines.
                         File.WriteAllLines(Application.UserAppDataPath & "/Baza KOL42.txt", {"2001-01-01 00:00:00"})
                         Kliknij(F, "ButWyslijZmiany")
                     End Sub)
        Assert.Equal({Podsumowanie(2, 0), Podsumowanie(0, 1), Podsumowanie(0, 0)}, U.Komunikaty)
        Assert.Equal(3, Kopia().Length)
    End Sub

    <Fact>
    Public Sub Wyslij_zmiany_do_pustego_kolektora_wysyla_wszystko()
        Ustawienia()
        Baza(Wiersz(1, "5901234123457", "Woda", 10D, 2300), Wiersz(2, "5901234123458", "Sok", 4D, 800))
        Kolektor("PelmeRex ver.3.52 PJE", "sn.txt", "KOL42")
        Dim U = Okno(Sub(F)
                         Kliknij(F, "ButWyslijWszystko")
                         ' A fresh, empty collector with the copy's own date passes the date
                         ' check, yet the send of changes still adds both products.
                         Kolektor("PelmeRex ver.3.52 PJE", "sn.txt", "KOL42", "data.txt", Kopia()(0))
                         Kliknij(F, "ButWyslijZmiany")
                     End Sub)
        Assert.Equal({Podsumowanie(2, 0), Podsumowanie(2, 0)}, U.Komunikaty)
        Assert.Equal(2, Pamieci("produkty.txt").Length)
    End Sub

    <Fact>
    Public Sub Zapytanie_towarow_stosuje_filtry_z_ustawien()
        ' First pass: only group Napoje, with names taken from the Skrót field where one is set.
        Ustawienia("Tow z wybranych grup", "Tak", "Użyj niestandardowej nazwy towaru", "Tak", "Pole niestandardowej nazwy towaru", "Skrót")
        Zaznacz("Napoje")
        Baza(Wiersz(1, "5901234123457", "Woda", 10D, 2300), Wiersz(2, "1234567", "Krótki", 1D, 2300), Wiersz(3, "200012300000?", "Ważony", 1D, 2300),
             Wiersz(4, "5901234123464", "Usunięty", 1D, 2300), Wiersz(5, "5901234123471", "Inna grupa", 1D, 2300), Wiersz(6, "5901234123488", "Hurtownia", 1D, 2300),
             Wiersz(7, "5901234123495", "Długa nazwa", 1D, 2300))
        Wykonaj("UPDATE Towar SET Aktywny = 0 WHERE TowId = 4")
        Wykonaj("UPDATE Towar SET AsId = 2 WHERE TowId = 5")
        Wykonaj("UPDATE Istw SET MagId = 2 WHERE TowId = 6")
        Wykonaj("UPDATE Towar SET Skrot = 'Woda 1l', CenaHurt = 8, CenaNoc = 9, CenaDod = 11 WHERE TowId = 1")
        ' Each extra code of product 1 carries a price level. Levels 1–4 give 10, 8, 9 and 11 plus
        ' 23%, which are 12.30, 9.84, 11.07 and 13.53, and level 7 gives 0.00.
        Wykonaj("INSERT INTO KodDod VALUES (1, '1000000000001', 1), (1, '1000000000002', 2), (1, '1000000000003', 3), (1, '1000000000004', 4), (1, '1000000000005', 7)")
        Kolektor("PelmeRex ver.3.52 PJE")
        Okno(Sub(F) Kliknij(F, "ButWyslijWszystko"))
        Dim Nazwy = Pamieci("produkty.txt").ToDictionary(Function(r) r.Substring(0, 13).Trim, Function(r) r.Substring(13, 80).Trim & " " & r.Substring(93, 8).Trim)
        ' Left out here are the 7-character short code, the weighed code, the inactive product 4,
        ' product 5 of group 2, and product 6, which has stock only in Hurtownia. Product 7 has no
        ' Skrót and keeps its Nazwa.
        Assert.Equal(New Dictionary(Of String, String) From {
                     {"5901234123457", "Woda 1l 12.30"}, {"1000000000001", "Woda 1l 12.30"}, {"1000000000002", "Woda 1l 9.84"},
                     {"1000000000003", "Woda 1l 11.07"}, {"1000000000004", "Woda 1l 13.53"}, {"1000000000005", "Woda 1l 0.00"},
                     {"5901234123495", "Długa nazwa 1.23"}}, Nazwy)
        ' Ustawienia resets everything first, so this pass has no group filter and no custom name.
        ' Short, weighed and inactive products are allowed and extra codes are off.
        Ustawienia("Kody krótkie", "Tak", "Kody ważone", "Tak", "Wyślij także usunięte", "Tak", "Kody dodatkowe", "Nie", "Pole niestandardowej nazwy towaru", "Nazwa; DROP TABLE Towar")
        Kolektor("PelmeRex ver.3.52 PJE")
        Okno(Sub(F) Kliknij(F, "ButWyslijWszystko"))
        ' Product 6 is still missing because it has no stock in Sklep, the warehouse set in the
        ' settings.
        Assert.Equal({"1234567", "200012300000", "5901234123457", "5901234123464", "5901234123471", "5901234123495"}, Pamieci("produkty.txt").Select(Function(r) r.Substring(0, 13).Trim).OrderBy(Function(k) k))
        ' With the custom name off, Woda's name comes from Nazwa whatever the field setting holds.
        Assert.StartsWith("Woda ", Produkt("5901234123457").Substring(13))
    End Sub

    <Fact>
    Public Sub Kody_dluzsze_niz_13_znakow_sa_zapisane_w_pliku_a_nie_wyslane()
        Ustawienia()
        ' The 14-character code is not sent, so only 1 product is added, and it appears in the
        ' log.
        Baza(Wiersz(1, "5901234123457", "Woda", 10D, 2300), Wiersz(2, "59012341234570", "Za długi", 4D, 800))
        Kolektor("PelmeRex ver.3.52 PJE")
        Dim Dziennik As String = Application.StartupPath & "/Inwent/Błędne_kody.txt"
        Directory.CreateDirectory(Path.GetDirectoryName(Dziennik))
        File.Delete(Dziennik)
        Assert.Equal({Podsumowanie(1, 0)}, Okno(Sub(F) Kliknij(F, "ButWyslijWszystko")).Komunikaty)
        Assert.Single(Pamieci("produkty.txt"))
        Assert.EndsWith(" - Za długi kod: 59012341234570 (Za długi )", File.ReadAllLines(Dziennik).Single)
    End Sub

    <Fact>
    Public Sub Wyslij_aktywne_wysyla_tylko_towary_na_urzadzenie()
        Ustawienia()
        Baza(Wiersz(1, "5901234123457", "Woda", 10D, 2300), Wiersz(2, "5901234123458", "Sok", 4D, 800))
        ' PoziomCen 1 keeps Sok out of this send, so Woda alone is added and carries "T" at offset
        ' 149.
        Wykonaj("UPDATE Towar SET PoziomCen = 1 WHERE TowId = 2")
        Kolektor("PelmeRex ver.3.52 PJE")
        Assert.Equal({Podsumowanie(1, 0)}, Okno(Sub(F) Kliknij(F, "ButWyslijAktywne")).Komunikaty)
        Assert.Equal("T", Produkt("5901234123457").Substring(149, 1))
    End Sub

    ''' <summary>
    ''' Two documents, with 2 and 1 positions, plus one print line make six lines, counted by the
    ''' collector as 6 transactions.
    ''' </summary>
    Private Const Dokumenty As String = "DOK|Inwentaryzacja|INW/1|2026-12-10" & vbLf & "POZ|5901234123457|5" & vbLf & "POZ|12345678|2.5" & vbLf &
        "DOK|PZ|PZ/7|2026-12-11" & vbLf & "POZ|5901234123457|1" & vbLf & "WYDR|etykiety|5901234123457|Woda|12.30|2" & vbLf

    <Fact>
    Public Sub Odbierz_zapisuje_dokumenty_i_kasuje_je_w_kolektorze()
        Ustawienia()
        Kolektor("PelmeRex ver.3.52 PJE", "dokumenty.txt", Dokumenty)
        Dim U = Okno(Sub(F)
                         Kliknij(F, "ButOdbierz")
                         Assert.Equal("0", Tekst(F, "LblIleTransakcji"))
                     End Sub)
        Assert.Equal({"Odczyt zakończony powodzeniem"}, U.Komunikaty)
        ' A document becomes a file in "nowe" named by type, number with "/" turned into "-", and
        ' date, with "Inwentaryzacja" shortened to "Inw.". Each position is written as code,
        ' comma, quantity. A WYDR line goes to "wydruki" as tab-separated fields in F plus its
        ' name.
        Assert.Equal("5901234123457,5" & vbCrLf & "12345678,2.5" & vbCrLf, File.ReadAllText(Katalog & "nowe/Inw. INW-1 2026-12-10.txt"))
        Assert.Equal("5901234123457,1" & vbCrLf, File.ReadAllText(Katalog & "nowe/PZ PZ-7 2026-12-11.txt"))
        Assert.Equal("5901234123457" & vbTab & "Woda" & vbTab & "12.30" & vbTab & "2" & vbCrLf, File.ReadAllText(Katalog & "wydruki/Fetykiety.txt"))
        Assert.Empty(Pamieci("dokumenty.txt"))
        ' A collector that fails the status check leaves the buttons working.
        Kolektor("Inwentaryzator ver.3.52 PJE")
        ' With an unsupported program the status check fails before reading, and the top panel
        ' must be enabled again afterwards.
        Okno(Sub(F)
                 Kliknij(F, "ButOdbierz")
                 Assert.True(Pole(Of Panel)(F, "PanelGora").Enabled)
             End Sub)
    End Sub

    <Fact>
    Public Sub Synchronizuj_odbiera_dokumenty_bez_komunikatow_i_wysyla_zmiany()
        ' With "Kasuj bez pytania" set to "Nie" the program asks before deleting, and No keeps all
        ' 6 lines in the collector. Woda is still sent as 1 new record.
        Ustawienia("Kasuj bez pytania", "Nie")
        Baza(Wiersz(1, "5901234123457", "Woda", 10D, 2300))
        Kolektor("PelmeRex ver.3.52 PJE", "dokumenty.txt", Dokumenty)
        Dim U = Okno(Sub(F) Kliknij(F, "ButSynchronizuj"), "Czy usunąć te dane", DialogResult.No)
        Assert.Equal(2, U.Komunikaty.Count)
        Assert.StartsWith("Dane zostały odczytane z kolektora i zapisane na dysku.", U.Komunikaty(0))
        Assert.Equal(Podsumowanie(1, 0), U.Komunikaty(1))
        Assert.True(File.Exists(Katalog & "nowe/PZ PZ-7 2026-12-11.txt"))
        Assert.Equal(6, Pamieci("dokumenty.txt").Length)
        Assert.Single(Pamieci("produkty.txt"))
    End Sub

    <Fact>
    Public Sub Kasuj_baze_czysci_towary_kolektora_po_pytaniu()
        Ustawienia()
        Kolektor("PelmeRex ver.3.52 PJE", "produkty.txt", "1111111111111Stary" & vbLf, "data.txt", "2026-12-01 10:00:00")
        Dim U = Okno(Sub(F)
                         Kliknij(F, "ButKasujBaze")
                         Assert.Equal("0", Tekst(F, "LblIleTowarow"))
                     End Sub)
        Assert.Equal(2, U.Komunikaty.Count)
        Assert.Equal("Czy na pewno chcesz skasować bazę danych w pamięci kolektora?" & vbLf & "Liczba towarów: 1", U.Komunikaty(0))
        Assert.Equal("Kasowanie zakończone powodzeniem", U.Komunikaty(1))
        Assert.Empty(Pamieci("produkty.txt"))
        Assert.Equal({"2000-01-01 00:00:00"}, Pamieci("data.txt"))
    End Sub

    <Fact>
    Public Sub Kasuj_dokumenty_czysci_dokumenty_kolektora_po_pytaniu()
        Ustawienia()
        Kolektor("PelmeRex ver.3.52 PJE", "dokumenty.txt", Dokumenty)
        Dim U = Okno(Sub(F) Kliknij(F, "ButKasujDokumenty"))
        Assert.Equal({"Czy na pewno chcesz skasować dokumenty w pamięci kolektora?" & vbLf & "Liczba transakcji (dokumentów i ich pozycji): 6", "Kasowanie zakończone powodzeniem"}, U.Komunikaty)
        Assert.Empty(Pamieci("dokumenty.txt"))
    End Sub

    <Fact>
    Public Sub Wyslij_EDI_wysyla_naglowek_i_pozycje_pliku()
        Ustawienia()
        ' "PJ" lacks E, so the EDI send is refused with one box before any file is asked for.
        Kolektor("PelmeRex ver.3.52 PJ")
        File.WriteAllText(KatalogEdi & "faktura.txt", "NIPWystawcy:1234567890" & vbCrLf & "Data:2026-12-10" & vbCrLf & "NrDok:FV/1/2026" & vbCrLf &
                          "NazwaWystawcy:Hurtownia Łódź" & vbCrLf & "Linia:Kod{5901234123457}Ilosc{2}" & vbCrLf & "Linia:Kod{12345678}Ilosc{1.5}" & vbCrLf)
        Assert.Equal({"Program w kolektorze nie obsługuje EDI" & vbLf & "Zaktualizuj oprogramowanie kolektora."}, Okno(Sub(F) Kliknij(F, "ButWyslijEdi")).Komunikaty)
        Kolektor("PelmeRex ver.3.52 PJE")
        ' The String() value makes the user pick this file in the dialog; its key text is not
        ' used.
        Dim U = Okno(Sub(F) Kliknij(F, "ButWyslijEdi"), "pliki", {KatalogEdi & "faktura.txt"})
        Assert.Equal({"Wysłanie plików EDI zakończone pomyślnie"}, U.Komunikaty)
        ' The header carries the document number 001, the NIP padded to 13, the date, the number
        ' padded to 20 and the issuer padded to 40. Each position carries the document number, the
        ' code padded to 13 and the quantity padded to 8, followed by B.
        Assert.Equal({"ADD-TRA-EX3:001  21234567890   2026-12-10FV/1/2026           " & "Hurtownia Łódź".PadRight(40),
                      "ADD-DB-EX4:0015901234123457" & "2       B", "ADD-DB-EX4:00112345678     " & "1.5     B"}, Pamieci("edi.txt"))
        ' A position the full collector refuses is reported, and the send is not called successful.
        Kolektor("PelmeRex ver.3.52 PJE", 120)
        U = Okno(Sub(F) Kliknij(F, "ButWyslijEdi"), "pliki", {KatalogEdi & "faktura.txt"})
        Assert.Equal({BladZapisu}, U.Komunikaty)
    End Sub

    <Fact>
    Public Sub Wyslij_EDI_scala_pliki_sumuje_kody_czyta_strone_852_i_zglasza_bledy()
        Ustawienia()
        ' One header is already held, so the new merged document is numbered 002.
        Dim Istniejacy As String = "ADD-TRA-EX3:001  0" & "".PadRight(83)
        Kolektor("PelmeRex ver.3.52 PJE", "edi.txt", Istniejacy & vbLf)
        ' a.txt is written in code page 852 with its TypPolskichLiter line, and Łódź must come
        ' back intact in the header.
        File.WriteAllBytes(KatalogEdi & "a.txt", Text.Encoding.GetEncoding(852).GetBytes("TypPolskichLiter:LA" & vbCrLf & "NIPWystawcy:111" & vbCrLf & "Data:2026-12-11" & vbCrLf &
                           "NrDok:FV/2" & vbCrLf & "NazwaWystawcy:Hurtownia Łódź" & vbCrLf & "Linia:Kod{5901234123457}Ilosc{2,5}" & vbCrLf &
                           "Linia:kod{5901234123457}ilosc{1.5}" & vbCrLf & "Linia:Kod{59012341234570}Ilosc{1}" & vbCrLf))
        File.WriteAllText(KatalogEdi & "b.txt", "NrDok:FV/3" & vbCrLf & "NazwaWystawcy:Sklep Ćma" & vbCrLf & "Linia:Kod{12345678}Ilosc{3}" & vbCrLf)
        File.WriteAllText(KatalogEdi & "brak.txt", "Linia:Kod{12345678}Ilosc{3}" & vbCrLf)
        ' The first box, asking whether to send the remaining files, gets its first button, Yes.
        ' The merge question gets Yes too.
        Dim U = Okno(Sub(F) Kliknij(F, "ButWyslijEdi"), "pliki", {KatalogEdi & "a.txt", KatalogEdi & "b.txt", KatalogEdi & "brak.txt"}, "scalić", DialogResult.Yes)
        Assert.Equal(3, U.Komunikaty.Count)
        ' a.txt's 14-character code and brak.txt, which has no header, are both listed as invalid.
        Assert.Equal("Wykryno nieprawidłowe lub nieobsługiwane pliki EDI:" & vbLf & "DokumentEdi: FV/2 od: Hurtownia Łódź" & vbLf &
                     "59012341234570, ilość: 1" & vbLf & "brak.txt" & vbLf & vbLf & "Czy chcesz teraz wysłać do kolektora pozostałe pliki?", U.Komunikaty(0))
        Assert.StartsWith("Czy chcesz scalić wybrane pliki", U.Komunikaty(1))
        ' The merged header takes a.txt's NIP, date and issuer and puts "MIX-" before its number.
        ' The same code in either letter case sums to 2,5 + 1.5 = 4, and b.txt adds 12345678 with
        ' 3.
        Assert.Equal({Istniejacy, "ADD-TRA-EX3:002  2111          2026-12-11MIX-FV/2            " & "Hurtownia Łódź".PadRight(40),
                      "ADD-DB-EX4:0025901234123457" & "4       B", "ADD-DB-EX4:00212345678     " & "3       B"}, Pamieci("edi.txt"))
    End Sub

    <Fact>
    Public Sub Panel_wysuwany_i_lista_grup_wlaczana_przyciskiem_radiowym()
        Ustawienia()
        Baza()
        Okno(Sub(F)
                 Dim Panel = Pole(Of Panel)(F, "PanelWysuwany")
                 Dim Lewa As Integer = Panel.Left
                 ' Each press of ButWysun flips its text and moves the panel, left and then back
                 ' to its start.
                 Kliknij(F, "ButWysun")
                 Assert.Equal(">", Tekst(F, "ButWysun"))
                 Assert.True(Panel.Left < Lewa)
                 Kliknij(F, "ButWysun")
                 Assert.Equal("<", Tekst(F, "ButWysun"))
                 Assert.Equal(Lewa, Panel.Left)
                 Assert.False(Pole(Of CheckedListBox)(F, "CheckedListaGrup").Enabled)
                 ' Checking RadioTowZGrup is what enables the group list.
                 Pole(Of RadioButton)(F, "RadioTowZGrup").Checked = True
                 Assert.True(Pole(Of CheckedListBox)(F, "CheckedListaGrup").Enabled)
             End Sub)
    End Sub
End Class
