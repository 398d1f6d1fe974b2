Imports System.IO
Imports RenriTec

''' <summary>The rules the jobs rest on, called on the programs' own forms.</summary>
Public Class TestyZasad

    <Fact>
    Public Sub Pola_rekordu_maja_swoje_szerokosci_w_obu_programach()
        NaWatkuOkna(Sub()
                        Dim F As New FormWeWy
                        ' A tab and a run of four spaces each become one space, and "a b c" is
                        ' then padded on the right to width 6.
                        Assert.Equal("a b c ", F.Txt("a" & vbTab & "b    c", 6))
                        Assert.Equal("abcd", F.Txt("abcdef", 4))
                        ' Txt0 pads with zeros on the left, and a value that is too long keeps its
                        ' last five digits, so "123456" gives "23456".
                        Assert.Equal("00123", F.Txt0("123", 5))
                        Assert.Equal("23456", F.Txt0("123456", 5))
                        ' TxtR aligns to the right and keeps the rightmost characters when the
                        ' text is too long, while TxtL keeps the leftmost.
                        Assert.Equal("  12", F.TxtR("12", 4))
                        Assert.Equal("345", F.TxtR("12345", 3))
                        Assert.Equal("ab  ", F.TxtL("ab", 4))
                        Assert.Equal("abc", F.TxtL("abcdef", 3))
                        Assert.Equal("1.50  ", F.Num2(1.5D, 6))
                        ' With width 8, Num2 keeps the eight leading digits of 12345678.9 and
                        ' drops the fraction.
                        Assert.Equal("12345678", F.Num2(12345678.9D, 8))
                        Assert.Equal("2.500   ", F.Num3(2.5D, 8))
                        ' Without a width, NumA writes no trailing zeros; with a width, it pads on
                        ' the right.
                        Assert.Equal("4", F.NumA(4D))
                        Assert.Equal("1234.5", F.NumA(1234.5D))
                        Assert.Equal("2.75    ", F.NumA(2.75D, 8))
                        ' The second program's form must format numbers and text the same way.
                        Dim F1 As New PelmeRexTx.Form1
                        Assert.Equal("12.50   ", F1.Num(12.5D, 8))
                        Assert.Equal("0.125   ", F1.Num3(0.125D, 8))
                        ' The leading space is dropped and the CR LF pair becomes a single space.
                        Assert.Equal("a b ", F1.Txt(" a" & vbCrLf & "b ", 4))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Numbers each line from 1 with a colon, joins the lines with CR and ends with an
    ''' "OK-SEND-TRA" line, so {"A","B"} becomes "1:A", CR, "2:B", CR, "OK-SEND-TRA", CR. The target
    ''' folders and mode are set by reflection before the reading is processed.
    ''' </summary>
    Private Shared Function Odczyt(ByVal EDI As Boolean, ByVal ParamArray Linie() As String) As Boolean
        Dim Wynik As Boolean
        NaWatkuOkna(Sub()
                        Dim F As New FormWeWy
                        UstawPole(F, "Katalog", Katalog)
                        UstawPole(F, "KatalogEdi", KatalogEdi)
                        UstawPole(F, "ImportPrzezEDI", EDI)
                        Wynik = F.PrzetworzOdczyt(String.Join(vbCr, Linie.Select(Function(l, i) (i + 1) & ":" & l)) & vbCr & "OK-SEND-TRA" & vbCr)
                    End Sub)
        ' Wynik carries the result out of the delegate passed to NaWatkuOkna.
        Return Wynik
    End Function

    <Fact>
    Public Sub Odczyt_dokumentow_nazywa_pliki_wg_rodzaju_i_nie_nadpisuje_istniejacych()
        Ustawienia()
        Directory.CreateDirectory(Katalog & "nowe")
        ' The same batch is read twice, so the second pass must not overwrite the files from the
        ' first.
        For i As Integer = 1 To 2
            Assert.True(Odczyt(False, "DOK|Inwent|I/1|d", "POZ|1|1", "DOK|PZ|P/1|d", "POZ|2|2", "DOK|ROZB|R 1|d", "POZ|3|3", "DOK|Wlasny|W:1|d", "POZ|4|4", "DOK|Nieznany|X|d", "POZ|5|5"))
        Next
        ' The kinds Inwent and ROZB get their own prefixes, PZ keeps its name and Wlasny gets
        ' none, while the unknown kind writes no file. "/" becomes "-", ":" becomes ";", and
        ' repeated names get a " - kopia 1" suffix. Ordinal ordering keeps the comparison stable.
        Assert.Equal({"Inw. I-1 d - kopia 1.txt", "Inw. I-1 d.txt", "PZ P-1 d - kopia 1.txt", "PZ P-1 d.txt", "Rozbieżność R 1 d - kopia 1.txt", "Rozbieżność R 1 d.txt", "W;1 d - kopia 1.txt", "W;1 d.txt"},
                     Directory.GetFiles(Katalog & "nowe").Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n, StringComparer.Ordinal))
        ' Each position is written as its two fields joined by a comma, followed by CR LF.
        Assert.Equal("4,4" & vbCrLf, File.ReadAllText(Katalog & "nowe/W;1 d.txt"))
    End Sub

    <Fact>
    Public Sub Odczyt_dokumentow_w_trybie_EDI_pisze_linie_EDI_a_bledna_numeracja_nic_nie_zapisuje()
        Ustawienia()
        ' In EDI mode the file goes to KatalogEdi with a "Doc_" prefix, and each position becomes
        ' a Kod/Ilosc line.
        Assert.True(Odczyt(True, "DOK|PZ|P/1|d", "POZ|5901234123457|2.5"))
        Assert.Equal("Linia:Kod{5901234123457}Ilosc{2.5}" & vbCrLf, File.ReadAllText(KatalogEdi & "Doc_PZ P-1 d.txt"))
        NaWatkuOkna(Sub()
                        Dim F As New FormWeWy
                        UstawPole(F, "KatalogEdi", KatalogEdi)
                        UstawPole(F, "ImportPrzezEDI", True)
                        ' The line numbers jump from 1 to 3, so the reading is rejected.
                        Assert.False(F.PrzetworzOdczyt("1:DOK|PZ|P/2|d" & vbCr & "3:POZ|1|1" & vbCr & "OK-SEND-TRA" & vbCr))
                    End Sub)
        ' Only the file from the valid reading exists, so the rejected batch wrote nothing.
        Assert.Single(Directory.GetFiles(KatalogEdi))
    End Sub

    <Fact>
    Public Sub Numery_dokumentow_EDI_w_kolektorze_wymagaja_kolejnej_numeracji()
        NaWatkuOkna(Sub()
                        Dim F As New FormWeWy
                        Dim Numery As New ArrayList
                        ' The three leading digits of each line are collected as numbers, so 001
                        ' and 005 give 1 and 5, and the "-EX3" trailer is accepted.
                        Assert.True(F.SprawdzOdczytEDI("1:001  2xyz" & vbCr & "2:005  1abc" & vbCr & "OK-SEND-TRA-EX3" & vbCr, Numery))
                        Assert.Equal({1, 5}, Numery.Cast(Of Integer))
                        ' Line numbers that skip a value fail, and so does a non-numeric number.
                        Assert.False(F.SprawdzOdczytEDI("1:001" & vbCr & "3:002" & vbCr, New ArrayList))
                        Assert.False(F.SprawdzOdczytEDI("1:0x" & vbCr, New ArrayList))
                        ' Text containing Polish diacritics passes the check and plain ASCII text
                        ' fails.
                        Assert.True(CBool(Wywolaj(F, "CzyStandardZnakowWindows", "zażółć")))
                        Assert.False(CBool(Wywolaj(F, "CzyStandardZnakowWindows", "zazolc")))
                    End Sub)
    End Sub

    <Fact>
    Public Sub Ustawienia_grupy_brakujacej_pod_nowa_nazwa_czytane_sa_spod_starej_nazwy_programu()
        Ustawienia()
        ' This value exists only under the old program key, so it must be found there as a
        ' fallback.
        Dim Stary = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\PELRIMEX\\CPT-8x00 PRO - PC-Market\\Stara")
        Stary.SetValue("X", "stara")
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\PELRIMEX\\CPT-8x00 PRO - PC-Market\\Konfiguracja").SetValue("Baza", "stara")
        NaWatkuOkna(Sub()
                        For Each F As Object In {New FormWeWy, New PelmeRexTx.Form1}
                            Assert.Equal("stara", Wywolaj(F, "OdczytParam", "Stara", "X", "d"))
                            Assert.Equal("d", Wywolaj(F, "OdczytParam", "Stara", "Y", "d"))
                            ' For Baza in Konfiguracja, the value from the old key is not used.
                            Assert.Equal("pcmarket", Wywolaj(F, "OdczytParam", "Konfiguracja", "Baza", "d"))
                            Assert.Equal("d", Wywolaj(F, "OdczytParam", "Konfiguracja", "Y", "d"))
                        Next
                    End Sub)
    End Sub

    <Fact>
    Public Sub Szyfrowanie_odszyfrowuje_zaszyfrowane_haslo_a_na_tekst_jawny_rzuca_wyjatek()
        ' Polish characters must survive the round trip through Encrypt and Decrypt.
        Dim Sz As New Szyfrowanie
        Dim Szyfr As String = Sz.Encrypt("hasło Źdźbło 123")
        Assert.NotEqual("hasło Źdźbło 123", Szyfr)
        Assert.Equal("hasło Źdźbło 123", Sz.Decrypt(Szyfr))
        ' Text that was not produced by Encrypt makes Decrypt throw, and any exception type is
        ' accepted.
        Assert.ThrowsAny(Of Exception)(Function() Sz.Decrypt("kolektor"))
    End Sub
End Class
