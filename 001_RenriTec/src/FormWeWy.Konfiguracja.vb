' Reads the form's settings from the current user's registry into shared connection and
' transmission variables, and mirrors them in the radio buttons and checkboxes. Missing server,
' database, DSN or driver settings, a machine not marked as transmitting, or any read error
' disables both panels and stops loading. Otherwise the saved window position is restored and the
' goods-group checklist and warehouse list are filled through DajPolaczenie, which builds its ADO
' connection from those variables. Closing saves the position and sets Przerwij. The file also
' holds fixed-width text and number formatters that use '.' as the decimal separator.
Imports ADODB
Imports Microsoft.Win32

Partial Public Class FormWeWy
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The position is saved before Przerwij is set, and ZapiszTylkoPoz stores it only while the
    ''' window is in the Normal state.
    ''' </summary>
    Private Sub FormWeWy_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ZapiszTylkoPoz(Me)
        Przerwij = True
    End Sub

    ''' <summary>
    ''' Settings must be read before OdczytajTylkoPoz and CheckListaIMagazyny run, because
    ''' DajPolaczenie builds its connection from SerwerSQL, BazaSQL, Driver, DSN, UserSQL and Haslo.
    ''' Each early Exit Sub also skips the position restore and the list filling.
    ''' </summary>
    Private Sub FormWeWy_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.PanelWysuwany.BackColor = Color.White
        LblRodzajTransm.Text = ""
        Try
            SerwerSQL = OdczytParam("Konfiguracja", "Serwer", "")
            BazaSQL = OdczytParam("Konfiguracja", "Baza", "")
            Driver = OdczytParam("Konfiguracja", "Driver", "")
            ' DSN and PolaczeniePCM are both read from the same "PolaczeniePCM" value.
            DSN = OdczytParam("Konfiguracja", "PolaczeniePCM", "")
            PolaczeniePCM = OdczytParam("Konfiguracja", "PolaczeniePCM", "")
            UserSQL = OdczytParam("Konfiguracja", "User", "")
            ' This only ever sets UserPass to True, so any other Auth value leaves its earlier
            ' value in place. Likewise the next line only clears WysylajTylkoAktywne, and a
            ' missing value counts as "Wszystkie towary".
            If OdczytParam("Konfiguracja", "Auth", "") = "UserPass" Then UserPass = True
            If OdczytParam("Konfiguracja", "Domyślny rodzaj transmisji", "Wszystkie towary") = "Wszystkie towary" Then WysylajTylkoAktywne = False
            ' Because Or evaluates every test, any one of the four settings being empty is enough
            ' to block the form.
            If SerwerSQL = "" Or BazaSQL = "" Or DSN = "" Or Driver = "" Then
                MessageBox.Show("Program do ubsługi kolektora danych CPT-8x00 nie jest skonfigurowany" & vbCrLf & _
                                "Uruchom program ""Konfiguracja kolektora CipherLab CPT do współpracy z PC-Marketem"" z Menu Start", _
                                "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                BlokujBut()
                Exit Sub
            End If

            ' Appending a space and trimming turns a missing or blank value into "", and the next
            ' line then makes it "\". "C:\Dane" becomes "C:\Dane\".
            Katalog = Trim(OdczytParam("Konfiguracja", "Katalog", "") & " ")
            If Not Katalog.EndsWith("\") Then Katalog &= "\"
            KatalogEdi = Trim(OdczytParam("Konfiguracja", "Katalog EDI", "") & " ")
            If Not KatalogEdi.EndsWith("\") Then KatalogEdi &= "\"
            If OdczytParam("Konfiguracja", "Metoda importu dokumentów w PC-Markecie", "nic") = "Pliki EDI" Then ImportPrzezEDI = True

            ' The value must be exactly "Tak". A missing value also blocks the form, but the
            ' settings read above stay set.
            If OdczytParam("Konfiguracja", "Transmisyjny", "") <> "Tak" Then
                MessageBox.Show("Ten komputer nie jest skonfigurowany jako transmisyjny do kolektora.", _
                                "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Information)
                BlokujBut()
                Exit Sub
            End If
            ' The same value is read up to three times. Anything other than the three listed
            ' strings, including a missing value, selects RadioCom8400VCom.
            If OdczytParam("Konfiguracja", "Domyślne urządzenie/port", "") = "8300 RS-232" Then
                RadioCom8300RS.Checked = True
            ElseIf OdczytParam("Konfiguracja", "Domyślne urządzenie/port", "") = "8300 DOK-IR" Then
                RadioCom8300Dok.Checked = True
            ElseIf OdczytParam("Konfiguracja", "Domyślne urządzenie/port", "") = "8400 Bluetooth" Then
                RadioCom8400Bt.Checked = True
            Else
                RadioCom8400VCom.Checked = True
            End If

            ' An unknown or missing method ("nic" is the default) falls through to
            ' RadioSyncZmianyIstotneEtyk.
            If OdczytParam("Konfiguracja", "Metoda synchronizacji", "nic") = "wszystkie zmiany" Then
                RadioSyncWszystZmiany.Checked = True
            ElseIf OdczytParam("Konfiguracja", "Metoda synchronizacji", "nic") = "wszystkie zmiany poza stanem magazynu" Then
                RadioSyncZmianyPozaStanem.Checked = True
            Else
                RadioSyncZmianyIstotneEtyk.Checked = True
            End If

            ' Additional codes and delete-without-asking default to "Tak" when the value is
            ' missing, while short and weighted codes default to "Nie".
            If OdczytParam("Konfiguracja", "Kody dodatkowe", "Tak") = "Tak" Then
                CheckKodyDod.Checked = True
            Else
                CheckKodyDod.Checked = False
            End If

            If OdczytParam("Konfiguracja", "Kasuj bez pytania", "Tak") = "Tak" Then
                KasujBezPytania = True
            Else
                KasujBezPytania = False
            End If

            If OdczytParam("Konfiguracja", "Kody krótkie", "Nie") = "Tak" Then
                CheckKodyKrotkie.Checked = True
            Else
                CheckKodyKrotkie.Checked = False
            End If

            If OdczytParam("Konfiguracja", "Kody ważone", "Nie") = "Tak" Then
                CheckKodyWazone.Checked = True
            Else
                CheckKodyWazone.Checked = False
            End If

            If OdczytParam("Konfiguracja", "Wyślij także usunięte", "Nie") = "Tak" Then
                WyslijUsuniete = True
            End If

            If OdczytParam("Konfiguracja", "Tow z wybranych grup", "Nie") = "Tak" Then
                RadioTowZGrup.Checked = True
            Else
                RadioTowWszyst.Checked = True
            End If

            If OdczytParam("Konfiguracja", "Użyj niestandardowej nazwy towaru", "Nie") = "Tak" Then
                UzyjNazwyNiestandard = True
            End If

            ' Replacing "ó" and removing spaces turns a stored "Skrót" into "Skrot" and "Opis 1"
            ' into "Opis1". NiestandardowaNazwa then compares these forms case-insensitively.
            PoleNazwyNiestandard = OdczytParam("Konfiguracja", "Pole niestandardowej nazwy towaru", "").Replace("ó", "o").Replace(" ", "")
            Dim Sz As New Szyfrowanie
            ' If Decrypt fails, Haslo is left empty and loading continues.
            Try
                Haslo = Sz.Decrypt(OdczytParam("Konfiguracja", "Pass", ""))
            Catch ex As Exception
                Haslo = ""
            End Try

        Catch ex As Exception
            ' Any other error while reading settings leaves both panels disabled and skips the
            ' position restore and the lists.
            MessageBox.Show("Wystąpił błąd podczas odczytu konfiguracji" & vbCrLf & _
                            "(" & ex.Message & ")", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            BlokujBut()
            Exit Sub
        End Try

        OdczytajTylkoPoz(Me)
        CheckListaIMagazyny()
    End Sub

    ''' <summary>
    ''' Both lists are cleared first, so calling this again does not add duplicates. If
    ''' DajPolaczenie returns Nothing, it has already shown its own message, and the combo keeps
    ''' only the "&lt;&lt;Wybierz&gt;&gt;" placeholder.
    ''' </summary>
    Private Sub CheckListaIMagazyny()
        Try

            Me.CheckedListaGrup.Items.Clear()
            Me.ComboMagazyn.Items.Clear()
            Me.ComboMagazyn.Items.Add("<<Wybierz>>")
            Me.ComboMagazyn.Text = "<<Wybierz>>"
            Me.CheckedListaGrup.Enabled = Me.RadioTowZGrup.Checked
            Dim Polacz As Connection = DajPolaczenie()
            If Polacz Is Nothing Then Exit Sub

            ' One Recordset serves both queries. It must be closed before it is reopened, and both
            ' cursors are static and read-only.
            Dim rs As New RecordsetClass
            Dim s As String
            Dim nazwaGrupy As String
            s = "SELECT AsId, Nazwa FROM Asort WITH (NOLOCK)"
            rs.Open(s, Polacz, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
            Do While Not rs.EOF
                ' The trimmed group name is shown in the list and is also used as the registry
                ' value name under the Asortymenty key.
                nazwaGrupy = Trim(rs.Fields("Nazwa").Value & " ")
                ' The checked state is the stored "True"/"False" under Asortymenty. A value CBool
                ' cannot read ends the whole load in the Catch, which reports it; both lists stay
                ' partly filled.
                Me.CheckedListaGrup.Items.Add(nazwaGrupy, CBool(OdczytParam("Asortymenty", nazwaGrupy, "False")))
                rs.MoveNext()
            Loop
            rs.Close()
            s = "SELECT Nazwa FROM Magazyn WITH (NOLOCK)"
            rs.Open(s, Polacz, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
            Do While Not rs.EOF
                nazwaGrupy = Trim(rs.Fields("Nazwa").Value & " ")
                Me.ComboMagazyn.Items.Add(nazwaGrupy)
                rs.MoveNext()
            Loop
            rs.Close()
            ' The stored warehouse name is put straight into Text. If that assignment throws, the
            ' placeholder is shown instead.
            Try
                Me.ComboMagazyn.Text = OdczytParam("Konfiguracja", "Magazyn", "")
            Catch ex As Exception
                Me.ComboMagazyn.Text = "<<Wybierz>>"
            End Try
            Polacz.Close()
        Catch ex As Exception
            MessageBox.Show("Wystąpił błąd podczas odczytu grup towarów i magazynów" & vbCrLf & _
                            "(" & ex.Message & ")", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, so the group list is usable only while RadioTowZGrup
    ''' is checked.
    ''' </summary>
    Private Sub RadioTow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioTowWszyst.CheckedChanged, RadioTowZGrup.CheckedChanged
        Me.CheckedListaGrup.Enabled = Me.RadioTowZGrup.Checked
    End Sub

    ''' <summary>
    ''' CreateSubKey creates any missing part of the
    ''' SOFTWARE\PELRIMEX\&lt;NazwaApl&gt;\Grupa\PodGrupa path before the string value is written.
    ''' Errors are rethrown to the caller.
    ''' </summary>
    Private Sub ZapiszParam(ByVal Grupa As String, ByVal PodGrupa As String, ByVal NazwaParam As String, ByVal WartoscParam As String)
        Try
            Dim rejestrp As RegistryKey = Registry.CurrentUser
            Dim podrejestr As RegistryKey = rejestrp.CreateSubKey("SOFTWARE\\PELRIMEX\\" & NazwaApl & "\\" & Grupa & "\\" & PodGrupa, RegistryKeyPermissionCheck.ReadWriteSubTree)
            podrejestr.SetValue(NazwaParam, WartoscParam)
        Catch e As Exception
            Throw e
        End Try
    End Sub
    ''' <summary>
    ''' Same as the four-argument overload, but writes one level higher, directly under the Grupa
    ''' key.
    ''' </summary>
    Friend Sub ZapiszParam(ByVal Grupa As String, ByVal NazwaParam As String, ByVal WartoscParam As String)
        Try
            Dim podrejestr As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\PELRIMEX\\" & NazwaApl & "\\" & Grupa, RegistryKeyPermissionCheck.ReadWriteSubTree)
            podrejestr.SetValue(NazwaParam, WartoscParam)
        Catch e As Exception
            Throw e
        End Try
    End Sub

#Disable Warning BC42105 ' Nie wszystkie ścieżki zwracają wartość
    ''' <summary>
    ''' Opens the key read-only. If the key is missing, or the value within it is missing, the
    ''' default is returned. Unlike the three-argument overload, it never falls back to the
    ''' NazwaAplOld key.
    ''' </summary>
    Private Function OdczytParam(ByVal Grupa As String, ByVal PodGrupa As String, ByVal NazwaParam As String, ByVal WartoscDomyslna As String) As String
        Try
            Dim podrejestrp As RegistryKey
            podrejestrp = Registry.CurrentUser.OpenSubKey("SOFTWARE\\PELRIMEX\\" & NazwaApl & "\\" & Grupa & "\\" & PodGrupa, False)
            If podrejestrp Is Nothing Then
                Return WartoscDomyslna
            Else
                Return CType(podrejestrp.GetValue(NazwaParam, WartoscDomyslna), String)
            End If
        Catch e As Exception
            Throw e
        End Try
    End Function
#Enable Warning BC42105 ' Nie wszystkie ścieżki zwracają wartość

#Disable Warning BC42105 ' Nie wszystkie ścieżki zwracają wartość
    ''' <summary>
    ''' The old application key is searched only when the whole Grupa key is absent under NazwaApl.
    ''' If the new key exists but lacks NazwaParam, the default is returned without checking the old
    ''' key.
    ''' </summary>
    Friend Function OdczytParam(ByVal Grupa As String, ByVal NazwaParam As String, ByVal WartoscDomyslna As String) As String
        Try
            Dim podrejestr As RegistryKey
            podrejestr = Registry.CurrentUser.OpenSubKey("SOFTWARE\\PELRIMEX\\" & NazwaApl & "\\" & Grupa, False)
            If podrejestr Is Nothing Then
                'szukamy pod nazwa starego programu
                Dim podrejestrOld As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\PELRIMEX\\" & NazwaAplOld & "\\" & Grupa, False)
                If podrejestrOld Is Nothing Then
                    Return WartoscDomyslna
                Else
                    Return CType(podrejestrOld.GetValue(NazwaParam, WartoscDomyslna), String)
                End If
            Else
                Return CType(podrejestr.GetValue(NazwaParam, WartoscDomyslna), String)
            End If
        Catch e As Exception
            Throw e
        End Try

    End Function
#Enable Warning BC42105 ' Nie wszystkie ścieżki zwracają wartość

    ''' <summary>
    ''' Minimized or maximized coordinates are never stored, so the last normal-state position is
    ''' kept.
    ''' </summary>
    Private Sub ZapiszTylkoPoz(ByRef Formul As Form)
        If Formul.WindowState = FormWindowState.Normal Then
            ZapiszParam("Ustawienia okien", Formul.Name, "Left", CStr(Formul.Left))
            ZapiszParam("Ustawienia okien", Formul.Name, "Top", CStr(Formul.Top))
        End If

    End Sub

    ''' <summary>
    ''' The current position is passed as the default. If either stored value is not a valid
    ''' integer, CInt throws and both coordinates go back to where they were, even if Left was
    ''' already applied.
    ''' </summary>
    Private Sub OdczytajTylkoPoz(ByRef Formul As Form)
        Dim Lewa, Gora As Integer
        Lewa = Formul.Left
        Gora = Formul.Top

        Try
            Formul.Left = CInt(OdczytParam("Ustawienia okien", Formul.Name, "Left", CStr(Lewa)))
            Formul.Top = CInt(OdczytParam("Ustawienia okien", Formul.Name, "Top", CStr(Gora)))
        Catch ex As Exception
            Formul.Left = Lewa
            Formul.Top = Gora
        End Try
        ' The limits come only from the primary screen's working area and are doubled when there
        ' is more than one monitor. With a 1920-wide primary screen and two monitors, Left may
        ' range from -1920 to 3840; on one monitor, from 0 to 1920. Any value outside the range is
        ' set to 20.
        If Formul.Left > Screen.PrimaryScreen.WorkingArea.Width + IIf(Screen.AllScreens.Length > 1, Screen.PrimaryScreen.WorkingArea.Width, 0) Then Formul.Left = 20
        If Formul.Left < IIf(Screen.AllScreens.Length > 1, -Screen.PrimaryScreen.WorkingArea.Width, 0) Then Formul.Left = 20
        If Formul.Top > Screen.PrimaryScreen.WorkingArea.Height + IIf(Screen.AllScreens.Length > 1, Screen.PrimaryScreen.WorkingArea.Height, 0) Then Formul.Top = 20
        If Formul.Top < IIf(Screen.AllScreens.Length > 1, -Screen.PrimaryScreen.WorkingArea.Height, 0) Then Formul.Top = 20
    End Sub

    ''' <summary>
    ''' Disables the top and inner panels, and Load calls this on every failure path.
    ''' </summary>
    Public Sub BlokujBut()
        PanelGora.Enabled = False
        PanelWew.Enabled = False
    End Sub

    Public Sub OdBlokujBut()
        PanelGora.Enabled = True
        PanelWew.Enabled = True
    End Sub

    'Funkcje
    Public Function NumA(ByVal Liczba As Decimal) As String
        ' Tries 0, 1, 2… decimals until the text parses back to the same value. So 12.50 gives
        ' "12.5": F0 yields a whole number that does not match, while F1 matches because 12.50
        ' equals 12.5. The loop ends because a Decimal has at most 28 decimal places.
        Dim i As Integer = 0
        NumA = Liczba.ToString("F" & CStr(i))
        Do While Liczba <> CDec(NumA)
            i += 1
            NumA = Liczba.ToString("F" & CStr(i))
        Loop
        ' CDec parses with the current culture, so the round-trip check also works where ',' is
        ' the separator. Only the final text is changed to use '.'.
        NumA = NumA.Replace(",", ".")
    End Function

    Public Function NumA(ByVal Liczba As Decimal, ByVal Dlugosc As Integer) As String
        ' Left-aligns the value in a field of Dlugosc characters, padding or cutting it.
        ' NumA(3.25D, 6) gives "3.25" followed by two spaces.
        NumA = Mid(NumA(Liczba).Trim & StrDup(Dlugosc, " "), 1, Dlugosc)
    End Function

    Public Function Num2(ByVal Liczba As Decimal) As String
        ' Always gives two decimals, so 7 becomes "7.00".
        Num2 = Liczba.ToString("0.00").Replace(",", ".")
    End Function

    Public Function Num2(ByVal Liczba As Decimal, ByVal Dlugosc As Integer) As String
        ' Longer results are cut from the right, so Num2(1234.5D, 5) gives "1234." without its
        ' decimals.
        Num2 = Mid(Liczba.ToString("0.00").Replace(",", ".").Trim & StrDup(Dlugosc, " "), 1, Dlugosc)
    End Function

    Public Function Num3(ByVal Liczba As Decimal) As String
        Num3 = Liczba.ToString("0.000").Replace(",", ".")
    End Function

    Public Function Num3(ByVal Liczba As Decimal, ByVal Dlugosc As Integer) As String
        Num3 = Mid(Liczba.ToString("0.000").Replace(",", ".").Trim & StrDup(Dlugosc, " "), 1, Dlugosc)
    End Function

    Public Function Txt(ByVal Tresc As String, ByVal Dlugosc As Integer) As String
        ' Tabs, CR and LF become spaces. Two passes of collapsing double spaces reduce runs of up
        ' to four spaces to one, while longer runs keep more than one. The text is then trimmed,
        ' left-aligned and padded or cut to Dlugosc.
        Txt = Mid(Tresc.Replace(Chr(9), " ").Replace(Chr(13), " ").Replace(Chr(10), " ").Replace("  ", " ").Replace("  ", " ").Trim & StrDup(Dlugosc, " "), 1, Dlugosc)
    End Function

    Public Function Txt0(ByVal Tresc As String, ByVal Dlugosc As Integer) As String
        ' Right-aligns the text with leading zeros and keeps its rightmost Dlugosc characters.
        ' Txt0("123", 6) gives "000123", and Txt0("1234567", 6) gives "234567".
        Txt0 = Microsoft.VisualBasic.Right(StrDup(Dlugosc, "0") & Tresc.Replace(Chr(9), " ").Replace(Chr(13), " ").Replace(Chr(10), " ").Replace("  ", " ").Replace("  ", " ").Trim, Dlugosc)
    End Function

    Public Function TxtR(ByVal Tresc As String, ByVal Dlugosc As Integer) As String
        ' Same cleanup and right alignment as Txt0, but pads with spaces.
        TxtR = Microsoft.VisualBasic.Right(StrDup(Dlugosc, " ") & Tresc.Replace(Chr(9), " ").Replace(Chr(13), " ").Replace(Chr(10), " ").Replace("  ", " ").Replace("  ", " ").Trim, Dlugosc)
    End Function

    Public Function TxtL(ByVal Tresc As String, ByVal Dlugosc As Integer) As String
        ' Produces the same result as Txt, using Left instead of Mid.
        TxtL = Microsoft.VisualBasic.Left(Tresc.Replace(Chr(9), " ").Replace(Chr(13), " ").Replace(Chr(10), " ").Replace("  ", " ").Replace("  ", " ").Trim & StrDup(Dlugosc, " "), Dlugosc)
    End Function

    ''' <summary>
    ''' Uses a DSN with a user name and password when UserPass is set. Otherwise it uses Windows
    ''' authentication with the provider-style keys chosen by the Driver prefix. On failure it shows
    ''' a message and returns Nothing, so callers must check for Nothing and close the connection
    ''' they receive.
    ''' </summary>
    Public Function DajPolaczenie() As Connection
        Dim Polacz As Connection = Nothing
        Try
            Polacz = New Connection()
            If UserPass Then
                Polacz.Open("DSN=" & DSN & ";UID=" & UserSQL & ";PWD=" & Haslo & ";", "", "", -1)
            Else
                If Driver.StartsWith("SQLNC") Then
                    Polacz.Open("Provider=" & Driver & ";Server=" & SerwerSQL & ";Database=" & BazaSQL & ";Trusted_Connection=yes;", "", "", -1)
                Else
                    Polacz.Open("Provider=" & Driver & ";Data Source=" & SerwerSQL & ";Initial Catalog=" & BazaSQL & ";Integrated Security=SSPI;", "", "", -1)
                End If
            End If
            Polacz.IsolationLevel = IsolationLevelEnum.adXactReadUncommitted
        Catch ex As Exception
            MessageBox.Show("Wystąpił błąd podczas połączenia z bazą danych" & vbCrLf & _
                            "(" & ex.Message & ")", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Polacz = Nothing
        End Try
        Return Polacz
    End Function

    ''' <summary>
    ''' Returns a select-list expression. Only the five listed field names are ever inserted into
    ''' the SQL text, and any other setting gives the plain column without an AS alias. With "t."
    ''' and "Opis2" the result is "CASE WHEN RTRIM(t.Opis2) = '' THEN t.Nazwa ELSE t.Opis2 END AS
    ''' Nazwa", so a blank custom field falls back to Nazwa.
    ''' </summary>
    Private Function NiestandardowaNazwa(Optional ByVal AliasTabeliIKropka As String = "") As String
        NiestandardowaNazwa = AliasTabeliIKropka & "Nazwa"
        If UzyjNazwyNiestandard AndAlso (PoleNazwyNiestandard.ToLower = "skrot" _
                                Or PoleNazwyNiestandard.ToLower = "opis1" _
                                Or PoleNazwyNiestandard.ToLower = "opis2" _
                                Or PoleNazwyNiestandard.ToLower = "opis3" _
                                Or PoleNazwyNiestandard.ToLower = "opis4") Then
            NiestandardowaNazwa = "CASE WHEN RTRIM(" & AliasTabeliIKropka & PoleNazwyNiestandard & ") = '' THEN " & AliasTabeliIKropka & "Nazwa ELSE " & AliasTabeliIKropka & PoleNazwyNiestandard & " END AS Nazwa"
        End If
    End Function
End Class
