Imports System.IO.Ports
Imports System.IO

Partial Public Class FormWeWy
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Queries the collector with STATUS and shows its serial number, program, record, transaction
    ''' and free-memory counts and dates on the form labels. It sets ProducentWbazie, JM2Wbazie and
    ''' EdiObsluga from the program name, stores the database date in DataBazyDanychKolekt, and may
    ''' offer to set the collector's clock. It returns True only when the OK-STATUS marker arrives
    ''' and the program name is one of the accepted families. Odbierz and Wyslij read the labels it
    ''' fills.
    ''' </summary>
    Private Function StatusKolektora() As Boolean
        PolaczComISprawdz()
        Dim RecievedData As String
        Dim OK As Boolean = False
        Dim TransR As String()
        Dim BuforKomendy As Byte() 'tablica bajtow do wysylania komend

        Try
            If Not SerialPortCom.IsOpen Then
                UstawComa() ' glowna konfiguracja obslugi portu COM
                SerialPortCom.Open() 'otwieranie portu COM
            End If

            ' The command ends with CR, like every command sent to the collector in these files.
            BuforKomendy = System.Text.Encoding.Default.GetBytes("STATUS" & vbCr) 'wypraszam kolektor w zestawie znakow Default
            SerialPortCom.Write(BuforKomendy, 0, BuforKomendy.Length)

            RecievedData = ""
            ' The wait is at most 1000 passes of a 10 ms sleep, so at least about 10 seconds. Data
            ' that keeps arriving does not extend it. Text from separate reads is joined, so a
            ' marker split across reads is still found.
            For j As Integer = 0 To 999
                Do While SerialPortCom.BytesToRead > 0
                    RecievedData = RecievedData & SerialPortCom.ReadExisting() 'jak zaczal wysylac dane, to czekam dalej az sie wyslaja
                Loop
                If RecievedData.IndexOf("OK-STATUS") >= 0 Then
                    OK = True
                    Exit For
                End If
                Threading.Thread.Sleep(10)
            Next

            ' Without the marker nothing is parsed and the labels keep their previous values.
            If Not OK Then
                MessageBox.Show("Brak komunikacji z kolektorem", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            '---------------
            'analizuje dane
            TransR = RecievedData.Split(vbCr)
            ' A value of -1 stands for "not reported". It is shown as "---" below.
            Dim NazwaER As String = ""           'nazwa programu
            Dim ID_S_N As String = "---"            'numer seryjny kolektora
            Dim Licz_Prog_Rekord As Integer = -1    'liczba rekordow w kolektorze
            Dim Licz_Prog_Tran As Integer = -1      'liczba transakcji w kolektorze
            Dim Licz_Wolne As Integer = -1          'liczba wolnych bajtow pamieci
            Dim DataSystKolekt As DateTime = Nothing 'data i czas systemowy kolektora
            Dim DataBazyDanychKoleK As String = ""  'Data bazy danych w kolektorze
            Dim DataSystemowaER As String = ""      'system date
            Dim GodzinaSystemowaER As String = ""   'system time
            ' The split limit of 2 keeps colons inside the value. For example, "System
            ' time:12:30:05" gives the key "System time" and the value "12:30:05".
            Dim Rozdzielacz(0) As Char
            Rozdzielacz(0) = ":"
            Dim TAbER As String()
            For Each Aws As String In TransR
                ' A line with no colon has no TAbER(1), and a count that CInt cannot convert also
                ' throws. Either way the exception is swallowed and only that line is skipped, so
                ' a count that fails keeps -1.
                Try
                    TAbER = Aws.Split(Rozdzielacz, 2)
                    If TAbER(0) = "S/N" Then
                        ID_S_N = TAbER(1)
                    ElseIf TAbER(0) = "Program" Then
                        NazwaER = TAbER(1)
                    ElseIf TAbER(0) = "Records DB" Then
                        Licz_Prog_Rekord = CInt(TAbER(1))
                    ElseIf TAbER(0) = "Transactions" Then
                        Licz_Prog_Tran = CInt(TAbER(1))
                    ElseIf TAbER(0) = "Free mem." Then
                        Licz_Wolne = CInt(TAbER(1))
                    ElseIf TAbER(0) = "Date DB" Then
                        DataBazyDanychKoleK = TAbER(1)
                    ElseIf TAbER(0) = "System date" Then
                        DataSystemowaER = TAbER(1)
                    ElseIf TAbER(0) = "System time" Then
                        GodzinaSystemowaER = TAbER(1)
                    End If
                Catch ex As Exception
                End Try
            Next
            ' A missing Program line stops the method here, before any label is updated.
            If NazwaER = "" Then
                MessageBox.Show("Nie rozponano wersji oprogramowania w kolektorze", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            If ID_S_N <> "" Then LblNumerSeryjny.Text = ID_S_N
            LblWersjaProgramu.Text = NazwaER

            ' Only names containing one of these three family strings are accepted. A name like
            ' "PelmeRex ver.1" is rejected, although it has already been shown in
            ' LblWersjaProgramu.
            If NazwaER.IndexOf("PCM ver.2") = -1 And
                NazwaER.IndexOf("PelmeRex ver.2") = -1 And
                NazwaER.IndexOf("PelmeRex ver.3") = -1 Then
                MessageBox.Show("Nieobsługiwana wersja oprogramowania w kolektorze", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            Dim i1 As Integer
            Dim i2 As Integer
            Dim i3 As Integer
            ' The check above guarantees "ver." is present, so i1 is not -1. Each flag below
            ' depends on a letter found at or after "ver.". For example, with "PelmeRex ver.3PJ",
            ' i1 is 9, "P" is found at 14 and "J" at 15, and "E" is not found (-1). The result is
            ' ProducentWbazie and JM2Wbazie True and EdiObsluga False. Wyslij appends the producer
            ' and second-unit fields to each record only when the matching flag is set.
            i1 = NazwaER.IndexOf("ver.")
            i2 = NazwaER.IndexOf("P", i1)
            If i2 > 2 Then
                ProducentWbazie = True 'dane producenta sa w bazie
            Else
                ProducentWbazie = False 'nie ma danych producenta w bazie
            End If

            i2 = NazwaER.IndexOf("J", i1)
            If i2 > 2 Then
                JM2Wbazie = True 'jest druga jednostka miary w bazie
            Else
                JM2Wbazie = False 'nie ma drugiej jednostki miary w bazie
            End If

            i3 = NazwaER.IndexOf("E", i1)
            If i3 > 2 Then
                EdiObsluga = True 'obsluga edi
            Else
                EdiObsluga = False
            End If

            ' When parsing fails, TryParse leaves the default date, year 1. The Year > 2000 tests
            ' below then show "---". DataBazyDanychKolekt is a class field, so its value outlives
            ' this call.
            Date.TryParse(DataBazyDanychKoleK, DataBazyDanychKolekt)
            Date.TryParse(DataSystemowaER & " " & GodzinaSystemowaER, DataSystKolekt)

            LblNumerSeryjny.Text = ID_S_N
            ' IIf evaluates both branches, and the chosen Integer or String is converted to the
            ' label text. Wyslij and Odbierz later compare LblIleTowarow and LblIleTransakcji with
            ' "0".
            LblWolnaPamiec.Text = IIf(Licz_Wolne >= 0, Licz_Wolne, "---")
            LblIleTowarow.Text = IIf(Licz_Prog_Rekord >= 0, Licz_Prog_Rekord, "---")
            LblIleTransakcji.Text = IIf(Licz_Prog_Tran >= 0, Licz_Prog_Tran, "---")
            LblDataBazyDanychKolekt.Text = IIf(Year(DataBazyDanychKolekt) > 2000, DataBazyDanychKolekt.ToString("yyyy-MM-dd HH:mm:ss"), "---")
            LblDataSystKolektora.Text = IIf(Year(DataSystKolekt) > 2000, DataSystKolekt.ToString("yyyy-MM-dd HH:mm:ss"), "---")

            ' This triggers when the clocks differ by more than 2 minutes either way. An unparsed
            ' date (year 1) always takes the first branch, so the user is asked as well.
            If DataSystKolekt.AddMinutes(2) < Now() OrElse DataSystKolekt.AddMinutes(-2) > Now() Then
                If MessageBox.Show("Czas systemowy kolektora różni się od czasu w komputerze." & vbCrLf &
                       "Czy zaktualizować czas w kolektorze?", "Uwaga", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                    ' The date and time are sent as two commands. Each is followed by a 1-second
                    ' pause before anything else is written to the port.
                    BuforKomendy = System.Text.Encoding.Default.GetBytes("SYS-DATE:" & Now.ToString("yyyy-MM-dd") & vbCr)
                    SerialPortCom.Write(BuforKomendy, 0, BuforKomendy.Length) 'Data
                    Threading.Thread.Sleep(1000)
                    BuforKomendy = System.Text.Encoding.Default.GetBytes("SYS-TIME:" & Now.ToString("HH:mm:ss") & vbCr)
                    SerialPortCom.Write(BuforKomendy, 0, BuforKomendy.Length) 'Czas
                    Threading.Thread.Sleep(1000)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Błąd otwarcia portu" & vbCrLf & ex.Message, "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return OK
    End Function
    ''' <summary>
    ''' Documents are read without confirmation messages, then only changed products are sent. The
    ''' port is left open for Wyslij.
    ''' </summary>
    Private Sub ButSynchronizuj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSynchronizuj.Click
        Odbierz(False)
        Wyslij(TypTransmisji.Zmiany, JakieTowary.WgKonfiguracji)
    End Sub
    Private Sub ButOdbierz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOdbierz.Click
        Odbierz(True)

        ' Odbierz does not close the port, so it is closed here for a receive-only run.
        If SerialPortCom.IsOpen Then SerialPortCom.Close() 'zamykanie portu COM
    End Sub
    ''' <summary>
    ''' Ensures the output folders exist, then reads transactions from the collector and writes them
    ''' to files through PrzetworzOdczyt. Afterwards it optionally erases them from the collector
    ''' and refreshes the status. Katalog is used as a prefix with no separator added, so it must
    ''' end with a backslash for "nowe", "stare" and "wydruki" to become its subfolders.
    ''' </summary>
    Private Sub Odbierz(ByVal WyswietlajKomunikaty As Boolean)
        'czy jest katalog na dane z inwentaryzatora
        If ImportPrzezEDI Then
            ' In EDI mode only KatalogEdi is created; otherwise Katalog must already exist. In
            ' both modes the "wydruki" folder under Katalog is needed for WYDR lines.
            If Not Directory.Exists(KatalogEdi) Then
                Try
                    Directory.CreateDirectory(KatalogEdi)
                Catch ex As Exception
                    MessageBox.Show("Katalog dla plików EDI nie istnieje:" & vbCrLf & KatalogEdi & vbCrLf & "i nie można go utworzyć",
                                     "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End Try
            End If
        Else
            If Not Directory.Exists(Katalog) Then
                MessageBox.Show("Katalog dla plików z inwentaryzatora nie istnieje:" & vbCrLf & Katalog,
                                 "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If Not Directory.Exists(Katalog & "nowe") Then
                Try
                    Directory.CreateDirectory(Katalog & "nowe")
                Catch ex As Exception
                    MessageBox.Show("Błąd przy tworzeniu katalogu " & Katalog & "nowe",
                                     "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End Try
            End If
            If Not Directory.Exists(Katalog & "stare") Then
                Try
                    Directory.CreateDirectory(Katalog & "stare")
                Catch ex As Exception
                    MessageBox.Show("Błąd przy tworzeniu katalogu " & Katalog & "stare",
                                     "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End Try
            End If
        End If
        If Not Directory.Exists(Katalog & "wydruki") Then
            Try
                Directory.CreateDirectory(Katalog & "wydruki")
            Catch ex As Exception
                MessageBox.Show("Błąd przy tworzeniu katalogu " & Katalog & "wydruki",
                                 "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End Try
        End If
        ' Every Exit Sub above comes before this call, and every path after it reaches OdBlokujBut
        ' at the end. Blocking and unblocking therefore stay paired.
        BlokujBut()

        PolaczComISprawdz()

        'sprawdzanie transmisji kolektora i poprawności numeru seryjnego
        If StatusKolektora() Then

            ' The test relies on the label text set by StatusKolektora. A count of "---" is not
            ' "0", so reading is still attempted.
            If LblIleTransakcji.Text = "0" Then
                If WyswietlajKomunikaty Then MessageBox.Show("Brak dokumentów do odczytu w pamięci kolektora.", "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else

                'pobieranie danych z kolektora
                Try
                    If Not SerialPortCom.IsOpen Then
                        UstawComa() ' glowna konfiguracja obslugi portu COM
                        SerialPortCom.Open() 'otwieranie portu COM
                    End If

                    'inicializacja odbioru i odczyt
                    SerialPortCom.Encoding = System.Text.Encoding.Default
                    LblRodzajTransm.Text = "Odbieranie danych - transmisja w toku"
                    ProgressBar1.Style = ProgressBarStyle.Marquee

                    Dim BuforKomendy As Byte() 'tablica bajtow do wysylania komend
                    BuforKomendy = System.Text.Encoding.Default.GetBytes("SEND-TRA" & vbCr) 'wypraszam Tran w zestawie znakow Default
                    SerialPortCom.Write(BuforKomendy, 0, BuforKomendy.Length)
                    Dim RecievedData As String = ""
                    Dim i1 As Integer
                    Dim IsOK As Boolean = False
                    ' Resetting i1 whenever data arrives means the loop ends only after 100 idle
                    ' passes with no new bytes (at least about 1 second), or when the end marker
                    ' appears. A long transfer is not cut off while it is still streaming.
                    For i1 = 0 To 99
                        Do While SerialPortCom.BytesToRead > 0
                            RecievedData = RecievedData & SerialPortCom.ReadExisting() 'jak zaczal wysylac dane, to czekam dalej az sie wyslaja
                            i1 = 0
                        Loop
                        If RecievedData.IndexOf("OK-SEND-TRA") >= 0 Then
                            IsOK = True
                            Exit For
                        End If
                        Threading.Thread.Sleep(10)
                    Next

                    If IsOK Then
                        ' Erasing is offered only after every line has passed PrzetworzOdczyt's
                        ' checks and been written. Data that fails verification is never deleted
                        ' from the collector.
                        If PrzetworzOdczyt(RecievedData) Then
                            Me.BringToFront()
                            Me.Activate()

                            LblRodzajTransm.Text = ""
                            If KasujBezPytania Then
                                LblRodzajTransm.Text = "Kasowanie danych"
                                KasujDokumenty(False)
                            Else
                                If MessageBox.Show("Dane zostały odczytane z kolektora i zapisane na dysku." & vbCrLf &
                                                    "Czy usunąć te dane z pamięci kolektora?", "Uwaga", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                                    LblRodzajTransm.Text = "Kasowanie danych"
                                    KasujDokumenty(False)
                                End If
                            End If
                            ' Refreshes the labels so the transaction count reflects any erase.
                            StatusKolektora()

                            LblRodzajTransm.Text = ""
                            If WyswietlajKomunikaty Then MessageBox.Show("Odczyt zakończony powodzeniem", "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            MessageBox.Show("W odczytanych danych występują błędy. Proszę ponowić odczyt.", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    Else
                        MessageBox.Show("Brak komunikacji z kolektorem", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If


                Catch ex As Exception
                    MessageBox.Show("Błąd otwarcia portu" & vbCrLf & ex.Message, "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            End If
        End If

        OdBlokujBut()
        LblRodzajTransm.Text = ""
        ProgressBar1.Style = ProgressBarStyle.Blocks
    End Sub
    ''' <summary>
    ''' Parses the reply to SEND-TRA. Each line has the form "n:TYPE|field|field…", with n counting
    ''' from 1. It returns False when the numbering breaks or any write throws. Files written before
    ''' a failure remain on disk.
    ''' </summary>
    Public Function PrzetworzOdczyt(ByVal Tresc As String) As Boolean
        Dim OK As Boolean = True
        Dim RecievedData As String = Tresc
        Dim RecievedDataTA As String()
        ' A reply split on CR gives empty entries, which are skipped, as is the end marker. Both
        ' passes below skip the same two entries.
        RecievedDataTA = RecievedData.Split(vbCr) 'rozbijam moj odczyt na tablice linii

        'wstepna weryfikacja
        Try
            LblRodzajTransm.Text = "Odbieranie danych - weryfikacja"
            Dim i As Integer = 0
            Dim Rozdz(0) As Char
            Dim Rozbity As String()
            Rozdz(0) = ":"
            For Each wsk As String In RecievedDataTA
                ' First pass: line numbers must run 1, 2, 3… with no gaps. For example, lines
                ' numbered 1, 2 and 4 fail at the third line (i = 3). A line without a number
                ' makes CInt throw, which is also caught as failure.
                If wsk <> "OK-SEND-TRA" And wsk <> "" Then
                    Rozbity = wsk.Split(Rozdz, 2)
                    i = i + 1
                    If i <> CInt(Rozbity(0)) Then
                        OK = False
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            OK = False
        End Try

        If OK Then
            LblRodzajTransm.Text = "Odbieranie danych - zapis dokumentów"
            Dim fs As FileStream = Nothing
            Dim IsFileOpen As Boolean = False
            Dim LicznikLinii As Integer = 0
            Dim LicznikDoków As Integer = 0
            Dim LicznikPozycji As Integer = 0
            ' Document files go to Katalog\nowe, or with EDI to KatalogEdi with a "Doc_" name
            ' prefix.
            Dim BasePath As String = Katalog & "nowe\"
            If ImportPrzezEDI Then BasePath = KatalogEdi & "Doc_"
            Try
                Dim Rozdzielacz(0) As Char
                Rozdzielacz(0) = ":"
                Dim FileName As String
                Dim GlobalFileName As String
                Dim WydrFileName As String
                Dim Tab1 As String()
                Dim Tab2 As String()
                Dim BytesToWrite As Byte()
                For Each wsk As String In RecievedDataTA
                    If wsk <> "OK-SEND-TRA" And wsk <> "" Then
                        Tab2 = wsk.Split(Rozdzielacz, 2)
                        Tab1 = Tab2(1).Split("|")
                        ' A DOK line always closes the previous document file. If its type is not
                        ' one of the cases listed, no new file is opened, so the POZ lines that
                        ' follow are dropped until the next recognised DOK.
                        If Tab1.Length > 3 AndAlso Tab1(0) = "DOK" Then
                            If IsFileOpen Then
                                IsFileOpen = False
                                fs.Close()
                            End If
                            LicznikDoków = LicznikDoków + 1
                            Select Case Tab1(1)
                                Case "Inwentaryzacja", "Inwent.", "Inwent"
                                    ' The file name is built from the type label and Tab1(2) and
                                    ' Tab1(3), cleaned by NazPliku. SprawdzNazwePliku then picks
                                    ' an unused name, so FileMode.Create never overwrites an
                                    ' existing file.
                                    GlobalFileName = BasePath & "Inw. " & NazPliku(Tab1(2).Trim) & " " & NazPliku(Tab1(3)) & ".txt"
                                    SprawdzNazwePliku(GlobalFileName)
                                    fs = File.Open(GlobalFileName, FileMode.Create, FileAccess.Write, FileShare.Read)
                                    IsFileOpen = True
                                Case "PZ"
                                    FileName = BasePath & "PZ " & NazPliku(Tab1(2).Trim) & " " & NazPliku(Tab1(3)) & ".txt"
                                    SprawdzNazwePliku(FileName)
                                    fs = File.Open(FileName, FileMode.Create, FileAccess.Write, FileShare.Read)
                                    IsFileOpen = True
                                Case "ROZB"
                                    GlobalFileName = BasePath & "Rozbieżność " & NazPliku(Tab1(2).Trim) & " " & NazPliku(Tab1(3)) & ".txt"
                                    SprawdzNazwePliku(GlobalFileName)
                                    fs = File.Open(GlobalFileName, FileMode.Create, FileAccess.Write, FileShare.Read)
                                    IsFileOpen = True
                                Case "Własny dok.", "Własny", "Wlasny"
                                    GlobalFileName = BasePath & NazPliku(Tab1(2).Trim) & " " & NazPliku(Tab1(3)) & ".txt"
                                    SprawdzNazwePliku(GlobalFileName)
                                    fs = File.Open(GlobalFileName, FileMode.Create, FileAccess.Write, FileShare.Read)
                                    IsFileOpen = True
                            End Select
                        ElseIf Tab1.Length > 2 AndAlso Tab1(0) = "POZ" Then
                            LicznikPozycji = LicznikPozycji + 1
                            If IsFileOpen Then
                                If ImportPrzezEDI Then
                                    BytesToWrite = System.Text.Encoding.Default.GetBytes("Linia:Kod{" & Tab1(1) & "}Ilosc{" & Tab1(2) & "}" & vbCrLf)
                                Else
                                    BytesToWrite = System.Text.Encoding.Default.GetBytes(Tab1(1) & "," & Tab1(2) & vbCrLf)
                                End If
                                fs.Write(BytesToWrite, 0, BytesToWrite.Length)
                            End If
                        ElseIf Tab1.Length > 5 AndAlso Tab1(0) = "WYDR" Then
                            BytesToWrite = System.Text.Encoding.Default.GetBytes(Tab1(2) & vbTab & Tab1(3) & vbTab & Tab1(4) & vbTab & Tab1(5) & vbCrLf)
                            WydrFileName = Katalog & "wydruki\" & "F" & NazPliku(Tab1(1)) & ".txt"
                            Dim fs2 As Stream = Nothing
                            Dim OK2 As Boolean = False
                            Dim b As Integer = 0
                            ' When the file cannot be opened, up to 20 numbered names "F<name>
                            ' (1).txt", "F<name> (2).txt"… are tried. If all fail, the line is not
                            ' written.
                            While Not OK2 And b < 20
                                Try
                                    fs2 = File.Open(WydrFileName, FileMode.Append, FileAccess.Write, FileShare.Read)
                                    OK2 = True
                                Catch ex As Exception
                                    b = b + 1
                                    WydrFileName = Katalog & "wydruki\" & "F" & NazPliku(Tab1(1)) & " (" & b & ").txt"
                                End Try
                            End While
                            If OK2 Then
                                fs2.Write(BytesToWrite, 0, BytesToWrite.Length)
                                fs2.Close()
                            End If
                        End If
                    End If
                    LblRodzajTransm.Text = "Odbieranie danych - zapis dokumentów " & LicznikDoków & " / " & LicznikPozycji
                Next
            Catch ex As Exception
                OK = False
            End Try
            ' Closes the last document, because only a new DOK line closes the previous one.
            If IsFileOpen Then
                IsFileOpen = False
                fs.Close()
            End If
        End If
        Return OK
    End Function
    ''' <summary>
    ''' Maps characters that Windows forbids in file names to substitutes. For example, "A/B:1"
    ''' becomes "A-B;1".
    ''' </summary>
    Public Function NazPliku(ByVal Nazwa As String) As String
        Return Nazwa.Replace("\", "_").Replace("/", "-").Replace(":", ";").Replace("*", "#").Replace("?", "_").Replace(ControlChars.Quote, "'").Replace("<", "{").Replace(">", "}")
    End Function
    ''' <summary>
    ''' Changes NazwaPliku in place to a free name. For example, if "PZ 12 A.txt" exists, it tries
    ''' "PZ 12 A - kopia 1.txt", then "- kopia 2", and so on until no file exists under that name.
    ''' </summary>
    Private Sub SprawdzNazwePliku(ByRef NazwaPliku As String)
        If File.Exists(NazwaPliku) Then
            Dim suffix As String = 1
            Dim ext As String = Path.GetExtension(NazwaPliku)
            Dim filenameNoExt As String = Path.GetFileNameWithoutExtension(NazwaPliku)
            Dim dir As String = Path.GetDirectoryName(NazwaPliku)
            Dim newFilename As String = dir & "\" & filenameNoExt & " - kopia " & suffix & ext
            While File.Exists(newFilename)
                suffix = suffix + 1
                newFilename = dir & "\" & filenameNoExt & " - kopia " & suffix & ext
            End While
            NazwaPliku = newFilename
        End If
    End Sub

    ''' <summary>
    ''' The button text records the panel state. "&lt;" shifts the panel left by its width minus the
    ''' button's right edge, and "&gt;" shifts it back by the same amount, so two clicks restore the
    ''' starting position.
    ''' </summary>
    Private Sub ButWysun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButWysun.Click
        If ButWysun.Text = "<" Then
            PanelWysuwany.BackColor = Color.Silver
            ButWysun.Text = ">"
            PanelWysuwany.Left = PanelWysuwany.Left - (PanelWysuwany.Width - ButWysun.Left - ButWysun.Width)
        Else
            PanelWysuwany.BackColor = Color.White
            ButWysun.Text = "<"
            PanelWysuwany.Left = PanelWysuwany.Left + (PanelWysuwany.Width - ButWysun.Left - ButWysun.Width)
        End If
    End Sub

    Private Sub PictureCipher_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureCipher.Click
        Process.Start("https://producent.example/mobilny-system-wydruku-etykiet/")
    End Sub

    Private Sub PicturePelrimex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PicturePelrimex.Click
        Process.Start("https://producent.example")
    End Sub

    ''' <summary>
    ''' Used by Wyslij. TylkoWysylajNaUrz always limits the products to PoziomCen = 0,
    ''' WgKonfiguracji does so only when WysylajTylkoAktywne is set, and Wszystko adds no such
    ''' filter.
    ''' </summary>
    Public Enum JakieTowary
        WgKonfiguracji
        Wszystko
        TylkoWysylajNaUrz
    End Enum

    ''' <summary>
    ''' In Wyslij, Zmiany sends only records that differ from the stored copy of the collector's
    ''' data, and it becomes Wszystko when the collector reports 0 products. Wszystko sends every
    ''' record.
    ''' </summary>
    Public Enum TypTransmisji
        Zmiany
        Wszystko
    End Enum
End Class
