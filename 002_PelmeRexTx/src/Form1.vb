' Sends product data from a SQL Server database to a handheld data collector over a serial port,
' and keeps a local copy of what the device holds so a run can send only the records that changed.
' Form1_Load reads the registry settings and restores the window position, and TimerStart then
' calls Dzialaj once the form is running. Dzialaj asks the device for its status, then builds and
' runs the product query. It fills a copy table from a disk file or from the device, compares each
' fixed-width record with it, and writes the changed records, waiting for the device to
' acknowledge each one before sending the next. The copy is saved under the device serial number,
' and Dzialaj ends every one of its paths by closing the port and exiting through Pozamykaj.
Imports ADODB
Imports Microsoft.Win32
Imports System.Text
Imports System.IO
Imports System.Threading

Public Class Form1
    ''' <summary>
    ''' Set when the device reports a write or format error, or when the user chooses to stop after
    ''' a missing acknowledgement. It ends the send loop and also blocks both the copy save and the
    ''' closing DATE-DB step.
    ''' </summary>
    Dim Przerwij As Boolean = False
    Dim Katalog As String
    Dim UserSQL As String
    Dim Haslo As String
    Dim UserPass As Boolean = False
    Dim BazaSQL As String
    Dim SerwerSQL As String
    Dim DSN As String
    Dim Driver As String
    ''' <summary>
    ''' Registry key names under SOFTWARE. Settings are read from NazwaApl first, and the
    ''' three-argument OdczytParam falls back to NazwaAplOld only when the whole group key is
    ''' missing under the new name.
    ''' </summary>
    Dim NazwaAplOld As String = "CPT-8x00 PRO - PC-Market"
    Dim NazwaApl As String = "PelmeRex - PC-Market"
    ''' <summary>
    ''' Filled by StatusKolektora from the "Date DB" line of the STATUS reply. PobierzBazeZPliku
    ''' trusts the disk copy only when the copy's first line equals this value formatted as
    ''' yyyy-MM-dd HH:mm:ss. It stays the default date when the line is absent or cannot be parsed.
    ''' </summary>
    Dim DataBazyDanychKolekt As Date = Nothing
    Dim KasujBezPytania As Boolean = True
    ''' <summary>
    ''' Cleared at load when the default transmission kind is "Wszystkie towary", which is also the
    ''' value used when the setting is missing. When it stays True, the query keeps only rows with
    ''' PoziomCen = 0.
    ''' </summary>
    Dim WysylajTylkoAktywne As Boolean = True
    ''' <summary>
    ''' Widths of the fixed-width record fields, in the order Dzialaj concatenates them after the
    ''' 7-character command prefix. The copy comparisons take their offsets from these widths, so
    ''' changing one shifts every later offset, and copies stored in the old layout no longer line
    ''' up.
    ''' </summary>
    Dim DlugKod As Integer = 13
    Dim DlugNazwa As Integer = 80
    Dim DlugCenaDet As Integer = 8
    Dim DlugCenaZak As Integer = 8
    Dim DlugStan As Integer = 10
    Dim DlugVAT As Integer = 4
    Dim DlugJM As Integer = 10
    Dim DlugCKU As Integer = 8
    Dim DlugCenaPrzel As Integer = 8
    Dim DlugPrzelicznik As Integer = 8
    Dim DlugWysylacUrz As Integer = 1
    Dim DlugDataZmiany As Integer = 19
    Dim DlugProducent As Integer = 25
    Dim DlugJM2 As Integer = 8
    ''' <summary>
    ''' 17 plus the eleven base field widths: 17 + 169 = 186 with the values above. SprawdzIlosc
    ''' uses it to estimate device capacity. The maximum adds the optional producer and second-unit
    ''' fields: 186 + 25 + 8 = 219.
    ''' </summary>
    Dim DlugRekorduDB As Integer = 17 + DlugKod + DlugNazwa + DlugCenaDet + DlugCenaZak + DlugStan + DlugVAT + DlugJM + DlugCKU + DlugPrzelicznik + DlugWysylacUrz + DlugDataZmiany
    Dim DlugRekorduDBMax As Integer = DlugRekorduDB + DlugProducent + DlugJM2
    Dim WyslijUsuniete As Boolean = False
    ''' <summary>
    ''' Set by StatusKolektora from the device program version. When True, Dzialaj appends the
    ''' producer (25 characters) or the second unit (8 characters) after the change date of each
    ''' record.
    ''' </summary>
    Dim ProducentWbazie As Boolean = False
    Dim JM2Wbazie As Boolean = False
    ''' <summary>
    ''' Affects only the progress label text. Wszystko is chosen when the device reported zero
    ''' products, and Zmiany otherwise.
    ''' </summary>
    Enum TypTransmisji
        Zmiany
        Wszystko
    End Enum

    Dim MoznaZamknac As Int16 = 0
    Dim Zamknij As Boolean = False
    ''' <summary>
    ''' Held open from Form1_Load until near the end of Dzialaj. File.Open given only a mode and an
    ''' access shares the file with nobody, so a second running copy of the program fails to open it
    ''' and exits at load.
    ''' </summary>
    Dim StrumienTmp As FileStream
    ''' <summary>
    ''' Warehouse name matched against Magazyn.Nazwa to pick the stock rows. Quotes in it are
    ''' doubled before it goes into the SQL text.
    ''' </summary>
    Dim Magazyn As String
    ''' <summary>
    ''' Query switches read once at load. KodyDod adds one row per extra code, KodyKrotkie allows
    ''' codes shorter than 8 characters, Kodywazone allows codes whose 13th character is '?', and
    ''' TowZGrup limits the products to the groups ticked in the registry.
    ''' </summary>
    Dim KodyDod As Boolean = False
    Dim KodyKrotkie As Boolean = False
    Dim Kodywazone As Boolean = False
    Dim TowZGrup As Boolean = False
    Dim TylkoAktywne As Boolean = False
    ''' <summary>
    ''' Together these pick an alternative name column; see NiestandardowaNazwa for which values are
    ''' accepted.
    ''' </summary>
    Dim UzyjNazwyNiestandard As Boolean = False
    Dim PoleNazwyNiestandard As String = ""
    ''' <summary>
    ''' Form1_Load sets exactly one of these three. The chosen one decides which parts of a record
    ''' must differ from the copy before the record is sent.
    ''' </summary>
    Dim SyncWszystZmiany As Boolean = False
    Dim SyncZmianyPozaStanem As Boolean = False
    Dim SyncZmianyIstotneEtyk As Boolean = False
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With a debugger attached, the lock file is not opened, so the single-instance check does
        ' not apply.
        If Not Diagnostics.Debugger.IsAttached Then
            Try
                ' Fails when the Inwent folder under the program folder is missing, or when
                ' another instance holds the file. Either way the program exits before reading any
                ' settings.
                StrumienTmp = File.Open(Application.StartupPath & "\Inwent\a", FileMode.Create, FileAccess.ReadWrite)
            Catch ex As Exception
                MessageBox.Show("Upewnij się, że konfiguracja programu PC-Market jest prawidłowa" & vbCrLf & "i program do obsługi kolektora został zainstalowany we właściwym katalogu." & vbCrLf & "(" & ex.Message & ")", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Application.Exit()
                Exit Sub
            End Try
        End If

        Try
            ' Every setting comes from the "Konfiguracja" group through the three-argument
            ' OdczytParam, so a missing value takes the default given in each call instead of
            ' failing.
            SerwerSQL = OdczytParam("Konfiguracja", "Serwer", "")
            BazaSQL = OdczytParam("Konfiguracja", "Baza", "")
            Driver = OdczytParam("Konfiguracja", "Driver", "")
            DSN = OdczytParam("Konfiguracja", "PolaczeniePCM", "")
            UserSQL = OdczytParam("Konfiguracja", "User", "")
            If OdczytParam("Konfiguracja", "Auth", "") = "UserPass" Then UserPass = True
            ' A missing setting yields "Wszystkie towary" and clears WysylajTylkoAktywne. Any
            ' other stored text leaves the field True.
            If OdczytParam("Konfiguracja", "Domyślny rodzaj transmisji", "Wszystkie towary") = "Wszystkie towary" Then WysylajTylkoAktywne = False
            Magazyn = OdczytParam("Konfiguracja", "Magazyn", "")
            ' Anything except the exact text "Tak", including a missing value, stops the program
            ' here.
            If OdczytParam("Konfiguracja", "Transmisyjny", "") <> "Tak" Then
                MessageBox.Show("Ten komputer nie jest skonfigurowany jako transmisyjny do kolektora.", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Application.Exit()
                Exit Sub
            End If
            ' Exact text match. "wszystkie zmiany" compares whole records, and the "poza stanem
            ' magazynu" text ignores stock. Any other value, including the default "nic", selects
            ' the third comparison mode.
            If OdczytParam("Konfiguracja", "Metoda synchronizacji", "nic") = "wszystkie zmiany" Then
                SyncWszystZmiany = True
            ElseIf OdczytParam("Konfiguracja", "Metoda synchronizacji", "nic") = "wszystkie zmiany poza stanem magazynu" Then
                SyncZmianyPozaStanem = True
            Else
                SyncZmianyIstotneEtyk = True
            End If
            ' Extra codes default to on, while short codes and weighted codes default to off.
            If OdczytParam("Konfiguracja", "Kody dodatkowe", "Tak") = "Tak" Then
                KodyDod = True
            Else
                KodyDod = False
            End If
            If OdczytParam("Konfiguracja", "Kody krótkie", "Nie") = "Tak" Then
                KodyKrotkie = True
            Else
                KodyKrotkie = False
            End If
            If OdczytParam("Konfiguracja", "Kody ważone", "Nie") = "Tak" Then
                Kodywazone = True
            Else
                Kodywazone = False
            End If
            ' When on, the query drops its T.Aktywny = 1 filter, so inactive products are sent
            ' too.
            If OdczytParam("Konfiguracja", "Wyślij także usunięte", "Nie") = "Tak" Then WyslijUsuniete = True
            If OdczytParam("Konfiguracja", "Tow z wybranych grup", "Nie") = "Tak" Then
                TowZGrup = True
            Else
                TowZGrup = False
            End If
            If OdczytParam("Konfiguracja", "Użyj niestandardowej nazwy towaru", "Nie") = "Tak" Then UzyjNazwyNiestandard = True
            ' Normalised so that a stored "Skrót" or "Opis 1" becomes "Skrot" or "Opis1", the
            ' spellings NiestandardowaNazwa accepts after lowercasing.
            PoleNazwyNiestandard = OdczytParam("Konfiguracja", "Pole niestandardowej nazwy towaru", "").Replace("ó", "o").Replace(" ", "")
            Dim Sz As New Szyfrowanie
            Try
                ' Any exception from Decrypt leaves an empty password instead of aborting the
                ' load. The password is used only when UserPass selects the DSN login.
                Haslo = Sz.Decrypt(OdczytParam("Konfiguracja", "Pass", ""))
            Catch Ex As Exception
                Haslo = ""
            End Try
            ' Server and database are required even for the DSN login, although DajPolaczenie does
            ' not use them in that case.
            If SerwerSQL = "" Or BazaSQL = "" Then
                MessageBox.Show("Program do ubsługi kolektora danych CPT-8x00 nie jest prawidłowo skonfigurowany" & vbCrLf & "Uruchom program CPT8400_Konfig", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Application.Exit()
                Exit Sub
            End If
        Catch Ex As Exception
            MessageBox.Show("Wystąpił błąd podczas odczytu konfiguracji" & vbCrLf & "(" & Ex.Message & ")", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Application.Exit()
            Exit Sub
        End Try
        ' Dzialaj runs from TimerStart's tick after Load has returned, so the form is shown and
        ' its message loop is running while the transfer works.
        OdczytajTylkoPoz(Me)
        TimerStart.Start()
    End Sub

    ''' <summary>
    ''' Opens a new ADO connection on each call, and the caller closes it. When opening fails, it
    ''' shows a message and returns Nothing, so every caller has to check the result before use.
    ''' </summary>
    Function DajPolaczenie() As Connection
        DajPolaczenie = Nothing
        Try
            DajPolaczenie = New Connection
            ' UserPass selects a DSN login with the stored user and password. Otherwise integrated
            ' Windows login is used: Server/Database keywords when the Driver text starts with
            ' "SQLNC", and Data Source/Initial Catalog keywords for any other provider.
            If UserPass Then
                DajPolaczenie.Open("DSN=" & DSN & ";UID=" & UserSQL & ";PWD=" & Haslo & ";")
            ElseIf Driver.StartsWith("SQLNC") Then
                DajPolaczenie.Open("Provider=" & Driver & ";Server=" & SerwerSQL & ";Database=" & BazaSQL & ";Trusted_Connection=yes;")
            Else
                DajPolaczenie.Open("Provider=" & Driver & ";Data Source=" & SerwerSQL & ";Initial Catalog=" & BazaSQL & ";Integrated Security=SSPI;")
            End If
            ' Read-uncommitted matches the NOLOCK hints in the queries, so reads do not wait for
            ' other writers but can see rows that are not yet committed.
            DajPolaczenie.IsolationLevel = IsolationLevelEnum.adXactReadUncommitted
        Catch Ex As Exception
            MessageBox.Show("Wystąpił błąd podczas połączenia z bazą danych" & vbCrLf & "(" & Ex.Message & ")", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            DajPolaczenie = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the OR list for the Asort subquery from the registry "Asortymenty" group. Every value
    ''' whose data is the text "True" adds its value name with quotes doubled. For example,
    ''' A="True", B'x="True" and C="False" give " Nazwa = 'A' OR Nazwa = 'B''x'". It returns empty
    ''' text when nothing is ticked and throws when the group key does not exist.
    ''' </summary>
    Friend Function Asortymenty() As String
        Asortymenty = ""
        Dim klSrejestr As RegistryKey
        Try
            klSrejestr = Registry.CurrentUser.OpenSubKey("SOFTWARE\\PELRIMEX\\" & NazwaApl & "\\Asortymenty", False)
            If klSrejestr Is Nothing Then Throw New Exception("Brak informacji o asortymentach")
            Dim AsoWhere As String = " Nazwa = "
            For Each NazwaGrupy As String In klSrejestr.GetValueNames
                If klSrejestr.GetValue(NazwaGrupy, "") = "True" Then
                    Asortymenty += AsoWhere & "'" & NazwaGrupy.Replace("'", "''") & "'"
                    AsoWhere = " OR Nazwa = "
                End If
            Next
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    ''' <summary>
    ''' Formats with two decimals in the current culture, then turns a comma separator into a dot,
    ''' so 3.5 becomes "3.50" on a comma-decimal system. There is no padding; Num3 does the same
    ''' with three decimals.
    ''' </summary>
    Function Num(ByVal Liczba As Decimal) As String
        Num = Liczba.ToString("0.00").Replace(",", ".")
    End Function

    Function Num3(ByVal Liczba As Decimal) As String
        Num3 = Liczba.ToString("0.000").Replace(",", ".")
    End Function

    ''' <summary>
    ''' Same text, then whitespace is normalised, padded with spaces and cut to exactly Dlugosc
    ''' characters. For example, Num(3.5, 8) is "3.50" plus four spaces, while 1234567.891 formats
    ''' as "1234567.89" and is cut to "1234567." at width 8.
    ''' </summary>
    Function Num(ByVal Liczba As Decimal, ByVal Dlugosc As Integer) As String
        Num = Mid(Liczba.ToString("0.00").Replace(",", ".").Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " ").Replace("  ", " ").Replace("  ", " ").Trim & StrDup(Dlugosc, " "), 1, Dlugosc)
    End Function

    ''' <summary>
    ''' Three-decimal form of the padded Num. It is used for the conversion factor, so 1.5 at width
    ''' 8 becomes "1.500" plus three spaces.
    ''' </summary>
    Function Num3(ByVal Liczba As Decimal, ByVal Dlugosc As Integer) As String
        Num3 = Mid(Liczba.ToString("0.000").Replace(",", ".").Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " ").Replace("  ", " ").Replace("  ", " ").Trim & StrDup(Dlugosc, " "), 1, Dlugosc)
    End Function

    ''' <summary>
    ''' Turns tab, CR and LF into spaces and shrinks runs of spaces (two passes collapse up to four
    ''' spaces into one). It then trims, pads and cuts the text to exactly Dlugosc characters. For
    ''' example, Txt("  Ab" &amp; vbTab &amp; "c ", 6) gives "Ab c" plus two spaces. Every record
    ''' field goes through Txt, Num or Num3, which keeps the field offsets fixed.
    ''' </summary>
    Function Txt(ByVal Tresc As String, ByVal Dlugosc As Integer) As String
        Txt = Mid(Tresc.Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " ").Replace("  ", " ").Replace("  ", " ").Trim & StrDup(Dlugosc, " "), 1, Dlugosc)
    End Function

    ''' <summary>
    ''' Runs the whole transfer once. The order is: status, query text, connection, server time, row
    ''' count, copy load, record loop, final acknowledgement, copy save, DATE-DB and the closing
    ''' backlight and beep commands. Each of its paths, including the outer exception handler, ends
    ''' by calling Pozamykaj.
    ''' </summary>
    Sub Dzialaj()
        Dim TypTransm As TypTransmisji = TypTransmisji.Zmiany
        ' The status check must come first. It sets the product count label, the serial number,
        ' DataBazyDanychKolekt and the optional-field flags, which decide the command prefix, the
        ' copy file name, whether the copy file is trusted and the record length.
        If Not StatusKolektora() Then
            Pozamykaj()
            Exit Sub
        End If
        TimerUp.Start()
        Dim Asort As String
        Dim DataSerwer As Date
        Try
            Dim Rekordest As New Recordset
            Dim Polaczenie As Connection
            ProgressBar1.Value = 0
            Dim Zapyt As String
            Dim Zapyt1 As String
            Dim BazSel As String
            ' Zapyt holds the FROM/JOIN/WHERE tail. Both the count query and the data query reuse
            ' it, so both select the same rows.
            Zapyt = "  FROM" & vbCrLf
            ' With extra codes, the derived table T is the product table UNION one row per extra
            ' code. That row's CenaDet comes from the price column picked by the extra code's
            ' PoziomCen (1 to 4) and is 0 for any other value. UNION also drops rows that are
            ' exact duplicates.
            If KodyDod Then
                Zapyt += "(" & _
                    vbCrLf & _
                    vbTab & "SELECT    TowId" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", AsId" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", CAST(Kod AS varchar) AS Kod" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", " & NiestandardowaNazwa() & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", CenaDet" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", Stawka" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", CenaEw" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", JMId" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", CAST(CKU AS varchar) AS CKU" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", PoziomCen" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", IleWCalosci" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", Zmiana" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", Aktywny" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", Producent" & _
                    vbCrLf & _
                    vbTab & "FROM      Towar AS T1 WITH (NOLOCK)" & _
                    vbCrLf & _
                    vbTab & "UNION" & _
                    vbCrLf & _
                    vbTab & "SELECT    T2.TowId" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", T2.AsId" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", CAST(KD2.Kod AS varchar) AS Kod" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", " & NiestandardowaNazwa("T2.") & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", CASE WHEN KD2.PoziomCen = 1 THEN T2.CenaDet WHEN KD2.PoziomCen = 2 THEN T2.CenaHurt WHEN KD2.PoziomCen = 3 THEN T2.CenaNoc WHEN KD2.PoziomCen = 4 THEN T2.CenaDod ELSE 0 END AS CenaDet" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", T2.Stawka" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", T2.CenaEw" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", T2.JMId" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", CAST(T2.CKU AS varchar) AS CKU" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", T2.PoziomCen" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", T2.IleWCalosci" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", T2.Zmiana" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", T2.Aktywny" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", T2.Producent" & _
                    vbCrLf & _
                    vbTab & "FROM         Towar AS T2 WITH (NOLOCK)" & _
                    vbCrLf & _
                    vbTab & "INNER JOIN   KodDod AS KD2 WITH (NOLOCK) ON T2.TowId = KD2.TowId" & _
                    vbCrLf & _
                    ")" & _
                    vbCrLf & _
                    "AS T" & vbCrLf
            Else
                ' Without extra codes, T is the product table alone, with the same column list so
                ' the rest of the query stays unchanged.
                Zapyt += "(" & _
                    vbCrLf & _
                    vbTab & "SELECT    TowId" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", AsId" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", CAST(Kod AS varchar) AS Kod" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", " & NiestandardowaNazwa() & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", CenaDet" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", Stawka" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", CenaEw" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", JMId" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", CAST(CKU AS varchar) AS CKU" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", PoziomCen" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", IleWCalosci" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", Zmiana" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", Aktywny" & _
                    vbCrLf & _
                    vbTab & vbTab & vbTab & ", Producent" & _
                    vbCrLf & _
                    vbTab & "FROM      Towar AS T1 WITH (NOLOCK)" & _
                    vbCrLf & _
                    ")" & _
                    vbCrLf & _
                    "AS T" & vbCrLf
            End If

            ' The inner joins keep only products that have a unit row and a stock row. The
            ' producer, the note with Kolejnosc 147 and the second unit are left joins, so when
            ' they are missing ISNULL in BazSel turns them into empty text.
            Zapyt += "INNER JOIN JM WITH (NOLOCK) ON T.JMId = JM.JMId" & vbCrLf & _
            "INNER JOIN Istw AS S WITH (NOLOCK) ON T.TowId = S.TowId" & vbCrLf & _
             "LEFT JOIN Kontrahent AS K WITH (NOLOCK) ON T.Producent = K.KontrId" & vbCrLf & _
            "LEFT JOIN Notatki AS N WITH (NOLOCK) ON T.TowId = N.TowId AND N.Kolejnosc = 147" & vbCrLf & _
            "LEFT JOIN JM AS J WITH (NOLOCK) ON N.Tekst = J.JMId " & vbCrLf
            ' The WHERE opens a parenthesis that is closed after the optional filters, which keeps
            ' the appended AND conditions grouped.
            Zapyt += "WHERE (S.MagId IN ( SELECT MagId FROM Magazyn WITH (NOLOCK) WHERE Nazwa = '" & Magazyn.Replace("'", "''") & "' ) " & vbCrLf
            If Not WyslijUsuniete Then Zapyt += " AND T.Aktywny = 1 " & vbCrLf
            ' LEN >= 8 drops short codes, and the SUBSTRING test drops codes whose 13th character
            ' is '?'. PoziomCen = 0 is also the condition that makes WysylacUrz 'T' in BazSel.
            If Not KodyKrotkie Then Zapyt += " AND LEN(T.Kod)>=8 " & vbCrLf
            If Not Kodywazone Then Zapyt += " AND SUBSTRING(T.Kod,13,1) <> '?' " & vbCrLf
            If WysylajTylkoAktywne Then Zapyt += " AND T.PoziomCen = 0 " & vbCrLf
            ' Called even when TowZGrup is off, so a missing Asortymenty key throws here and the
            ' outer handler ends the run. With the group filter on but nothing ticked, Asort is
            ' empty and no group condition is added.
            Asort = Asortymenty()
            If TowZGrup And Asort.Length > 0 Then Zapyt += " AND T.AsId IN ( SELECT AsId FROM Asort WITH (NOLOCK) WHERE " & Asort & " ) "
            Zapyt += " ) " & vbCrLf
            ' The count query uses the same tail, so IleRek matches the rows BazSel returns unless
            ' the data changes between the two reads.
            Zapyt1 = "SELECT COUNT(*) AS ILE " & Zapyt
            ' CenaDet is the net price raised by Stawka, taken as hundredths of a percent and
            ' rounded to 2 places: 10.00 with Stawka 2300 gives 12.30. A negative Stawka adds
            ' nothing and shows VAT as 'zw.'. An integer Stawka of 2300 shows as '23%'. An empty
            ' CKU becomes 'Id:' plus the product id, and the change date is style-120 text of 19
            ' characters.
            BazSel = "SELECT  T.Kod, " & vbCrLf & _
                     vbTab & vbTab & "T.Nazwa, " & vbCrLf & _
                     vbTab & vbTab & "CAST(ROUND(T.CenaDet * (1 + CASE WHEN T.Stawka < 0 THEN CAST(0 AS decimal)" & _
                     " ELSE CAST(T .Stawka AS decimal) / 10000 END), 2) AS decimal(8, 2)) AS CenaDet," & vbCrLf & _
                     vbTab & vbTab & "CAST(T.CenaEw AS decimal(8, 2)) AS CenaZak, " & vbCrLf & _
                     vbTab & vbTab & "CAST(S.StanMag AS decimal(12, 3)) AS Stan, " & vbCrLf & _
                     vbTab & vbTab & "CASE WHEN T.Stawka < 0 THEN 'zw.' ELSE CAST(T .Stawka / 100 AS varchar) + '%' END" & _
                     " AS VAT, " & vbCrLf & _
                     vbTab & vbTab & "JM.Nazwa AS JM, " & vbCrLf & _
                     vbTab & vbTab & "CASE WHEN T.CKU = '' THEN 'Id:' + CAST(T.TowId AS VARCHAR(8)) ELSE T.CKU END AS CKU, " & vbCrLf & _
                     vbTab & vbTab & "T.IleWCalosci AS Przelicznik, " & vbCrLf & _
                     vbTab & vbTab & "CASE WHEN T.PoziomCen = 0 THEN 'T' ELSE 'N' END AS WysylacUrz, " & vbCrLf & _
                     vbTab & vbTab & "CONVERT(VARCHAR(19), T.Zmiana , 120) AS DataZmiany, " & vbCrLf & _
                     vbTab & vbTab & "ISNULL(K.Nazwa,'') AS Producent," & vbCrLf & _
                     vbTab & vbTab & "ISNULL(J.Nazwa,'') AS JednostkaPrzelicz" & vbCrLf & _
                     Zapyt

            Polaczenie = Nothing
            Try
                LblRodzajTransm.Text = "Nawiązywanie połączenia z bazą"
                ProgressBar1.Style = ProgressBarStyle.Marquee
                ' When opening fails, DajPolaczenie has already shown the error, so here the run
                ' just ends.
                Polaczenie = DajPolaczenie()
                If Polaczenie Is Nothing Then
                    LblRodzajTransm.Text = ""
                    ProgressBar1.Style = ProgressBarStyle.Blocks
                    Pozamykaj()
                    Exit Sub
                Else
                    LblRodzajTransm.Text = ""
                    ProgressBar1.Style = ProgressBarStyle.Blocks
                End If
            Catch Ex As Exception
                Pozamykaj()
                Exit Sub
            End Try
            ' Server time is read on a second connection. If that fails, DataSerwer becomes
            ' Nothing, the default date: DATE-DB is then skipped, and the default date is written
            ' as the copy file's first line.
            DataSerwer = Now()
            Application.DoEvents()
            Try
                Dim Polaczenie1 As Connection
                Polaczenie1 = DajPolaczenie()
                DataSerwer = Polaczenie1.Execute("SELECT GETDATE() AS DataCzasSerwera").Fields(0).Value
                Polaczenie1.Close()
            Catch Ex As Exception
                DataSerwer = Nothing
            End Try

            Rekordest.Open(Zapyt1, Polaczenie, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
            Dim IleRek As Integer = Rekordest.Fields(0).Value
            Rekordest.Close()
            Application.DoEvents()
            ' SprawdzIlosc compares the count with an estimate of device memory. The user may
            ' still choose to continue.
            If SprawdzIlosc(IleRek) Then
                If MessageBox.Show("Wybrana konfiguracja może doprowadzić do przepełnienia pamięci kolektora." & vbCrLf & _
                                    "Czy chcesz kontynuować", "Uwaga", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.No Then
                    Pozamykaj()
                    Exit Sub
                End If
            End If
            ProgressBar1.Maximum = IleRek
            Dim TabelaKopiiBazy As New DataTable
            TabelaKopiiBazy.Columns.Add("EAN", GetType(String))
            TabelaKopiiBazy.Columns.Add("Rekord", GetType(String))
            TabelaKopiiBazy.PrimaryKey = New DataColumn() {TabelaKopiiBazy.Columns(0)}
            ' A product count of "0" means the device is empty. No copy is loaded, every record is
            ' sent with ADO-DB:, and the empty table fills as the records pass. Any other label
            ' text, including "---", loads a copy.
            If LblIleTowarow.Text = "0" Then
                TypTransm = TypTransmisji.Wszystko
            Else
                LblRodzajTransm.Text = "Sprawdzenie kopii bazy kolektora"
                ProgressBar1.Style = ProgressBarStyle.Marquee
                Application.DoEvents()
                ' A disk copy for this serial number is used first. PobierzBazeZPliku itself
                ' switches to the device when the file's date does not match the device's database
                ' date.
                If IO.File.Exists(Application.UserAppDataPath & "\Baza " & LblNumerSeryjny.Text & ".txt") Then
                    'Pobieranie bazy z plików
                    PobierzBazeZPliku(TabelaKopiiBazy)
                Else
                    'Pobieranie bazy z kolektora
                    PobierzBazeZKolektora(TabelaKopiiBazy)
                End If
            End If
            LblRodzajTransm.Text = "Sprawdzenie kopii bazy kolektora"
            ProgressBar1.Style = ProgressBarStyle.Blocks
            ProgressBar1.Maximum = IleRek
            Application.DoEvents()
            Rekordest.Open(BazSel, Polaczenie, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
            ' With no rows, Pozamykaj asks the application to exit. Application.Exit returns, so
            ' the closing steps after this If still run.
            If Rekordest.EOF Then
                MessageBox.Show("Brak danych do wysłania", "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Pozamykaj()
            Else
                Dim IleDodanych As Integer = 0
                Dim IleZaktualizowanych As Integer = 0
                Przerwij = False
                Try
                    ' The port is reopened when it is closed. A failure here only shows a message,
                    ' and the loop still starts.
                    If Not SerialPortCom.IsOpen Then
                        UstawComa()
                        SerialPortCom.Open()
                    End If
                Catch ex As Exception
                    MessageBox.Show("Błąd otwarcia portu" & vbCrLf & ex.Message, "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
                Dim NrRek As Integer = 0
                Dim NrWyslanego As Integer = 0
                Dim EANTow As String
                Dim NazwTow As String
                Dim CenaDetTow As Decimal
                Dim CenaZakTow As Decimal
                Dim ProducTow As String
                Dim StanTow As Decimal
                Dim StanTowTxt As String
                Dim VATTow As String
                Dim JmTow2 As String
                Dim CKUTow As String
                Dim PrzelTow As Decimal
                Dim JmTow As String
                Dim WysylacUrzTow As String
                Dim DataZmianyTow As String
                Dim WierszKopii As DataRow = Nothing
                Dim CalyRekord As String
                Dim BuforBledy As String
                Dim DoWyslania As Boolean = True
                Dim Zmiana As Boolean = False
                Dim BrakPotwierdzenia As Boolean = False
                ' One product row per pass, until the rows run out or Przerwij is set.
                Do Until Rekordest.EOF Or Przerwij
                    ' The code is trimmed and cleaned of line breaks. Other text fields get a
                    ' trailing space, which the Trim inside Txt removes again.
                    EANTow = Trim(Rekordest.Fields("Kod").Value & " ").Replace(vbCr, "").Replace(vbLf, "")
                    NazwTow = Rekordest.Fields("Nazwa").Value & " "
                    CenaDetTow = Rekordest.Fields("CenaDet").Value
                    CenaZakTow = Rekordest.Fields("CenaZak").Value
                    StanTow = Rekordest.Fields("Stan").Value
                    StanTowTxt = Num3(StanTow)
                    ' Stock text longer than its 10-character field is replaced by " ---" instead
                    ' of being cut. For example, 1234567.5 formats as "1234567.500", which is 11
                    ' characters.
                    If StanTowTxt.Length > DlugStan Then StanTowTxt = " ---"
                    VATTow = Rekordest.Fields("VAT").Value & " "
                    JmTow = Rekordest.Fields("JM").Value & " "
                    CKUTow = Rekordest.Fields("CKU").Value & " "
                    PrzelTow = Rekordest.Fields("Przelicznik").Value
                    WysylacUrzTow = Rekordest.Fields("WysylacUrz").Value & " "
                    DataZmianyTow = Rekordest.Fields("DataZmiany").Value & " "
                    ProducTow = Rekordest.Fields("Producent").Value & " "
                    JmTow2 = Rekordest.Fields("JednostkaPrzelicz").Value & " "

                    ' Codes over 13 characters are logged by ZaDlugiKod and skipped: they are
                    ' neither sent nor added to the copy.
                    If EANTow.Length > DlugKod Then
                        ZaDlugiKod(EANTow, NazwTow)
                    Else
                        ' The record is a 7-character command followed by the eleven fields (169
                        ' characters), with '?' removed from the code. The copy stores everything
                        ' after the prefix, so copy offsets equal record offsets minus 7.
                        CalyRekord = IIf(LblIleTowarow.Text = "0", "ADO-DB:", "ADD-DB:") & Txt(EANTow.Replace("?", ""), DlugKod) & Txt(NazwTow, DlugNazwa) & Num(CenaDetTow, DlugCenaDet) & Num(CenaZakTow, DlugCenaZak) & Txt(StanTowTxt, DlugStan) & Txt(VATTow, DlugVAT) & Txt(JmTow.Trim, DlugJM) & Txt(CKUTow.Trim, DlugCKU) & Num3(PrzelTow, DlugPrzelicznik) & Txt(WysylacUrzTow.Trim, DlugWysylacUrz) & Txt(DataZmianyTow.Trim, DlugDataZmiany)
                        ' The optional tail fields are appended only when the device version
                        ' announced them, so the copy line length depends on the device program.
                        If ProducentWbazie Then CalyRekord += Txt(ProducTow, DlugProducent)
                        If JM2Wbazie Then CalyRekord += Txt(JmTow2, DlugJM2)
                        DoWyslania = True
                        ' Copy rows are keyed by the record's 13-character code field, as the copy
                        ' readers key them. A code not yet in the copy is added and always sent.
                        WierszKopii = TabelaKopiiBazy.Rows.Find(CalyRekord.Substring(7, DlugKod))
                        'Sprawdzenie zmian w towarze
                        If WierszKopii Is Nothing Then
                            TabelaKopiiBazy.Rows.Add(CalyRekord.Substring(7, DlugKod), CalyRekord.Substring(7))
                        Else
                            ' Strictest mode: any difference in the stored text, including stock,
                            ' the change date or the optional tail fields, sends the record.
                            If SyncWszystZmiany Then
                                If (WierszKopii(1) = CalyRekord.Substring(7)) Then
                                    DoWyslania = False
                                End If
                            ElseIf SyncZmianyPozaStanem Then
                                ' Ignores stock. It compares copy offsets 13 to 108 (name, retail
                                ' price and purchase price, 96 characters) and 119 to 148 (VAT,
                                ' unit, CKU and conversion factor, 30 characters). Stock at 109 to
                                ' 118 and everything from offset 149 onward can differ without a
                                ' send.
                                Dim DlugCalyRekord As Integer = DlugNazwa + DlugCenaDet + DlugCenaZak
                                Dim PozycjaStart2 As Integer = DlugKod + DlugCalyRekord + DlugStan
                                Dim DlugCalyRekord2 As Integer = DlugVAT + DlugJM + DlugCKU + DlugPrzelicznik
                                If (WierszKopii(1).ToString.Substring(DlugKod, DlugCalyRekord) = CalyRekord.Substring(7 + DlugKod, DlugCalyRekord)) And (WierszKopii(1).ToString.Substring(PozycjaStart2, DlugCalyRekord2) = CalyRekord.Substring(7 + PozycjaStart2, DlugCalyRekord2)) Then
                                    DoWyslania = False 'Zmieniło się tylko Stan
                                End If
                            Else
                                ' Default mode. The first block is offsets 13 to 100 (name and
                                ' retail price, 88 characters), and the second block is the same
                                ' 119 to 148. Purchase price, stock and everything from offset 149
                                ' onward are therefore ignored.
                                Dim DlugCalyRekord As Integer = DlugNazwa + DlugCenaDet
                                Dim PozycjaStart2 As Integer = DlugKod + DlugCalyRekord + DlugCenaZak + DlugStan
                                Dim DlugCalyRekord2 As Integer = DlugVAT + DlugJM + DlugCKU + DlugPrzelicznik
                                If (WierszKopii(1).ToString.Substring(DlugKod, DlugCalyRekord) = CalyRekord.Substring(7 + DlugKod, DlugCalyRekord)) And (WierszKopii(1).ToString.Substring(PozycjaStart2, DlugCalyRekord2) = CalyRekord.Substring(7 + PozycjaStart2, DlugCalyRekord2)) Then
                                    DoWyslania = False
                                End If
                            End If
                            ' The copy row is updated only when the record is sent. A skipped
                            ' record keeps its old copy text, so later changes are measured
                            ' against what the device last received.
                            If DoWyslania Then
                                TabelaKopiiBazy.Rows(TabelaKopiiBazy.Rows.IndexOf(WierszKopii))(1) = CalyRekord.Substring(7)
                            End If
                        End If
                        ' CR ends each command line for the device.
                        CalyRekord = CalyRekord & Chr(13)
                        If DoWyslania Then
                            ' Encoding.Default is the system ANSI code page, so characters outside
                            ' it are replaced. The byte count, not the character count, is what
                            ' goes to the port.
                            Dim Bufor As Byte() = Encoding.Default.GetBytes(CalyRekord)
                            BuforBledy = ""
                            Dim Potw As Boolean = False

                            Dim Licznik As Integer = 0
                            ' Before this record is written, the acknowledgement of the previous
                            ' one is awaited; the first record has none, since NrWyslanego is 0.
                            ' The wait is up to 400 polls with 1 ms sleeps, and each poll drains
                            ' the port into BuforBledy, which starts empty for every record.
                            Do While NrWyslanego > 0 AndAlso (Licznik < 400)
                                Do While SerialPortCom.BytesToRead > 0
                                    BuforBledy &= SerialPortCom.ReadExisting
                                Loop
                                ' OK-ADD-DB and OK-UPD-DB count toward the totals shown at the
                                ' end. ERR-UPD-DB and BAD-ADD-DB show a message and set Przerwij.
                                If BuforBledy.IndexOf("OK-ADD-DB") >= 0 Then
                                    Potw = True
                                    IleDodanych += 1
                                    Exit Do
                                ElseIf BuforBledy.IndexOf("OK-UPD-DB") >= 0 Then
                                    Potw = True
                                    IleZaktualizowanych += 1
                                    Exit Do
                                ElseIf BuforBledy.IndexOf("ERR-UPD-DB") >= 0 Then
                                    Potw = True
                                    MessageBox.Show("Bład zapisu danych w pamięci kolektora" & vbCrLf & _
                                                    "Może to być związane z przepełnieniem pamięci lub uszkodzeniem bazy danych w kolektorze", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Przerwij = True
                                    Exit Do
                                ElseIf BuforBledy.IndexOf("BAD-ADD-DB") >= 0 Then
                                    Potw = True
                                    MessageBox.Show("Nieprawidłowy format bazy danych.", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Przerwij = True
                                    Exit Do
                                End If
                                Thread.Sleep(1)
                                Licznik += 1
                            Loop

                            ' No acknowledgement within the poll limit sets BrakPotwierdzenia,
                            ' which stops the copy from being saved. The user can then stop or
                            ' continue; the message shows the row number, the poll count and
                            ' whatever text did arrive.
                            If NrWyslanego > 0 AndAlso Not Potw Then
                                BrakPotwierdzenia = True
                                If MessageBox.Show("Utracono połączenie z kolektorem" & vbCrLf & "Czy kontynułować wysyłanie towarów " & NrRek & " / " & Licznik & " / " & BuforBledy, "Błąd", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then Przerwij = True
                            End If

                            SerialPortCom.Write(Bufor, 0, Bufor.Length)
                            ' Zmiana records that at least one record went out, so the last
                            ' acknowledgement is awaited after the loop.
                            Zmiana = True
                            NrWyslanego += 1
                        End If
                    End If
                    Rekordest.MoveNext()
                    NrRek += 1
                    ProgressBar1.Value = NrRek
                    ' Progress text shows rows processed out of the counted total, not records
                    ' sent.
                    LblRodzajTransm.Text = IIf(TypTransm = TypTransmisji.Zmiany, "Sprawdzenie zmian i wysyłanie danych ", "Wysyłanie danych ") & NrRek & " / " & IleRek
                    Application.DoEvents()
                Loop
                ' After the loop, only the last record's acknowledgement is outstanding. The same
                ' 400-poll wait and counters apply to it.
                If Zmiana Then
                    Dim Licznik As Integer = 0
                    BuforBledy = ""
                    Dim OK As Boolean = False
                    Do While NrWyslanego > 0 AndAlso (Licznik < 400)
                        Do While SerialPortCom.BytesToRead > 0
                            BuforBledy &= SerialPortCom.ReadExisting
                        Loop
                        If BuforBledy.IndexOf("OK-ADD-DB") >= 0 Then
                            OK = True
                            IleDodanych += 1
                            Exit Do
                        ElseIf BuforBledy.IndexOf("OK-UPD-DB") >= 0 Then
                            OK = True
                            IleZaktualizowanych += 1
                            Exit Do
                        ElseIf BuforBledy.IndexOf("ERR-UPD-DB") >= 0 Then
                            OK = True
                            MessageBox.Show("Bład zapisu danych w pamięci kolektora" & vbCrLf & _
                                            "Może to być związane z przepełnieniem pamięci lub uszkodzeniem bazy danych w kolektorze", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Przerwij = True
                            Exit Do
                        ElseIf BuforBledy.IndexOf("BAD-ADD-DB") >= 0 Then
                            OK = True
                            MessageBox.Show("Nieprawidłowy format bazy danych.", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Przerwij = True
                            Exit Do
                        End If
                        Thread.Sleep(1)
                        Licznik += 1
                    Loop

                    If NrWyslanego > 0 AndAlso Not OK Then
                        BrakPotwierdzenia = True
                        If MessageBox.Show("Utracono połączenie z kolektorem" & vbCrLf & "Czy kontynułować wysyłanie towarów", "Błąd", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then Przerwij = True
                    End If
                End If
                ' The copy takes each record before the device confirms it, so it is written only
                ' when every record was confirmed and the run goes on to DATE-DB. Otherwise the
                ' copy already on disk stays, and its date tells the next run whether to trust it.
                If Not Przerwij And Not BrakPotwierdzenia Then ZapiszBazeDoPliku(TabelaKopiiBazy, DataSerwer)

                Me.BringToFront()
                Activate()
                LblRodzajTransm.Text = "Wysyłanie danych - zakończone"
                ' The closing commands and the summary run only when the run was not stopped.
                If Not Przerwij Then
                    Dim TekstPotw As String = "."
                    Dim BuforPotw As String = ""
                    Dim LicznikPotw As Integer = 0
                    ' DATE-DB is sent only when the server time was read. It becomes the device's
                    ' database date, which the next STATUS reports and PobierzBazeZPliku compares
                    ' with the copy's first line, since both carry the same server time in the
                    ' same format.
                    If DataSerwer <> Nothing Then
                        TekstPotw = ", ale nie potwierdzono aktualizacji daty bazy w kolektorze."
                        Dim Bufor As Byte() = Encoding.Default.GetBytes("DATE-DB:" & DataSerwer.ToString("yyyy-MM-dd HH:mm:ss") & vbCr)
                        SerialPortCom.Write(Bufor, 0, Bufor.Length)
                        ' LicznikPotw and BuforPotw are shared by the DATE-DB, BACKLIGHT and BEEP
                        ' waits. Together they get at most 100 polls of 10 ms, and a later wait
                        ' can match text that arrived during an earlier one.
                        Do While LicznikPotw < 100
                            Do While SerialPortCom.BytesToRead > 0
                                BuforPotw &= SerialPortCom.ReadExisting
                            Loop
                            If BuforPotw.IndexOf("OK-DATE-DB") >= 0 Then
                                TekstPotw = ", data bazy w kolektorze zaktualizowana."
                                Exit Do
                            End If
                            Thread.Sleep(10)
                            LicznikPotw += 1
                        Loop
                        ' Sent without waiting for any reply.
                        Bufor = Encoding.Default.GetBytes("PROGRAM:PC-Market" & vbCr)
                        SerialPortCom.Write(Bufor, 0, Bufor.Length)
                    End If
                    ' Refreshing the status updates the labels, such as the product count and
                    ' database date, after the transfer. StatusKolektora reads its own reply from
                    ' the port.
                    StatusKolektora()

                    Dim BuforSwiatla As Byte() = Encoding.Default.GetBytes("BACKLIGHT" & vbCr)
                    SerialPortCom.Write(BuforSwiatla, 0, BuforSwiatla.Length)
                    Do While LicznikPotw < 100
                        Do While SerialPortCom.BytesToRead > 0
                            BuforPotw &= SerialPortCom.ReadExisting
                        Loop
                        If BuforPotw.IndexOf("OK-BACKLIGHT") >= 0 Then Exit Do
                        Thread.Sleep(10)
                        LicznikPotw += 1
                    Loop

                    Dim OK As Boolean = False
                    ' BEEP with an argument is tried first. If OK-BEEP is not seen, whether
                    ' ERR-UNKNOWN came back or the polls ran out, a plain BEEP is sent instead.
                    Dim BuforDlugieBips As Byte() = Encoding.Default.GetBytes("BEEP:201052088405" & vbCr)
                    SerialPortCom.Write(BuforDlugieBips, 0, BuforDlugieBips.Length)
                    Do While LicznikPotw < 100
                        Do While SerialPortCom.BytesToRead > 0
                            BuforPotw &= SerialPortCom.ReadExisting
                        Loop
                        If BuforPotw.IndexOf("OK-BEEP") >= 0 Then
                            OK = True
                            Exit Do
                        End If
                        If BuforPotw.IndexOf("ERR-UNKNOWN") >= 0 Then
                            OK = False
                            Exit Do
                        End If
                        Thread.Sleep(10)
                        LicznikPotw += 1
                    Loop

                    If Not OK Then
                        Dim BuforBipBipBep As Byte() = Encoding.Default.GetBytes("BEEP" & vbCr)
                        SerialPortCom.Write(BuforBipBipBep, 0, BuforBipBipBep.Length)
                        Do While LicznikPotw < 100
                            Do While SerialPortCom.BytesToRead > 0
                                BuforPotw &= SerialPortCom.ReadExisting
                            Loop
                            If BuforPotw.IndexOf("OK-BEEP") >= 0 Then Exit Do
                            Thread.Sleep(10)
                            LicznikPotw += 1
                        Loop
                    End If
                    ' TekstPotw says whether DATE-DB was acknowledged, not confirmed, or not sent
                    ' at all (then it is just a full stop).
                    MessageBox.Show("Transmisja zakończona pomyślnie" & TekstPotw & vbCrLf & _
                    "Liczba towarów dodanych: " & IleDodanych & vbCrLf & _
                    "Liczba towarów zaktualizowanych: " & IleZaktualizowanych, "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                ProgressBar1.Value = 0
                LblRodzajTransm.Text = ""
            End If
            ' Cleanup ignores errors because the recordset or connection may already be closed at
            ' this point.
            Try
                Rekordest.Close()
            Catch ex As Exception
            End Try
            Try
                Polaczenie.Close()
            Catch ex As Exception
            End Try
            TimerUp.Stop()
            ' The window position is saved at the normal end of the run. The error path and the
            ' early exits do not save it.
            ZapiszTylkoPoz(Me)
            Try
                ' Closing the stream releases the single-instance lock file.
                StrumienTmp.Close()
            Catch ex As Exception
            End Try
            Application.DoEvents()
            Pozamykaj()
        Catch Ex As Exception
            MessageBox.Show("Wystąpił błąd podczas pobierania danych z bazy" & vbCrLf & _
                            "(" & Ex.Message & ")", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Pozamykaj()
        End Try
    End Sub

    ''' <summary>
    ''' Sends SEND-DB and reads CR-terminated lines until OK-SEND-DB. Each line is keyed by the 13
    ''' characters after its 7-character prefix and stored from the code onward, the same shape
    ''' Dzialaj stores. A repeated code throws from the primary key and, like the lost-connection
    ''' exception, goes back to Dzialaj's handler.
    ''' </summary>
    Private Sub PobierzBazeZKolektora(ByRef TabelaKopiiBazy As DataTable)
        Try
            LblRodzajTransm.Text = "Pobieranie bazy danych z kolektora"
            ProgressBar1.Style = ProgressBarStyle.Marquee
            Application.DoEvents()
            Dim NumerRekordu As Integer = 0
            Dim IleTow As Integer = 0
            Try
                ' The product count label drives the progress maximum. "---" fails the conversion,
                ' leaves 0 and keeps the marquee style.
                IleTow = LblIleTowarow.Text
            Catch
            End Try
            If IleTow > 0 Then
                ProgressBar1.Maximum = IleTow
                ProgressBar1.Style = ProgressBarStyle.Blocks
            End If
            Dim BuforZapytanie As Byte() = Encoding.Default.GetBytes("SEND-DB" & vbCr)
            SerialPortCom.Write(BuforZapytanie, 0, BuforZapytanie.Length)
            ' NewLine and Encoding are set on the shared port and stay set for the rest of the
            ' run.
            SerialPortCom.NewLine = vbCr
            SerialPortCom.Encoding = Encoding.Default
            Dim BuforWe As String = ""
            Dim Kon As Boolean = False
            Dim Licznik As Integer = 0
            ' Idle limit: Licznik counts 1 ms sleeps without data and resets on each record line,
            ' so a long transfer is not cut off while lines keep arriving.
            Do While Not Kon AndAlso Licznik < 400
                Do While SerialPortCom.BytesToRead > 0
                    ' ReadLine waits for the CR as long as the port's read timeout allows, even
                    ' when only part of a line is waiting.
                    BuforWe = SerialPortCom.ReadLine
                    If BuforWe.StartsWith("OK-SEND-DB") Then
                        Kon = True
                    Else
                        TabelaKopiiBazy.Rows.Add(BuforWe.Substring(7, DlugKod), BuforWe.Substring(7))
                        Licznik = 0
                    End If
                    ProgressBar1.Value = Math.Min(NumerRekordu, ProgressBar1.Maximum)
                    LblRodzajTransm.Text = "Pobieranie bazy danych z kolektora " & NumerRekordu & " / " & IleTow
                    Application.DoEvents()
                    NumerRekordu += 1
                Loop
                Thread.Sleep(1)
                Licznik += 1
            Loop
            ProgressBar1.Value = IleTow
            LblRodzajTransm.Text = "Pobieranie bazy danych z kolektora " & IleTow & " / " & IleTow
            Application.DoEvents()
            ' Records without the end marker count as a broken transfer and throw. No reply at all
            ' leaves an empty copy without an error, so every product is then sent.
            If NumerRekordu > 0 AndAlso Not Kon Then
                Throw New Exception("Utracono połączenie z kolektorem")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites "Baza &lt;serial&gt;.txt" in the user application data folder. The first line is
    ''' the database date as yyyy-MM-dd HH:mm:ss, followed by the stored text of each copy row, all
    ''' UTF-8 with CRLF. A failure to open or write only shows a message, and the run continues.
    ''' </summary>
    Private Sub ZapiszBazeDoPliku(ByRef TabelaKopiiBazy As DataTable, ByVal DataBazy As Date)
        Dim PlikTransmisjBaz As FileStream = Nothing
        Try
            PlikTransmisjBaz = File.Open(Application.UserAppDataPath & "\Baza " & LblNumerSeryjny.Text & ".txt", FileMode.Create, FileAccess.Write, FileShare.Read)
        Catch ex As Exception
            MessageBox.Show("Nie udało się utworzyć pliku z kopią bazy danych kolektora" & vbCrLf & _
                            ex.Message, "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
        Try
            Dim NumerRekordu As Integer = 0
            Dim Il As Integer = TabelaKopiiBazy.Rows.Count
            ProgressBar1.Maximum = Il
            ProgressBar1.Style = ProgressBarStyle.Blocks
            ' The date written is the server time that DATE-DB sends next, so the file matches the
            ' device only if that command reaches it.
            Dim BuforTresc As Byte() = Encoding.UTF8.GetBytes(DataBazy.ToString("yyyy-MM-dd HH:mm:ss") & vbCrLf)
            PlikTransmisjBaz.Write(BuforTresc, 0, BuforTresc.Length)
            For Each rekord As DataRow In TabelaKopiiBazy.Rows
                Dim BuforTresc1 As Byte() = Encoding.UTF8.GetBytes(rekord(1).ToString & vbCrLf)
                PlikTransmisjBaz.Write(BuforTresc1, 0, BuforTresc1.Length)
                NumerRekordu += 1
                ' The label and progress bar are refreshed every 10 rows instead of after every
                ' row.
                If NumerRekordu Mod 10 = 0 Then
                    ProgressBar1.Value = NumerRekordu
                    LblRodzajTransm.Text = "Zapis kopii bazy danych z kolektora na dysk " & NumerRekordu & " / " & Il
                    Application.DoEvents()
                End If
            Next

            ProgressBar1.Value = ProgressBar1.Maximum
            LblRodzajTransm.Text = "Zapis kopii bazy danych z kolektora na dysk " & Il & " / " & Il
            Application.DoEvents()
            PlikTransmisjBaz.Close()
        Catch ex As Exception
            Try
                PlikTransmisjBaz.Close()
            Catch
            End Try
            MessageBox.Show("Wystąpił błąd podczas zapisu pliku z kopią bazy danych kolektora" & vbCrLf & _
                            ex.Message, "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the file written by ZapiszBazeDoPliku. The first line must equal the device's database
    ''' date in the same format, or the file is closed and the copy comes from the device instead.
    ''' Each later line is keyed by its first 13 characters. A line shorter than 13 characters, a
    ''' repeated code or a read error ends reading with a message and keeps the rows already loaded,
    ''' so the missing records are sent.
    ''' </summary>
    Private Sub PobierzBazeZPliku(ByRef TabelaKopiiBazy As DataTable)
        Dim PlikTransmisjBaz As StreamReader = Nothing
        Try
            PlikTransmisjBaz = File.OpenText(Application.UserAppDataPath & "\Baza " & LblNumerSeryjny.Text & ".txt")
        Catch ex As Exception
            MessageBox.Show("Nie udało się utworzyć pliku z kopią bazy danych kolektora" & vbCrLf & _
                            ex.Message, "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
        Try
            Dim Rek As String = ""
            ProgressBar1.Style = ProgressBarStyle.Marquee
            Dim PositionPlik As Integer = 0
            ' An empty file skips the date check and loads nothing.
            If Not PlikTransmisjBaz.EndOfStream Then
                Dim DataBazy As String = PlikTransmisjBaz.ReadLine
                If DataBazy.Trim <> DataBazyDanychKolekt.ToString("yyyy-MM-dd HH:mm:ss") Then
                    PlikTransmisjBaz.Close()
                    ' Any exception from the device read is caught by this method's handler and
                    ' only shown, unlike when Dzialaj calls PobierzBazeZKolektora directly.
                    PobierzBazeZKolektora(TabelaKopiiBazy)
                    Exit Sub
                End If
            End If
            Do Until PlikTransmisjBaz.EndOfStream
                Rek = PlikTransmisjBaz.ReadLine
                TabelaKopiiBazy.Rows.Add(Rek.Substring(0, DlugKod), Rek)
                PositionPlik += 1
                If PositionPlik Mod 10 = 0 Then
                    LblRodzajTransm.Text = "Odczyt kopii bazy danych kolektora " & PositionPlik
                    Application.DoEvents()
                End If
            Loop
            PlikTransmisjBaz.Close()
            LblRodzajTransm.Text = "Odczyt kopii bazy danych kolektora zakończony"
            ProgressBar1.Style = ProgressBarStyle.Blocks
            ProgressBar1.Value = ProgressBar1.Maximum
            Application.DoEvents()
        Catch ex As Exception
            Try
                PlikTransmisjBaz.Close()
            Catch
            End Try
            MessageBox.Show("Wystąpił błąd podczas odczytu pliku z kopią bazy danych kolektora" & vbCrLf & _
                            ex.Message, "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try
    End Sub

    ''' <summary>
    ''' Returns the name column expression for the SELECT lists, with the given alias in front. A
    ''' CASE is used only when the option is on and the normalised field is skrot or opis1 to opis4
    ''' in any case; it falls back to Nazwa when that field is blank. For example, "T2." with
    ''' "Opis1" gives CASE WHEN RTRIM(T2.Opis1) = '' THEN T2.Nazwa ELSE T2.Opis1 END AS Nazwa. Any
    ''' other field name gives plain Nazwa, so only those five names reach the SQL text.
    ''' </summary>
    Private Function NiestandardowaNazwa(Optional ByVal AliasTabeliIKropka As String = "") As String

        NiestandardowaNazwa = AliasTabeliIKropka & "Nazwa"
        If UzyjNazwyNiestandard AndAlso (PoleNazwyNiestandard.ToLower = "skrot" Or PoleNazwyNiestandard.ToLower = "opis1" Or PoleNazwyNiestandard.ToLower = "opis2" Or PoleNazwyNiestandard.ToLower = "opis3" Or PoleNazwyNiestandard.ToLower = "opis4") Then
            NiestandardowaNazwa = "CASE WHEN RTRIM(" & AliasTabeliIKropka & PoleNazwyNiestandard & ") = '' THEN " & AliasTabeliIKropka & "Nazwa ELSE " & AliasTabeliIKropka & PoleNazwyNiestandard & " END AS Nazwa"
        End If
    End Function

    ''' <summary>
    ''' Sets the port name to "COM" plus the stored number, and the speed from the setting pair that
    ''' matches the chosen device/port. The three named choices default to 1 at 115200, 3 at 38400
    ''' and 5 at 115200; anything else uses 7 at 115200. The port must be closed when this runs, and
    ''' a non-numeric speed throws to the caller.
    ''' </summary>
    Private Sub UstawComa()
        If OdczytParam("Konfiguracja", "Domyślne urządzenie/port", "") = "8300 RS-232" Then
            SerialPortCom.PortName = "COM" & OdczytParam("Konfiguracja", "Numer portu Com dla 8300 RS-232", "1")
            SerialPortCom.BaudRate = OdczytParam("Konfiguracja", "Prędkość portu Com dla 8300 RS-232", "115200")
        ElseIf OdczytParam("Konfiguracja", "Domyślne urządzenie/port", "") = "8300 DOK-IR" Then
            SerialPortCom.PortName = "COM" & OdczytParam("Konfiguracja", "Numer portu Com dla 8300 DOK-IR", "3")
            SerialPortCom.BaudRate = OdczytParam("Konfiguracja", "Prędkość portu Com dla 8300 DOK-IR", "38400")
        ElseIf OdczytParam("Konfiguracja", "Domyślne urządzenie/port", "") = "8400 Bluetooth" Then
            SerialPortCom.PortName = "COM" & OdczytParam("Konfiguracja", "Numer portu Com dla 8400 Bluetooth", "5")
            SerialPortCom.BaudRate = OdczytParam("Konfiguracja", "Prędkość portu Com dla 8400 Bluetooth", "115200")
        Else
            SerialPortCom.PortName = "COM" & OdczytParam("Konfiguracja", "Numer portu Com dla 8400 VCOM", "7")
            SerialPortCom.BaudRate = OdczytParam("Konfiguracja", "Prędkość portu Com dla 8400 VCOM", "115200")
        End If
    End Sub

    ''' <summary>
    ''' Sends STATUS and polls up to 100 times at 10 ms for OK-STATUS, then parses the reply lines
    ''' as key:value, split at the first colon. It fills the labels, DataBazyDanychKolekt and the
    ''' optional-field flags. It returns True only when OK-STATUS arrived and the version is
    ''' supported, and any exception shows a port error and returns False.
    ''' </summary>
    Private Function StatusKolektora() As Boolean
        StatusKolektora = False
        Try
            If Not SerialPortCom.IsOpen Then
                UstawComa()
                SerialPortCom.Open()
            End If
            Dim BuforZapytanie As Byte() = Encoding.Default.GetBytes("STATUS" & vbCr)
            SerialPortCom.Write(BuforZapytanie, 0, BuforZapytanie.Length)
            Dim BuforWe As String = ""
            Dim Licznik As Integer = 0
            Do While Licznik < 100
                Do While SerialPortCom.BytesToRead > 0
                    BuforWe &= SerialPortCom.ReadExisting
                Loop
                If BuforWe.IndexOf("OK-STATUS") >= 0 Then
                    StatusKolektora = True
                    Exit Do
                End If
                Thread.Sleep(10)
                Licznik += 1
            Loop

            If Not StatusKolektora Then
                MessageBox.Show("Brak komunikacji z kolektorem", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If

            ' The reply is split at CR, and each key must match exactly. A line whose value fails
            ' to convert is skipped by the inner handler.
            Dim TabLinie() As String = BuforWe.Split(vbCr)
            Dim Wersja As String = ""
            ' These defaults remain when a line is missing. The serial number shows "---", and the
            ' -1 counts display as "---" in the labels.
            Dim NrSeryj As String = "---"
            Dim IleRekoTow As Integer = -1
            Dim IleTrans As Integer = -1
            Dim WolnaPamiec As Integer = -1
            Dim DataKolektor As Date = Nothing
            Dim DataBazyKolektora As String = ""
            Dim DataSystKolektora As String = ""
            Dim CzasSystKolektora As String = ""
            Dim Separator() As Char = {":"c}

            Dim SplType() As String
            For Each linia As String In TabLinie
                Try
                    SplType = linia.Split(Separator, 2)
                    If SplType(0) = "S/N" Then
                        NrSeryj = SplType(1)
                    ElseIf SplType(0) = "Program" Then
                        Wersja = SplType(1)
                    ElseIf SplType(0) = "Records DB" Then
                        IleRekoTow = CInt(SplType(1))
                    ElseIf SplType(0) = "Transactions" Then
                        IleTrans = CInt(SplType(1))
                    ElseIf SplType(0) = "Free mem." Then
                        WolnaPamiec = CInt(SplType(1))
                    ElseIf SplType(0) = "Date DB" Then
                        DataBazyKolektora = SplType(1)
                    ElseIf SplType(0) = "System date" Then
                        DataSystKolektora = SplType(1)
                    ElseIf SplType(0) = "System time" Then
                        CzasSystKolektora = SplType(1)
                    End If
                Catch ex As Exception
                End Try
            Next
            If Wersja = "" Then
                MessageBox.Show("Nie rozponano wersji oprogramowania w kolektorze", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                StatusKolektora = False
                Exit Function
            End If
            If NrSeryj <> "" Then LblNumerSeryjny.Text = NrSeryj
            LblWersjaProgramu.Text = Wersja

            ' The version text must contain one of the three supported markers, or the run is
            ' refused.
            If (Wersja.IndexOf("PCM ver.2") = -1) And (Wersja.IndexOf("PelmeRex ver.2") = -1) And (Wersja.IndexOf("PelmeRex ver.3") = -1) Then
                MessageBox.Show("Nieobsługiwana wersja oprogramowania w kolektorze", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                StatusKolektora = False
                Exit Function
            End If

            ' A "P" or "J" anywhere from "ver." onward turns on the producer or second-unit field.
            ' IndexOf from that position returns -1 or a value of at least 4 here, so the > 2 test
            ' reduces to found or not found. For example, "PCM ver.2" sets neither flag, while
            ' "PCM ver.2 P" sets only the producer flag.
            Dim WersjaPoz As Integer = Wersja.IndexOf("ver.")
            Dim ProdPoz As Integer = Wersja.IndexOf("P", WersjaPoz)
            ProducentWbazie = (ProdPoz > 2)

            Dim JM2Poz As Integer = Wersja.IndexOf("J", WersjaPoz)
            JM2Wbazie = (JM2Poz > 2)

            ' TryParse leaves the default date when the text is not a date. The labels below show
            ' "---" for any year up to 2000.
            Date.TryParse(DataBazyKolektora, DataBazyDanychKolekt)
            Date.TryParse(DataSystKolektora & " " & CzasSystKolektora, DataKolektor)

            LblNumerSeryjny.Text = NrSeryj
            LblWolnaPamiec.Text = IIf(WolnaPamiec >= 0, WolnaPamiec, "---")
            LblIleTowarow.Text = IIf(IleRekoTow >= 0, IleRekoTow, "---")
            LblIleTransakcji.Text = IIf(IleTrans >= 0, IleTrans, "---")
            LblDataBazyDanychKolekt.Text = IIf(Year(DataBazyDanychKolekt) > 2000, DataBazyDanychKolekt.ToString("yyyy-MM-dd HH:mm:ss"), "---")
            LblDataSystKolektora.Text = IIf(Year(DataKolektor) > 2000, DataKolektor.ToString("yyyy-MM-dd HH:mm:ss"), "---")
            ' A clock difference over 2 minutes in either direction triggers the prompt; a device
            ' time that did not parse is the default date and always does. Date and time go as
            ' separate commands, each followed by a 1 s pause, without waiting for replies.
            If DataKolektor.AddMinutes(2) < Now() OrElse DataKolektor.AddMinutes(-2) > Now() Then
                If MessageBox.Show("Czas systemowy kolektora różni się od czasu w komputerze." & vbCrLf & _
                                "Czy zaktualizować czas w kolektorze?", "Uwaga", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                    Dim BuforTresc As Byte() = Encoding.Default.GetBytes("SYS-DATE:" & Now.ToString("yyyy-MM-dd") & vbCr)
                    SerialPortCom.Write(BuforTresc, 0, BuforTresc.Length)
                    Thread.Sleep(1000)

                    BuforTresc = Encoding.Default.GetBytes("SYS-TIME:" & Now.ToString("HH:mm:ss") & vbCr)
                    SerialPortCom.Write(BuforTresc, 0, BuforTresc.Length)
                    Thread.Sleep(1000)
                End If
            End If
        Catch Ex As Exception
            MessageBox.Show("Błąd otwarcia portu" & vbCrLf & Ex.Message, "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Function

    ''' <summary>
    ''' Appends a timestamped line with the code and the name to Błędne_kody.txt in the Inwent
    ''' folder. Errors are ignored, so logging never stops the run.
    ''' </summary>
    Sub ZaDlugiKod(ByVal Kod As String, ByVal Nazwa As String)

        Try
            Dim Plik As FileStream
            Dim BuforTresc As Byte()
            Plik = File.Open(Application.StartupPath & "\Inwent\Błędne_kody.txt", FileMode.Append, FileAccess.Write)
            BuforTresc = Encoding.Default.GetBytes(Now.ToString("yyyy-MM-dd HH:mm:ss") & " - Za długi kod: " & Kod & " (" & Nazwa & ")" & vbCrLf)
            Plik.Write(BuforTresc, 0, BuforTresc.Length)
            Plik.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Estimates device capacity as 16000000 divided by the base record length: 16000000 / 186 is
    ''' about 86021.5, which CInt rounds to 86022. More than 86022 products therefore triggers the
    ''' warning, and the optional producer and unit fields are not counted.
    ''' </summary>
    Private Function SprawdzIlosc(ByVal LiczbaTow As Integer) As Boolean
        SprawdzIlosc = False
        Try
            Dim LimiteTow As Integer = CInt(16000000 / DlugRekorduDB)
            If LiczbaTow > LimiteTow Then SprawdzIlosc = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Stops the fade-in, closes the port while ignoring errors, and asks the application to exit.
    ''' Application.Exit returns, so the statements after the call in the caller still run.
    ''' </summary>
    Private Sub Pozamykaj()
        TimerUp.Enabled = False
        Try
            If SerialPortCom.IsOpen Then SerialPortCom.Close()
        Catch ex As Exception
        End Try
        Application.Exit()
    End Sub

    Private Sub TimerPCM_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerPCM.Tick
        MoznaZamknac = 1
        TimerPCM.Stop()
    End Sub

    ''' <summary>
    ''' Fades the form in by 0.05 opacity per tick. Dzialaj starts it after the status check, and it
    ''' stops at full opacity, in Pozamykaj or at the end of the run.
    ''' </summary>
    Private Sub TimerUp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerUp.Tick
        Me.Opacity = Me.Opacity + 0.05
        Application.DoEvents()
        If Me.Opacity = 1 Then TimerUp.Stop()
    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Zamknij = True
    End Sub

    ''' <summary>
    ''' Runs once: the timer disables itself, the port is reopened with fresh settings after a 300
    ''' ms pause, and then Dzialaj runs. If configuring or opening the port fails, the user is asked
    ''' to put the device into communication mode. OK runs Dzialaj anyway, and its StatusKolektora
    ''' tries the port again, while Cancel returns without a run.
    ''' </summary>
    Private Sub TimerStart_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerStart.Tick
        TimerStart.Enabled = False
        If SerialPortCom.IsOpen Then SerialPortCom.Close()
        Thread.Sleep(300)
        Try
            UstawComa()
            SerialPortCom.Open()
            Dzialaj()
        Catch Ex As Exception
            If MessageBox.Show("Wciśnij klawisz 6 w głównym menu kolektora" & vbCrLf & _
                                "i umieść kolektor w doku komunikacyjnym.", "Komunikacja z kolektorem", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.OK Then
                Dzialaj()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes a string value to group\subgroup under the application key, creating the keys as
    ''' needed. Errors go to the caller.
    ''' </summary>
    Private Sub ZapiszParam(ByVal Grupa As String, ByVal PodGrupa As String, ByVal NazwaParam As String, ByVal WartoscParam As String)
        Try
            Dim klSrejestr As RegistryKey
            klSrejestr = Registry.CurrentUser.CreateSubKey("SOFTWARE\\PELRIMEX\\" & NazwaApl & "\\" & Grupa & "\\" & PodGrupa, RegistryKeyPermissionCheck.ReadWriteSubTree)
            klSrejestr.SetValue(NazwaParam, WartoscParam)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Group-level form of the writer. It always writes under the current application name, never
    ''' under the old one.
    ''' </summary>
    Friend Sub ZapiszParam(ByVal Grupa As String, ByVal NazwaParam As String, ByVal WartoscParam As String)
        Try
            Dim klSrejestr As RegistryKey
            klSrejestr = Registry.CurrentUser.CreateSubKey("SOFTWARE\\PELRIMEX\\" & NazwaApl & "\\" & Grupa, RegistryKeyPermissionCheck.ReadWriteSubTree)
            klSrejestr.SetValue(NazwaParam, WartoscParam)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the default when the group\subgroup key is missing. Unlike the three-argument form,
    ''' it has no fallback to the old application name.
    ''' </summary>
    Private Function OdczytParam(ByVal Grupa As String, ByVal PodGrupa As String, ByVal NazwaParam As String, ByVal WartoscDomyslna As String) As String
        Dim klSrejestr As RegistryKey
        Try

            klSrejestr = Registry.CurrentUser.OpenSubKey("SOFTWARE\\PELRIMEX\\" & NazwaApl & "\\" & Grupa & "\\" & PodGrupa, False)
            If klSrejestr Is Nothing Then
                OdczytParam = WartoscDomyslna
                Exit Function
            End If
            OdczytParam = klSrejestr.GetValue(NazwaParam, WartoscDomyslna)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Looks in the group under the current application name first, and under the old name only if
    ''' that key is missing. The fallback is per group: once the new group key exists, a value
    ''' missing there takes the default even when the old key has it.
    ''' </summary>
    Friend Function OdczytParam(ByVal Grupa As String, ByVal NazwaParam As String, ByVal WartoscDomyslna As String) As String
        Dim klSrejestr As RegistryKey
        Try
            klSrejestr = Registry.CurrentUser.OpenSubKey("SOFTWARE\\PELRIMEX\\" & NazwaApl & "\\" & Grupa, False)
            If klSrejestr Is Nothing Then
                Dim klSrejestrOld As RegistryKey
                klSrejestrOld = Registry.CurrentUser.OpenSubKey("SOFTWARE\\PELRIMEX\\" & NazwaAplOld & "\\" & Grupa, False)
                If klSrejestrOld Is Nothing Then
                    OdczytParam = WartoscDomyslna
                    Exit Function
                End If
                OdczytParam = klSrejestrOld.GetValue(NazwaParam, WartoscDomyslna)
                Exit Function
            End If
            OdczytParam = klSrejestr.GetValue(NazwaParam, WartoscDomyslna)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Saves Left and Top under "Ustawienia okien\&lt;form name&gt;" only in the normal window
    ''' state, so minimised or maximised coordinates are not stored.
    ''' </summary>
    Private Sub ZapiszTylkoPoz(ByRef Formul As Form)
        If Formul.WindowState = FormWindowState.Normal Then
            ZapiszParam("Ustawienia okien", Formul.Name, "Left", Formul.Left)
            ZapiszParam("Ustawienia okien", Formul.Name, "Top", Formul.Top)
        End If
    End Sub

    ''' <summary>
    ''' Reads the stored position, using the current one as the default; values that cannot be read
    ''' restore the current position. Off-screen values are reset to 20. With one screen the allowed
    ''' range runs from 0 to the primary working width or height, and with several screens it widens
    ''' by one primary width or height on each side. For example, a 1920-wide primary with two
    ''' screens allows Left from -1920 to 3840.
    ''' </summary>
    Private Sub OdczytajTylkoPoz(ByRef Formul As Form)
        Dim oldL As Integer = Formul.Left
        Dim oldT As Integer = Formul.Top
        Try
            Formul.Left = CInt(OdczytParam("Ustawienia okien", Formul.Name, "Left", oldL))
            Formul.Top = CInt(OdczytParam("Ustawienia okien", Formul.Name, "Top", oldT))
        Catch ex As Exception
            Formul.Left = oldL
            Formul.Top = oldT
        End Try
        If Formul.Left > Screen.PrimaryScreen.WorkingArea.Width + IIf(Screen.AllScreens.Length > 1, Screen.PrimaryScreen.WorkingArea.Width, 0) Then Formul.Left = 20
        If Formul.Left < IIf(Screen.AllScreens.Length > 1, -Screen.PrimaryScreen.WorkingArea.Width, 0) Then Formul.Left = 20
        If Formul.Top > Screen.PrimaryScreen.WorkingArea.Height + IIf(Screen.AllScreens.Length > 1, Screen.PrimaryScreen.WorkingArea.Height, 0) Then Formul.Top = 20
        If Formul.Top < IIf(Screen.AllScreens.Length > 1, -Screen.PrimaryScreen.WorkingArea.Height, 0) Then Formul.Top = 20
    End Sub

End Class
