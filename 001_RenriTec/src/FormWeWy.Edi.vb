' Sends EDI delivery documents from text files the user picks to the collector device over a
' serial port. WyslijPlikiEdi drives the whole run. It picks a decimal separator and opens the
' port through PolaczComISprawdz and UstawComa. It parses each file into a DokEdi whose positions
' DodajPozycjeEdi builds, with CzyStandardZnakowWindows helping choose the text encoding. It then
' asks the collector which document numbers it already holds, which SprawdzOdczytEDI collects, and
' sends each document as a header command followed by one command per position, waiting for a
' reply after each; SeparatorDziesietny is set first and read later when quantities are parsed.
Imports System.Text
Imports System.Data.OleDb
Imports ADODB
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.IO.Ports
Imports System.Threading


Partial Public Class FormWeWy
    Inherits System.Windows.Forms.Form

    Private Sub WyslijPlikiEdi()

        Try
            ' The separator is found by testing whether "5<sep>5" counts as numeric in the current
            ' culture: first the culture's currency separator, then ".", then ",". DodajPozycjeEdi
            ' later puts it in place of both "," and "." in quantities, so it must be one CDec
            ' accepts. If none passes, the method leaves before any buttons are blocked or the
            ' port is touched.
            SeparatorDziesietny = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
            If Not IsNumeric("5" & SeparatorDziesietny & "5") Then
                SeparatorDziesietny = "."
                If Not IsNumeric("5" & SeparatorDziesietny & "5") Then
                    SeparatorDziesietny = ","
                    If Not IsNumeric("5" & SeparatorDziesietny & "5") Then
                        MessageBox.Show("Nie można określić separatora dziesiętnego." & vbNewLine & "Analiza pliku EDI nie możliwa", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Nie można określić separatora dziesiętnego." & vbNewLine & "Analiza pliku EDI nie możliwa", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        ' Buttons stay blocked until the OdblokujButony label, so every later exit path jumps or
        ' falls through to that label instead of returning.
        BlokujBut()
        ' PolaczComISprawdz shows its own message when opening fails and does not stop this
        ' method; only StatusKolektora decides whether to go on.
        PolaczComISprawdz()
        If StatusKolektora() Then
            Dim NazwaPlikuEDI As String
            Dim ListaEdi As New ArrayList
            Dim ListaNrEDI As New ArrayList
            Dim FileBuffer() As Byte
            Dim odczytano As Integer
            Dim JestEdiPoprawne As Boolean = False
            Dim JestZapisDoBazy As Boolean = False
            Dim Tresc As String
            Dim Dialresult As System.Windows.Forms.DialogResult
            Dim komunikat As New StringBuilder
            Dim FileStream As System.IO.FileStream
            Dim JestKodDlugi As Boolean = False
            Dim ZaDlugieKody As New StringBuilder
            Dim WyslijEDI_Scalone As Boolean
            Dim CharDzl As Char()


            ' Used with Split(..., 2) so only the first colon separates key from value, and values
            ' that hold colons of their own stay whole.
            CharDzl = New Char(0) {":"c}

            Try
                Dim ofdEDI As New OpenFileDialog
                ofdEDI.CheckFileExists = True
                ofdEDI.Filter = "Pliki tekstowe (*.txt)|*.txt|Wszystkie pliki (*.*)|*.*"
                ofdEDI.InitialDirectory = KatalogEdi
                ofdEDI.Multiselect = True
                ofdEDI.Title = "Wybierz pliki EDI do wysłania do kolektora"
                If ofdEDI.ShowDialog = Windows.Forms.DialogResult.OK Then
                    LblRodzajTransm.Text = "Weryfikacja plików EDI"
                    Application.DoEvents()
                    For Each NazwaPlikuEDI In ofdEDI.FileNames
                        FileStream = File.Open(NazwaPlikuEDI, FileMode.Open, FileAccess.Read, FileShare.Read)
                        ' Files are read in 512-byte chunks, and the encoding is chosen separately
                        ' for each chunk.
                        FileBuffer = New Byte(511) {}
                        Tresc = ""

                        Dim PierwszeJestStandard As Boolean = False
                        Dim TrescStandard As New StringBuilder
                        Dim DokEdi As New DokEdi
                        odczytano = FileStream.Read(FileBuffer, 0, FileBuffer.Length)
                        Do While odczytano > 0
                            Tresc = System.Text.Encoding.Default.GetString(FileBuffer, 0, odczytano)
                            ' The marker switches decoding to code page 852. The flag then stays
                            ' on for the following chunks until a chunk decoded with the default
                            ' ANSI encoding shows Polish capitals; that chunk and the ones after
                            ' it are decoded with the default encoding.
                            If Tresc.ToUpper.Contains("TYPPOLSKICHLITER:LA") Then
                                PierwszeJestStandard = True
                            End If
                            If PierwszeJestStandard Then
                                If CzyStandardZnakowWindows(Tresc) Then
                                    PierwszeJestStandard = False
                                End If
                            End If
                            If PierwszeJestStandard Then
                                TrescStandard.Append(System.Text.Encoding.GetEncoding(852).GetString(FileBuffer, 0, odczytano))
                            Else
                                TrescStandard.Append(System.Text.Encoding.Default.GetString(FileBuffer, 0, odczytano))
                            End If
                            odczytano = FileStream.Read(FileBuffer, 0, FileBuffer.Length)
                        Loop
                        FileStream.Close()
                        Dim DaneEdi As New StringBuilder

                        ' Lines are split on CR and stray LFs are removed, so CRLF and CR-only
                        ' endings both work. Key matching is exact: "NrDok: FV/1" gives key
                        ' "NrDok" and value "FV/1" after Trim. Each "Linia" value goes to
                        ' DodajPozycjeEdi, and DaneEdi is passed as its third argument, so it
                        ' gathers this file's too-long codes.
                        For Each stldat As String In TrescStandard.ToString.Split(CChar(Chr(13)))
                            Dim DzlDat() As String
                            DzlDat = stldat.Replace(Chr(10), "").Split(CharDzl, 2)
                            If DzlDat(0) = "NIPWystawcy" Then
                                DokEdi.NIP = DzlDat(1).Trim
                            End If
                            If DzlDat(0) = "Data" Then
                                DokEdi.Data = DzlDat(1).Trim
                            End If
                            If DzlDat(0) = "NrDok" Then
                                DokEdi.NrDok = DzlDat(1).Trim
                            End If
                            If DzlDat(0) = "NazwaWystawcy" Then
                                DokEdi.Nazwa = DzlDat(1).Trim
                            End If
                            If DzlDat(0) = "Linia" Then
                                DodajPozycjeEdi(DzlDat(1), DokEdi.PozycjeEdi, DaneEdi)
                            End If
                        Next

                        ' Missing header fields fall back to file data: the name comes from the
                        ' file name, and the date comes from the creation time as yyyy-MM-dd.
                        If DokEdi.Nazwa = "" Then
                            DokEdi.Nazwa = IO.Path.GetFileNameWithoutExtension(NazwaPlikuEDI)
                        End If

                        If DokEdi.Data = "" Then
                            DokEdi.Data = IO.File.GetCreationTime(NazwaPlikuEDI).ToString("yyyy-MM-dd")
                        End If

                        ' With no NIP, the date is compared without dots and dashes against the
                        ' creation date as yyyyMMdd or ddMMyyyy. It matches whenever Data came
                        ' from the fallback above, and then NIP becomes the creation time
                        ' HH:mm:ss; otherwise NIP becomes the creation date.
                        If DokEdi.NIP = "" Then
                            Dim s As String
                            s = DokEdi.Data.Replace(".", "").Replace("-", "")
                            If s = IO.File.GetCreationTime(NazwaPlikuEDI).ToString("yyyyMMdd") Or s = IO.File.GetCreationTime(NazwaPlikuEDI).ToString("ddMMyyyy") Then
                                DokEdi.NIP = IO.File.GetCreationTime(NazwaPlikuEDI).ToString("HH:mm:ss")
                            Else
                                DokEdi.NIP = IO.File.GetCreationTime(NazwaPlikuEDI).ToString("yyyy-MM-dd")
                            End If
                        End If

                        ' Only files that have NrDok are queued. Files without one are listed by
                        ' file name in komunikat, and for queued files any too-long codes in
                        ' DaneEdi are listed under a line naming the document.
                        If Not DokEdi.NrDok = "" Then
                            ListaEdi.Add(DokEdi)
                            JestEdiPoprawne = True
                            Application.DoEvents()
                            If DaneEdi.ToString.Length > 1 Then
                                komunikat.AppendLine("DokumentEdi: " & DokEdi.NrDok & " od: " & DokEdi.Nazwa)
                                komunikat.Append(DaneEdi.ToString)
                            End If
                        Else
                            komunikat.AppendLine(IO.Path.GetFileName(NazwaPlikuEDI))
                        End If
                    Next

                    ' JestEdiPoprawne means at least one document was queued. If the user declines
                    ' to send the rest, it is cleared so nothing is sent and control falls through
                    ' to the label.
                    If JestEdiPoprawne = False Then
                        MessageBox.Show("Brak prawidłowego (obsługiwanego) pliku EDI", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        GoTo OdblokujButony
                    Else
                        If komunikat.ToString.Length > 0 Then
                            Dialresult = MessageBox.Show("Wykryno nieprawidłowe lub nieobsługiwane pliki EDI:" & vbNewLine & komunikat.ToString & vbNewLine & _
                                                    "Czy chcesz teraz wysłać do kolektora pozostałe pliki?", "Uwaga", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            If Dialresult = Windows.Forms.DialogResult.No Then
                                JestEdiPoprawne = False
                            End If
                        End If
                        If ZaDlugieKody.ToString.Length > 1 Then

                            MessageBox.Show("Wystąpiły za długie kody:" & vbNewLine & ZaDlugieKody.ToString & vbNewLine & _
                                                "Kolektor obsługuke kody o długości do 13 znaków. Dłuższe kody zostały pominięte.", "Uwaga", _
                                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    End If

                Else
                    GoTo OdblokujButony
                End If
            Catch ex As Exception
                ' Any exception while reading or parsing any file, including an unparsable
                ' quantity inside DodajPozycjeEdi, cancels sending for all the selected files.
                MessageBox.Show("Wystąpił błąd podczas sprawdzania plików EDI", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                JestEdiPoprawne = False
            End Try

            If JestEdiPoprawne Then
                Try
                    LblRodzajTransm.Text = "Sprawdzanie istniejących plików EDI w kolektorze"
                    ProgressBar1.Style = ProgressBarStyle.Marquee
                    Application.DoEvents()
                    ' Asks the collector to list the documents it holds; the listing lines come
                    ' before the OK marker in the reply.
                    FileBuffer = System.Text.Encoding.Default.GetBytes("SEND-TRA-EX3" & vbCr)
                    SerialPortCom.Write(FileBuffer, 0, FileBuffer.Length)

                    Dim StrOdowp As String = ""
                    Dim intlicz As Integer = 0
                    Dim JestOdp As Boolean = False
                    ' The counter goes back to zero whenever data arrives, so the wait ends on the
                    ' OK marker or after 100 quiet polls of at least 10 ms each, about a second of
                    ' silence. Data that keeps trickling in without the marker keeps it waiting.
                    Do While intlicz < 100
                        While SerialPortCom.BytesToRead > 0
                            StrOdowp = StrOdowp & SerialPortCom.ReadExisting
                            intlicz = 0
                        End While
                        If StrOdowp.IndexOf("OK-SEND-TRA-EX3") >= 0 Then
                            JestOdp = True
                            Exit Do
                        End If
                        System.Threading.Thread.Sleep(10)
                        intlicz = intlicz + 1
                    Loop

                    If JestOdp Then
                        ' Parsing fills ListaNrEDI with the numbers already used in the collector,
                        ' so the new documents get numbers that don't clash; only a clean parse
                        ' sets JestZapisDoBazy and allows the send.
                        If SprawdzOdczytEDI(StrOdowp, ListaNrEDI) Then
                            JestZapisDoBazy = True
                            LblRodzajTransm.Text = "Wysyłanie nowych plików EDI do kolektora"
                            Application.DoEvents()
                        Else
                            MessageBox.Show("W odczytanych danych występują błędy. Proszę ponowić odczyt.", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    Else
                        MessageBox.Show("Brak komunikacji z kolektorem", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                Catch ex As Exception
                    MessageBox.Show("Wystąpił błąd podczas weryfikacji plików EDI w pamięci kolektora", "Komunikacja z kolektorem", _
                                              MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            End If

            If JestZapisDoBazy Then
                WyslijEDI_Scalone = False
                ' The merge question is only asked for two or more documents, and its default
                ' button is No.
                If ListaEdi.Count > 1 Then
                    Dialresult = MessageBox.Show("Czy chcesz scalić wybrane pliki" & vbCrLf & _
                                                 "w jeden wspólny dokument EDI?", "Wysyłanie EDI", MessageBoxButtons.YesNoCancel, _
                                                  MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    If Dialresult = Windows.Forms.DialogResult.Cancel Then
                        GoTo OdblokujButony
                    ElseIf Dialresult = Windows.Forms.DialogResult.Yes Then
                        WyslijEDI_Scalone = True
                    End If
                End If

                ' The bar gets one step per header in separate mode plus one per position. In
                ' merged mode the maximum is the total position count, and that same value is sent
                ' as the merged header's count. For documents with 3 and 4 positions: separate
                ' gives 2+7=9 steps, merged gives 7, with header count 7.
                ProgressBar1.Value = 0
                ProgressBar1.Maximum = 0

                Try
                    For Each DokEdi As DokEdi In ListaEdi
                        If WyslijEDI_Scalone = False Then
                            ProgressBar1.Maximum = ProgressBar1.Maximum + 1
                        End If
                        ProgressBar1.Maximum = ProgressBar1.Maximum + DokEdi.PozycjeEdi.Count
                    Next
                    ProgressBar1.Style = ProgressBarStyle.Blocks
                Catch ex As Exception
                    ProgressBar1.Style = ProgressBarStyle.Marquee
                End Try

                Application.DoEvents()
                Try
                    Dim TrescSend As String = ""
                    Dim intlic As Integer = 1
                    Dim StrOdowp As String = ""
                    Dim JestOdpowiedz As Boolean = False
                    Dim intlicz As Integer = 0
                    Dim ZliczajDodane As Boolean = False
                    ' Przerwij stops the send. It is set by an ERR or BAD reply, by a No to a
                    ' continue prompt, or by an exception.
                    Przerwij = False
                    ' In merged mode one free number is picked up front, and ZliczajDodane lets
                    ' only the first document send a header.
                    If WyslijEDI_Scalone Then
                        While ListaNrEDI.Contains(intlic)
                            intlic = intlic + 1
                        End While
                        ZliczajDodane = True
                    End If
                    For Each DokEdi As DokEdi In ListaEdi
                        Dim Pozycja As PozEdi
                        ' intlic climbs past the numbers in ListaNrEDI, and each number taken is
                        ' added to that list, so documents get successive free numbers. If the
                        ' collector holds 1 and 3, three separate documents get 2, 4 and 5. The
                        ' list holds boxed Integers, so Contains matches by value.
                        If Not WyslijEDI_Scalone Or ZliczajDodane = True Then

                            Do While ListaNrEDI.Contains(intlic)
                                intlic = intlic + 1
                            Loop
                            ListaNrEDI.Add(intlic)
                            If WyslijEDI_Scalone Then
                                ' The merged header carries the first document's NIP, date and
                                ' name, with "MIX-" added before its number. The field widths
                                ' passed to the helpers are 3, 3, 13, 10, 20 and 40.
                                TrescSend = "ADD-TRA-EX3:" & Txt0(CStr(intlic), 3) & TxtR(CStr(ProgressBar1.Maximum), 3) & _
                                    TxtL(DokEdi.NIP, 13) & TxtL(DokEdi.Data, 10) & TxtL("MIX-" & DokEdi.NrDok, 20) & TxtL(DokEdi.Nazwa, 40) & Chr(13)
                            Else
                                TrescSend = "ADD-TRA-EX3:" & Txt0(CStr(intlic), 3) & TxtR(CStr(DokEdi.PozycjeEdi.Count), 3) & _
                                    TxtL(DokEdi.NIP, 13) & TxtL(DokEdi.Data, 10) & TxtL(DokEdi.NrDok, 20) & TxtL(DokEdi.Nazwa, 40) & Chr(13)
                            End If
                            FileBuffer = System.Text.Encoding.Default.GetBytes(TrescSend)
                            SerialPortCom.Write(FileBuffer, 0, FileBuffer.Length)
                            If ProgressBar1.Value < ProgressBar1.Maximum Then
                                ProgressBar1.Value = ProgressBar1.Value + 1
                            End If
                            Application.DoEvents()


                            StrOdowp = ""
                            JestOdpowiedz = False
                            intlicz = 0
                            ' This wait is not reset when bytes arrive. It is at most 400
                            ' iterations of a 1 ms sleep. JestOdpowiedz = True here means some known
                            ' reply (OK, ERR or BAD) was seen; False means none came in time.
                            Do While intlicz < 400
                                Do While SerialPortCom.BytesToRead > 0
                                    StrOdowp = StrOdowp & SerialPortCom.ReadExisting
                                Loop
                                If StrOdowp.IndexOf("OK-ADD-TRA-EX3") >= 0 Then
                                    JestOdpowiedz = True
                                    Exit Do
                                End If
                                If StrOdowp.IndexOf("ERR-ADD-TRA-EX3") >= 0 Then
                                    JestOdpowiedz = True
                                    MessageBox.Show("Bład zapisu danych w pamięci kolektora" & vbCrLf & _
                                            "Może to być związane z przepełnieniem pamięci lub uszkodzeniem bazy danych w kolektorze", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Przerwij = True
                                    Exit Do
                                End If
                                If StrOdowp.IndexOf("BAD-ADD-TRA-EX3") >= 0 Then
                                    JestOdpowiedz = True
                                    MessageBox.Show("Nieprawidłowy format bazy danych.", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Przerwij = True
                                    Exit Do
                                End If
                                System.Threading.Thread.Sleep(1)
                                intlicz = intlicz + 1
                            Loop
                            ' After the first header in merged mode, later documents skip this
                            ' block. Their positions go under the same intlic, and JestOdpowiedz
                            ' is whatever the previous reply left it.
                            ZliczajDodane = False
                        End If
                        ' With no reply to the header the user may go on: Yes skips this
                        ' document's positions and moves to the next document, and No stops the
                        ' send.
                        If JestOdpowiedz = False Then
                            If MessageBox.Show("Utracono połączenie z kolektorem" & vbCrLf & "Czy kontynułować wysyłanie EDI " & _
                                            CStr(ProgressBar1.Value) & " / " & CStr(ProgressBar1.Maximum) & " / " & CStr(intlicz), "Błąd", _
                                            MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
                                Przerwij = True
                            End If
                        Else
                            For Each Pozycja In DokEdi.PozycjeEdi
                                ' Each position is one command made of the document number and the
                                ' LiniaTxt that DodajPozycjeEdi prepared. It waits for a reply the
                                ' same way the header does.
                                TrescSend = "ADD-DB-EX4:" & Txt0(CStr(intlic), 3) & Pozycja.LiniaTxt & Chr(13)
                                FileBuffer = System.Text.Encoding.Default.GetBytes(TrescSend)
                                SerialPortCom.Write(FileBuffer, 0, FileBuffer.Length)
                                If ProgressBar1.Value < ProgressBar1.Maximum Then
                                    ProgressBar1.Value = ProgressBar1.Value + 1
                                End If
                                Application.DoEvents()

                                StrOdowp = ""
                                JestOdpowiedz = False
                                intlicz = 0
                                Do While intlicz < 400
                                    Do While SerialPortCom.BytesToRead > 0
                                        StrOdowp = StrOdowp & SerialPortCom.ReadExisting
                                    Loop
                                    If StrOdowp.IndexOf("OK-ADD-DB-EX4") >= 0 Then
                                        JestOdpowiedz = True
                                        Exit Do
                                    End If
                                    If StrOdowp.IndexOf("ERR-ADD-DB-EX4") >= 0 Then
                                        JestOdpowiedz = True
                                        MessageBox.Show("Bład zapisu danych w pamięci kolektora" & vbCrLf & _
                                                "Może to być związane z przepełnieniem pamięci lub uszkodzeniem bazy danych w kolektorze", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        Przerwij = True
                                        Exit Do
                                    End If
                                    If StrOdowp.IndexOf("BAD-ADD-DB-EX4") >= 0 Then
                                        JestOdpowiedz = True
                                        MessageBox.Show("Nieprawidłowy format bazy danych.", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        Przerwij = True
                                        Exit Do
                                    End If
                                    System.Threading.Thread.Sleep(1)
                                    intlicz = intlicz + 1
                                Loop

                                ' A timeout on one position lets the user go on to the next
                                ' position (Yes) or stop the whole send (No).
                                If JestOdpowiedz = False Then
                                    If MessageBox.Show("Utracono połączenie z kolektorem" & vbCrLf & "Czy kontynułować wysyłanie EDI " & _
                                                    CStr(ProgressBar1.Value) & " / " & CStr(ProgressBar1.Maximum) & " / " & CStr(intlicz), "Błąd", _
                                                    MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
                                        Przerwij = True
                                    End If
                                End If
                                If Przerwij = True Then
                                    Exit For
                                End If
                            Next
                        End If
                        ' Leaves the document loop too, so a stop inside the position loop ends
                        ' the send.
                        If Przerwij = True Then
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    MessageBox.Show("Wystąpił błąd podczas wysyłania plików EDI do kolektora", "Komunikacja z kolektorem", _
                                              MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Przerwij = True
                End Try
                ' The bar is filled even if the send stopped early, but success is reported only
                ' when it did not.
                ProgressBar1.Value = ProgressBar1.Maximum

                If Not Przerwij Then
                    MessageBox.Show("Wysłanie plików EDI zakończone pomyślnie", "Komunikacja z kolektorem", _
                                                  MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        End If
OdblokujButony:
        ' Common exit: re-enables the buttons, resets the label and the bar style, and closes the
        ' port if it is open, whichever path led here.
        OdBlokujBut()
        LblRodzajTransm.Text = ""
        ProgressBar1.Style = ProgressBarStyle.Blocks
        If SerialPortCom.IsOpen Then
            SerialPortCom.Close()
        End If
    End Sub


    ''' <summary>
    ''' Parses one "Linia" value made of key{value} fields split on "}". For example
    ''' "kod{123}ilosc{2,5}" gives "kod{123", "ilosc{2,5" and "". Keys match in any letter case and
    ''' in either order. Once both kod and ilosc are seen, the position is handled and the rest of
    ''' the line is ignored; a line lacking either one adds nothing.
    ''' </summary>
    Private Sub DodajPozycjeEdi(ByVal TrescLini As String, ByRef PozycjeEdi As ArrayList, ByRef ZaDlugieKody As StringBuilder)

        Dim Pola() As String
        Dim KluczIWartosc() As String
        Dim Pole As String
        Dim PozEdi As PozEdi
        Dim i As Integer
        Dim Kod As String
        Dim Ilosc As String


        Pola = TrescLini.Split("}"c)
        Kod = ""
        Ilosc = ""
        For Each Pole In Pola
            KluczIWartosc = Pole.Split("{"c)
            If KluczIWartosc(0).ToLower = "kod" Then
                Kod = KluczIWartosc(1)
            End If
            If KluczIWartosc(0).ToLower = "ilosc" Then
                Ilosc = KluczIWartosc(1)
            End If
            If Kod <> "" AndAlso Ilosc <> "" Then

                ' A code longer than DlugKod is not added. Instead it is written to the third
                ' parameter as "code, ilość: quantity", which the caller reports.
                If Kod.Length > DlugKod Then
                    ZaDlugieKody.AppendLine(Kod & ", ilość: " & Ilosc)
                    Exit For
                Else
                    Dim Dodano As Boolean = False
                    ' If the code is already on this document, its quantity is summed and LiniaTxt
                    ' rebuilt, so each code appears once. kod{A}ilosc{2} followed by
                    ' kod{A}ilosc{3} gives one position with 5.
                    For i = 0 To PozycjeEdi.Count - 1
                        If CType(PozycjeEdi(i), PozEdi).Kod = Kod Then
                            ' Both "," and "." become SeparatorDziesietny before CDec, so "2.5"
                            ' and "2,5" parse alike. A CDec failure goes up to the caller's
                            ' handler.
                            CType(PozycjeEdi(i), PozEdi).Ilosc = CType(PozycjeEdi(i), PozEdi).Ilosc + CDec(Ilosc.Replace(",", SeparatorDziesietny).Replace(".", SeparatorDziesietny))
                            CType(PozycjeEdi(i), PozEdi).LiniaTxt = Txt(CType(PozycjeEdi(i), PozEdi).Kod, DlugKod) & NumA(CType(PozycjeEdi(i), PozEdi).Ilosc, 8) & "B"
                            Dodano = True
                            Exit For
                        End If
                    Next
                    If Dodano Then
                        Exit For
                    End If
                    PozEdi = New PozEdi
                    PozEdi.Kod = Kod
                    PozEdi.Ilosc = CDec(Ilosc.Replace(",", SeparatorDziesietny).Replace(".", SeparatorDziesietny))
                    PozEdi.LiniaTxt = Txt(Kod, DlugKod) & NumA(PozEdi.Ilosc, 8) & "B"
                    PozycjeEdi.Add(PozEdi)
                    Exit For
                End If
            End If
        Next

    End Sub


    ''' <summary>
    ''' Returns True when the chunk, uppercased, contains any of nine Polish capital letters.
    ''' Uppercasing first means lowercase letters count as well. The caller treats a True result as
    ''' proof the chunk already reads correctly with the default encoding.
    ''' </summary>
    Private Function CzyStandardZnakowWindows(ByVal Tresc As String) As Boolean
        Tresc = Tresc.ToUpper
        If Tresc.Contains(ChrW(260)) Then ' Ą
            Return True
        End If
        If Tresc.Contains(ChrW(262)) Then ' Ć
            Return True
        End If
        If Tresc.Contains(ChrW(280)) Then ' Ę
            Return True
        End If
        If Tresc.Contains(ChrW(321)) Then ' Ł
            Return True
        End If
        If Tresc.Contains(ChrW(323)) Then ' Ń
            Return True
        End If
        If Tresc.Contains(ChrW(211)) Then ' Ó
            Return True
        End If
        If Tresc.Contains(ChrW(346)) Then ' Ś
            Return True
        End If
        If Tresc.Contains(ChrW(377)) Then ' Ź
            Return True
        End If
        If Tresc.Contains(ChrW(379)) Then ' Ż
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Expects reply lines like "n:NNN..." numbered one after another from 1. For "1:004..." and
    ''' "2:009..." it adds 4 and 9 to the list. It returns False when a number is out of order or a
    ''' line can't be parsed, and numbers added before that point stay in the list.
    ''' </summary>
    Public Function SprawdzOdczytEDI(ByVal Tresc As String, ByRef ListaUzywNrEDI As ArrayList) As Boolean
        Dim Linie() As String
        SprawdzOdczytEDI = True
        ' CChar takes only the first character of vbNewLine, so the text is split on CR alone.
        Linie = Tresc.Split(CChar(vbNewLine))
        Try
            Dim i As Integer = 0
            Dim j As Integer
            Dim Rozdzielacz() As Char
            Rozdzielacz = New Char(0) {":"c}
            Dim Pozycja As String
            Dim DaneEDi() As String
            For Each Pozycja In Linie
                ' The closing OK marker and empty pieces are skipped and do not advance the line
                ' counter.
                If Pozycja <> "OK-SEND-TRA-EX3" And Pozycja <> "" Then
                    DaneEDi = Pozycja.Split(Rozdzielacz, 2)
                    i = i + 1
                    If i <> CInt(DaneEDi(0)) Then
                        SprawdzOdczytEDI = False
                        Exit For
                    End If
                    j = CInt(DaneEDi(1).Substring(0, 3))
                    ListaUzywNrEDI.Add(j)
                End If
            Next
        Catch ex As Exception
            SprawdzOdczytEDI = False
        End Try
    End Function

    ''' <summary>
    ''' Closes the port and waits 300 ms before setting it up again, since SerialPort refuses a
    ''' PortName change while it is open. Failures from UstawComa, such as a non-numeric baud
    ''' setting, or from Open are shown as a hint to the user and not rethrown.
    ''' </summary>
    Private Sub PolaczComISprawdz()
        If SerialPortCom.IsOpen Then
            SerialPortCom.Close()
        End If
        System.Threading.Thread.Sleep(300)
        Try
            UstawComa()
            SerialPortCom.Open()
        Catch ex As Exception
            MessageBox.Show("Wciśnij klawisz 6 w głównym menu kolektora" & vbNewLine & _
                            "i umieść kolektor w doku komunikacyjnym.", "Komunikacja z kolektorem", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Each of the first three radio buttons maps to its own port number and baud settings, each
    ''' with a default: COM1 at 115200, COM3 at 38400, COM5 at 115200. The last branch, COM7 at
    ''' 115200, is used when none of those three is checked.
    ''' </summary>
    Private Sub UstawComa()
        If RadioCom8300RS.Checked Then
            SerialPortCom.PortName = "COM" & OdczytParam("Konfiguracja", "Numer portu Com dla 8300 RS-232", "1")
            SerialPortCom.BaudRate = CInt(OdczytParam("Konfiguracja", "Prędkość portu Com dla 8300 RS-232", "115200"))
        Else
            If RadioCom8300Dok.Checked Then
                SerialPortCom.PortName = "COM" & OdczytParam("Konfiguracja", "Numer portu Com dla 8300 DOK-IR", "3")
                SerialPortCom.BaudRate = CInt(OdczytParam("Konfiguracja", "Prędkość portu Com dla 8300 DOK-IR", "38400"))
            Else
                If RadioCom8400Bt.Checked Then
                    SerialPortCom.PortName = "COM" & OdczytParam("Konfiguracja", "Numer portu Com dla 8400 Bluetooth", "5")
                    SerialPortCom.BaudRate = CInt(OdczytParam("Konfiguracja", "Prędkość portu Com dla 8400 Bluetooth", "115200"))
                Else
                    SerialPortCom.PortName = "COM" & OdczytParam("Konfiguracja", "Numer portu Com dla 8400 VCOM", "7")
                    SerialPortCom.BaudRate = CInt(OdczytParam("Konfiguracja", "Prędkość portu Com dla 8400 VCOM", "115200"))
                End If
            End If
        End If
    End Sub

End Class
