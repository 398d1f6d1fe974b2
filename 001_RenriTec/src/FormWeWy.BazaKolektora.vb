' Downloads the hand-held collector's item database over the serial port, keeps a local text copy
' of it, and handles the buttons that send data to the collector or erase it. The download sends
' SEND-DB and reads one line per item until an OK-SEND-DB line arrives. Each item becomes a row in
' a caller-supplied DataTable: a code key of DlugKod characters, plus the line text. The copy is a
' per-serial-number file whose first line is the database date; reading it back falls back to a
' fresh download when that date no longer matches DataBazyDanychKolekt. The erase, status and EDI
' handlers lock the buttons first, then close the port and unlock them at the end.
Imports ADODB
Imports System.IO.Ports
Imports System.IO
Imports System.Threading

Partial Public Class FormWeWy
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Expects SerialPortCom to be open already. The progress bar starts in marquee mode and
    ''' switches to blocks only when LblIleTowarow holds a positive number.
    ''' </summary>
    Private Sub PobierzBazeZKolektora(ByRef TabelaKopiiBazy As DataTable)
        Try
            LblRodzajTransm.Text = "Pobieranie bazy danych z kolektora"
            ProgressBar1.Style = ProgressBarStyle.Marquee
            Application.DoEvents()
            Dim LiczprzechodTow As Integer = 0
            Dim IleTow As Integer = 0
            Try
                ' A label that does not parse as a number leaves IleTow at 0, so the bar stays in
                ' marquee mode and the total shows as 0.
                IleTow = LblIleTowarow.Text
            Catch ex As Exception
            End Try
            If IleTow > 0 Then
                ProgressBar1.Maximum = IleTow
                ProgressBar1.Style = ProgressBarStyle.Blocks
            End If
            'Próba pobrania pliku z bazą danych z kolektora
            Dim SendBufor() As Byte = System.Text.Encoding.Default.GetBytes("SEND-DB" & vbCr)
            SerialPortCom.Write(SendBufor, 0, SendBufor.Length)
            SerialPortCom.NewLine = vbCr
            SerialPortCom.Encoding = System.Text.Encoding.Default
            Dim OdczytWiersz As String = ""
            Dim Konczymy As Boolean = False
            Dim Czas As Integer = 0
            ' The idle timeout is 400 empty polls of Sleep(1). It restarts on every item line, so
            ' a long transfer only ends by OK-SEND-DB or by 400 quiet polls in a row.
            Do While Not Konczymy AndAlso Czas < 400
                Do While SerialPortCom.BytesToRead > 0
                    OdczytWiersz = SerialPortCom.ReadLine()
                    If OdczytWiersz.StartsWith("OK-SEND-DB") Then 'Wszystkie pozycje bazy wysłane
                        Konczymy = True
                    Else 'Serial numer i kod kreskowy po jednym
                        ' Each device line carries 7 leading characters that are dropped. The key
                        ' is the next DlugKod characters and column 1 keeps everything after the
                        ' prefix, which is exactly what ZapiszBazeDoPliku writes out. For example,
                        ' with DlugKod 13, a line of 7+20 characters gives a 13-character key and
                        ' a 20-character column 1.
                        TabelaKopiiBazy.Rows.Add(OdczytWiersz.Substring(7, DlugKod), OdczytWiersz.Substring(7))
                        Czas = 0 'Pobieranie bazy z kolektora zresetowało czas
                    End If
                    ' The counter is read before it is incremented and clamped to Maximum, because
                    ' the closing OK-SEND-DB line is also counted and must not push Value past the
                    ' bar's range.
                    ProgressBar1.Value = Math.Min(LiczprzechodTow, ProgressBar1.Maximum)
                    LblRodzajTransm.Text = "Pobieranie bazy danych z kolektora " & LiczprzechodTow & " / " & IleTow
                    Application.DoEvents()
                    LiczprzechodTow += 1
                Loop
                Thread.Sleep(1)
                Czas += 1
            Loop
            ProgressBar1.Value = IleTow
            LblRodzajTransm.Text = "Pobieranie bazy danych z kolektora " & IleTow & " / " & IleTow
            Application.DoEvents()
            ' A timeout before any line arrived is not an error here: the method returns with an
            ' empty table. Only a transfer that started and then stalled raises the exception.
            If LiczprzechodTow > 0 AndAlso Not Konczymy Then
                Throw New Exception("Utracono połączenie z kolektorem")
            End If
        Catch ex As Exception
            ' The error is rethrown unchanged, so the caller decides how a lost connection is
            ' reported.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' FileMode.Create overwrites any earlier copy for the same serial number. Failure to open the
    ''' file shows a message and returns without throwing, so the caller carries on without a copy.
    ''' </summary>
    Private Sub ZapiszBazeDoPliku(ByRef TabelaKopiiBazy As DataTable, DataBazy As Date)
        Dim pliczek As FileStream = Nothing
        Try
            pliczek = File.Open(Application.UserAppDataPath & "\Baza " & LblNumerSeryjny.Text & ".txt", FileMode.Create, FileAccess.Write, FileShare.Read)
        Catch ex As Exception
            MessageBox.Show("Nie udało się utworzyć pliku z kopią bazy danych kolektora" & vbCrLf & ex.Message, "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
        Try
            Dim Ile As Integer = 0
            Dim RowCount As Integer = TabelaKopiiBazy.Rows.Count
            ProgressBar1.Maximum = RowCount
            ProgressBar1.Style = ProgressBarStyle.Blocks
            ' The header uses the same yyyy-MM-dd HH:mm:ss format that PobierzBazeZPliku compares
            ' against, so the two must change together.
            Dim Inf() As Byte = System.Text.Encoding.UTF8.GetBytes(DataBazy.ToString("yyyy-MM-dd HH:mm:ss") & vbCrLf)
            pliczek.Write(Inf, 0, Inf.Length)
            For Each rekord As DataRow In TabelaKopiiBazy.Rows
                Dim bufor() As Byte = System.Text.Encoding.UTF8.GetBytes(rekord.Item(1).ToString & vbCrLf)
                pliczek.Write(bufor, 0, bufor.Length)
                Ile += 1
                If Ile Mod 10 = 0 Then
                    ProgressBar1.Value = Ile
                    LblRodzajTransm.Text = "Zapis kopii bazy danych z kolektora na dysk " & Ile & " / " & RowCount
                    Application.DoEvents()
                End If
            Next
            ProgressBar1.Value = ProgressBar1.Maximum
            LblRodzajTransm.Text = "Zapis kopii bazy danych z kolektora na dysk " & RowCount & " / " & RowCount
            Application.DoEvents()
            pliczek.Close()
        Catch ex As Exception
            Try
                pliczek.Close()
            Catch ex2 As Exception
            End Try
            MessageBox.Show("Wystąpił błąd podczas zapisu pliku z kopią bazy danych kolektora" & vbCrLf & ex.Message, "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the cached copy written by ZapiszBazeDoPliku into the table. If the header date
    ''' differs, it closes the file and downloads from the collector instead. An empty file skips
    ''' the date check and yields an empty table.
    ''' </summary>
    Private Sub PobierzBazeZPliku(ByRef TabelaKopiiBazy As DataTable)
        Dim pliczek As StreamReader = Nothing
        Try
            pliczek = File.OpenText(Application.UserAppDataPath & "\Baza " & LblNumerSeryjny.Text & ".txt")
        Catch ex As Exception
            MessageBox.Show("Nie udało się utworzyć pliku z kopią bazy danych kolektora" & vbCrLf & ex.Message, "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
        Try
            Dim Wiersz As String = ""
            ProgressBar1.Style = ProgressBarStyle.Marquee
            Dim Ile As Integer = 0
            If Not pliczek.EndOfStream Then
                Dim DateWiersz As String = pliczek.ReadLine()
                If DateWiersz.Trim <> DataBazyDanychKolekt.ToString("yyyy-MM-dd HH:mm:ss") Then
                    pliczek.Close()
                    ' An exception from the download is caught by this method's own handler and
                    ' shown as a file-read error, not passed up to the caller.
                    PobierzBazeZKolektora(TabelaKopiiBazy)
                    Exit Sub
                End If
            End If
            Do While Not pliczek.EndOfStream
                Wiersz = pliczek.ReadLine
                ' The saved lines already lack the 7-character device prefix, so the key is taken
                ' from position 0. A line shorter than DlugKod throws and ends the load through
                ' the catch below.
                TabelaKopiiBazy.Rows.Add(Wiersz.Substring(0, DlugKod), Wiersz)
                Ile += 1
                If Ile Mod 10 = 0 Then
                    LblRodzajTransm.Text = "Odczyt kopii bazy danych kolektora " & Ile
                    Application.DoEvents()
                End If
            Loop
            pliczek.Close()
            LblRodzajTransm.Text = "Odczyt kopii bazy danych kolektora zakończony"
            ProgressBar1.Style = ProgressBarStyle.Blocks
            ProgressBar1.Value = ProgressBar1.Maximum
            Application.DoEvents()
        Catch ex As Exception
            Try
                pliczek.Close()
            Catch ex2 As Exception
            End Try
            MessageBox.Show("Wystąpił błąd podczas odczytu pliku z kopią bazy danych kolektora" & vbCrLf & ex.Message, "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the transfer UI, closes the port if it is open, and unlocks the buttons.
    ''' </summary>
    Private Sub Pozamykaj()
        ProgressBar1.Value = 0
        LblRodzajTransm.Text = ""
        If SerialPortCom.IsOpen Then
            SerialPortCom.Close()
        End If
        OdBlokujBut()
    End Sub

    ''' <summary>
    ''' Appends a timestamped entry for the rejected code and its name to Inwent\Błędne_kody.txt
    ''' under the startup folder. Any I/O error is swallowed, so logging never interrupts the
    ''' caller.
    ''' </summary>
    Private Sub ZaDlugiKod(Kod As String, Nazwa As String)
        Try
            Dim pliczek As FileStream = File.Open(Application.StartupPath & "\Inwent\Błędne_kody.txt", FileMode.Append, FileAccess.Write)
            Dim Komunikat() As Byte = System.Text.Encoding.Default.GetBytes(Now.ToString("yyyy-MM-dd HH:mm:ss") & " - Za długi kod: " & Kod & " (" & Nazwa & ")" & vbCrLf)
            pliczek.Write(Komunikat, 0, Komunikat.Length)
            pliczek.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Function SprawdzIlosc(LiczbaTow As Integer) As Boolean
        Dim Przekroczono As Boolean = False
        Try
            ' The integer division yields a Double, and CInt rounds it. For example, DlugRekorduDB
            ' 64 gives 250000, so 250001 items reports True. Any exception here, such as a zero
            ' record length overflowing CInt, leaves the result False.
            Dim MaxIlePrzesyl As Integer = CInt(16000000 / DlugRekorduDB)
            If LiczbaTow > MaxIlePrzesyl Then
                Przekroczono = True
            End If
        Catch ex As Exception
        End Try
        Return Przekroczono
    End Function


    Private Sub ButWyslijZmiany_Click(sender As Object, e As EventArgs) Handles ButWyslijZmiany.Click
        ' Changes-only send, with item selection left to the configuration.
        Wyslij(TypTransmisji.Zmiany, JakieTowary.WgKonfiguracji)
    End Sub

    Private Sub ButWyslijWszystko_Click(sender As Object, e As EventArgs) Handles ButWyslijWszystko.Click
        Wyslij(TypTransmisji.Wszystko, JakieTowary.Wszystko)
    End Sub

    Private Sub ButWyslijAktywne_Click(sender As Object, e As EventArgs) Handles ButWyslijAktywne.Click
        ' Full send limited to items flagged for sending to the device.
        Wyslij(TypTransmisji.Wszystko, JakieTowary.TylkoWysylajNaUrz)
    End Sub

    Private Sub ButKasujBaze_Click(sender As Object, e As EventArgs) Handles ButKasujBaze.Click
        BlokujBut()
        PolaczComISprawdz()
        ' AndAlso means the confirmation dialog appears only when the status query succeeds. The
        ' item count shown comes from the label that the query refreshes.
        If StatusKolektora() AndAlso MessageBox.Show("Czy na pewno chcesz skasować bazę danych w pamięci kolektora?" & vbCrLf &
                                                     "Liczba towarów: " & LblIleTowarow.Text, "Uwaga", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            KasujBaze()
        End If
        If SerialPortCom.IsOpen Then
            SerialPortCom.Close()
        End If
        OdBlokujBut()
    End Sub

    ''' <summary>
    ''' Opens the port itself when needed, so it works even without a prior connect.
    ''' </summary>
    Private Sub KasujBaze()
        Try
            If Not SerialPortCom.IsOpen Then
                UstawComa()
                SerialPortCom.Open()
            End If
            Dim Wiersz As String = ""
            Dim Czas As Integer = 0
            Dim LiczOk As Integer = 0
            Dim SendBufor() As Byte

            'CLEAR-DB usuwa bazę danych (towary) w kolektorze - od wersji 3.46 oprogramowania kolektora
            SendBufor = System.Text.Encoding.Default.GetBytes("CLEAR-DB" & vbCr)
            SerialPortCom.Write(SendBufor, 0, SendBufor.Length)
            ' Replies may arrive in fragments, so text is accumulated and searched rather than
            ' read line by line. The wait is up to 100 polls of 10 ms.
            Do While Czas < 100
                Do While SerialPortCom.BytesToRead > 0
                    Wiersz += SerialPortCom.ReadExisting
                Loop
                If Wiersz.IndexOf("OK-CLEAR-DB") >= 0 Then
                    LiczOk += 1
                    Exit Do
                End If
                Thread.Sleep(10)
                Czas += 1
            Loop
            ' The buffer is cleared so that text left from the first reply is not searched for the
            ' second command's confirmation.
            Wiersz = ""
            Czas = 0

            'DATE-DB - ustawianie parametru "Data bazy danych towarów" definiującej istnienie bazy w kolektorze - od wersji 3.46 oprogramowania kolektora
            SendBufor = System.Text.Encoding.Default.GetBytes("DATE-DB:2000-01-01 00:00:00" & vbCr)
            SerialPortCom.Write(SendBufor, 0, SendBufor.Length)
            Do While Czas < 100
                Do While SerialPortCom.BytesToRead > 0
                    Wiersz += SerialPortCom.ReadExisting
                Loop
                If Wiersz.IndexOf("OK-DATE-DB") >= 0 Then
                    LiczOk += 1
                    Exit Do
                End If
                Thread.Sleep(10)
                Czas += 1
            Loop

            ' Success requires both confirmations. If either command times out, only the generic
            ' no-communication message is shown, without saying which step failed.
            If LiczOk = 2 Then
                StatusKolektora()
                MessageBox.Show("Kasowanie zakończone powodzeniem", "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Brak komunikacji z kolektorem", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show("Błąd otwarcia portu" & vbCrLf & ex.Message, "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub ButKasujDokumenty_Click(sender As Object, e As EventArgs) Handles ButKasujDokumenty.Click
        BlokujBut()
        PolaczComISprawdz()
        If StatusKolektora() AndAlso MessageBox.Show("Czy na pewno chcesz skasować dokumenty w pamięci kolektora?" & vbCrLf &
                                                     "Liczba transakcji (dokumentów i ich pozycji): " & LblIleTransakcji.Text, "Uwaga", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            KasujDokumenty(True)
        End If
        If SerialPortCom.IsOpen Then
            SerialPortCom.Close()
        End If
        OdBlokujBut()
    End Sub

    ''' <summary>
    ''' WyswietlajKomunikaty suppresses only the success message; the failure and exception messages
    ''' are always shown.
    ''' </summary>
    Private Sub KasujDokumenty(WyswietlajKomunikaty As Boolean)
        Try
            If Not SerialPortCom.IsOpen Then
                UstawComa()
                SerialPortCom.Open()
            End If
            Dim SendBufor() As Byte
            'Wyślij CLEAR-TRA
            SendBufor = System.Text.Encoding.Default.GetBytes("CLEAR-TRA" & vbCr)
            SerialPortCom.Write(SendBufor, 0, SendBufor.Length)
            Dim Wiersz As String = ""
            Dim Czas As Integer = 0
            Dim RespOk As Boolean = False
            Do While Czas < 100
                Do While SerialPortCom.BytesToRead > 0
                    Wiersz += SerialPortCom.ReadExisting
                Loop
                ' This uses the same accumulate-and-search wait as KasujBaze, with the same limit
                ' of up to 100 polls of 10 ms.
                If Wiersz.IndexOf("OK-CLEAR-TRA") >= 0 Then
                    RespOk = True
                    Exit Do
                End If
                Thread.Sleep(10)
                Czas += 1
            Loop
            If RespOk Then
                ' After a successful erase, the status is queried again so the displayed
                ' transaction count reflects the empty device.
                StatusKolektora()
                If WyswietlajKomunikaty Then
                    MessageBox.Show("Kasowanie zakończone powodzeniem", "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                MessageBox.Show("Brak komunikacji z kolektorem", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show("Błąd otwarcia portu" & vbCrLf & ex.Message, "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub ButStatus_Click(sender As Object, e As EventArgs) Handles ButStatus.Click
        BlokujBut()
        StatusKolektora()
        If SerialPortCom.IsOpen Then
            SerialPortCom.Close()
        End If
        OdBlokujBut()
    End Sub

    Private Sub ButWyslijEdi_Click(sender As Object, e As EventArgs) Handles ButWyslijEdi.Click
        BlokujBut()
        ' Unlike the erase handlers, this does not call PolaczComISprawdz before querying the
        ' status. The EdiObsluga flag is read only after StatusKolektora has run.
        StatusKolektora()
        If EdiObsluga Then
            WyslijPlikiEdi()
        Else
            MessageBox.Show("Program w kolektorze nie obsługuje EDI" & vbCrLf &
                            "Zaktualizuj oprogramowanie kolektora.", "Komunikacja z kolektorem", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        If SerialPortCom.IsOpen Then
            SerialPortCom.Close()
        End If
        OdBlokujBut()
    End Sub

End Class
