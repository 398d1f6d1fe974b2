' Sends goods records from the SQL database to a collector on a serial port, as one long method on
' the form. The method opens an ADO connection, checks the collector with StatusKolektora, and
' builds one FROM/WHERE tail from the form's filters, which serves both a COUNT query and the data
' query. When only changes are sent, it loads a copy of the collector's contents into a DataTable
' keyed by code and skips records that match that copy. Each record is written as a fixed-width
' line, and the collector's text reply to it is read just before the next write. After the loop it
' saves the copy, then sends date, program, backlight and beep commands, and ends at the Pozamykaj
' label.
Imports ADODB
Imports System.IO
Imports System.Threading

Partial Public Class FormWeWy
    Inherits System.Windows.Forms.Form

#Region "Wysyłanie danych do kolektora - wszystko, zmiany, wybrane"

    ''' <summary>
    ''' TypTransm picks a full send or a send of changes only, and JakieTow can limit rows to
    ''' PoziomCen = 0. The flow is: connect, check the collector, ask the user, count the rows, load
    ''' the copy, stream the records with paced replies, then send the closing commands. On every
    ''' path that gets past the connection step, the method ends at Pozamykaj.
    ''' </summary>
    Sub Wyslij(ByVal TypTransm As TypTransmisji, ByVal JakieTow As JakieTowary)

        ' The two early exits below call OdBlokujBut directly. Every later exit, by GoTo or by
        ' falling through, reaches the Pozamykaj label instead.
        BlokujBut()

        Dim Conn As Connection = Nothing
        Try
            ' The bar is switched to Marquee while connecting and back to Blocks whether or not a
            ' connection is obtained.
            LblRodzajTransm.Text = "Nawiązywanie połączenia z bazą"
            ProgressBar1.Style = ProgressBarStyle.Marquee
            ' If DajPolaczenie returns Nothing, the method returns here, before StatusKolektora
            ' and before the Pozamykaj cleanup.
            Conn = DajPolaczenie()
            If Conn Is Nothing Then
                OdBlokujBut()
                LblRodzajTransm.Text = ""
                ProgressBar1.Style = ProgressBarStyle.Blocks
                Exit Sub
            Else
                LblRodzajTransm.Text = ""
                ProgressBar1.Style = ProgressBarStyle.Blocks
            End If
        Catch ex As Exception
            OdBlokujBut()
            Exit Sub
        End Try

        ' Jumps to the cleanup at the end of the method, which also closes the connection opened
        ' above.
        If Not StatusKolektora() Then GoTo Pozamykaj

        LblRodzajTransm.Text = "Przygotowanie danych do wysłania"
        ProgressBar1.Style = ProgressBarStyle.Blocks

        ' A Text of "0" on LblIleTowarow is read as an empty collector. The same test decides this
        ' prompt, the fallback from Zmiany to Wszystko, and the command prefix of each record.
        If TypTransm = TypTransmisji.Wszystko Then
            If Not LblIleTowarow.Text = "0" Then
                If MessageBox.Show("Wybrano wysłanie wszystkich" & IIf(WysylajTylkoAktywne, " aktywnych", "") & " towarów, a w kolektorze znajdują się już jakieś towary." & vbCrLf & "Czy chcesz usunąć z kolektora dotychczasowe towary, aby transmisja była szybsza?", "Uwaga", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    KasujBaze()
                End If
            End If
        End If

        ' Holds the time the data query is taken for. It is later sent in DATE-DB and passed to
        ' ZapiszBazeDoPliku with the saved copy.
        Dim DataCzasSerwera As Date

        Try

            Dim ILE As Integer
            Dim Rs As Recordset = New Recordset
            ProgressBar1.Value = 0
            ' Joiny is built once and appended to both SELECT heads, so the count that sizes the
            ' progress bar and the rows that are sent come from the same filters.
            Dim Joiny As String = "FROM" & vbCrLf

            ' With extra codes, the UNION adds one row per KodDod entry under that code. Its price
            ' is taken from CenaDet, CenaHurt, CenaNoc or CenaDod by KD2.PoziomCen 1 to 4, or is 0
            ' for any other level. UNION drops rows that are identical in every column.
            If CheckKodyDod.Checked Then
                'W pętli pobieramy dane jak normalny towar i wszystkie kody dodatkowe
                Joiny &=
"(" & vbCrLf &
"	SELECT    TowId" & vbCrLf &
"			, AsId" & vbCrLf &
"			, CAST(Kod AS varchar) AS Kod" & vbCrLf &
"			, " & NiestandardowaNazwa("") & vbCrLf &
"			, CenaDet" & vbCrLf &
"			, Stawka" & vbCrLf &
"			, CenaEw" & vbCrLf &
"			, JMId" & vbCrLf &
"			, CAST(CKU AS varchar) AS CKU" & vbCrLf &
"			, PoziomCen" & vbCrLf &
"			, IleWCalosci" & vbCrLf &
"			, Zmiana" & vbCrLf &
"			, Aktywny" & vbCrLf &
"			, Producent" & vbCrLf &
"	FROM      Towar AS T1 WITH (NOLOCK)" & vbCrLf &
"	UNION" & vbCrLf &
"	SELECT    T2.TowId" & vbCrLf &
"			, T2.AsId" & vbCrLf &
"			, CAST(KD2.Kod AS varchar) AS Kod" & vbCrLf &
"			, " & NiestandardowaNazwa("T2.") & vbCrLf &
"			, CASE WHEN KD2.PoziomCen = 1 THEN T2.CenaDet WHEN KD2.PoziomCen = 2 THEN T2.CenaHurt WHEN KD2.PoziomCen = 3 THEN T2.CenaNoc WHEN KD2.PoziomCen = 4 THEN T2.CenaDod ELSE 0 END AS CenaDet" & vbCrLf &
"			, T2.Stawka" & vbCrLf &
"			, T2.CenaEw" & vbCrLf &
"			, T2.JMId" & vbCrLf &
"			, CAST(T2.CKU AS varchar) AS CKU" & vbCrLf &
"			, T2.PoziomCen" & vbCrLf &
"			, T2.IleWCalosci" & vbCrLf &
"			, T2.Zmiana" & vbCrLf &
"			, T2.Aktywny" & vbCrLf &
"			, T2.Producent" & vbCrLf &
"	FROM         Towar AS T2 WITH (NOLOCK)" & vbCrLf &
"	INNER JOIN   KodDod AS KD2 WITH (NOLOCK) ON T2.TowId = KD2.TowId" & vbCrLf &
")" & vbCrLf &
"AS T" & vbCrLf
            Else
                'Gdy wysyłamy tylko kod podstawowy to nie ma potrzeby joinowania tabeli KodDod
                Joiny &=
"(" & vbCrLf &
"	SELECT    TowId" & vbCrLf &
"			, AsId" & vbCrLf &
"			, CAST(Kod AS varchar) AS Kod" & vbCrLf &
"			, " & NiestandardowaNazwa("") & vbCrLf &
"			, CenaDet" & vbCrLf &
"			, Stawka" & vbCrLf &
"			, CenaEw" & vbCrLf &
"			, JMId" & vbCrLf &
"			, CAST(CKU AS varchar) AS CKU" & vbCrLf &
"			, PoziomCen" & vbCrLf &
"			, IleWCalosci" & vbCrLf &
"			, Zmiana" & vbCrLf &
"			, Aktywny" & vbCrLf &
"			, Producent" & vbCrLf &
"	FROM      Towar AS T1 WITH (NOLOCK)" & vbCrLf &
")" & vbCrLf &
"AS T" & vbCrLf
            End If

            ' JM and Istw are inner joins, so goods without a matching unit or stock row are not
            ' sent. Producer and note rows are left joins, and the ISNULL calls in the SELECT turn
            ' their missing names into empty text.
            Joiny &= "INNER JOIN JM WITH (NOLOCK) ON T.JMId = JM.JMId" & vbCrLf &
        "INNER JOIN Istw AS S WITH (NOLOCK) ON T.TowId = S.TowId" & vbCrLf &
        "LEFT JOIN Kontrahent AS K WITH (NOLOCK) ON T.Producent = K.KontrId" & vbCrLf &
        "LEFT JOIN Notatki AS N WITH (NOLOCK) ON T.TowId = N.TowId AND N.Kolejnosc = 147" & vbCrLf &
        "LEFT JOIN JM AS J WITH (NOLOCK) ON N.Tekst = J.JMId " & vbCrLf

            ' The parenthesis opened here is closed at the end of the filters. Every optional
            ' condition below is ANDed inside it. Quotes in the warehouse name are doubled so the
            ' name stays a single SQL string literal.
            Joiny &= "WHERE (S.MagId IN ( SELECT MagId FROM Magazyn WITH (NOLOCK) WHERE Nazwa = '" & ComboMagazyn.Text.Replace("'", "''") & "' ) " & vbCrLf

            If WyslijUsuniete = False Then
                Joiny &= " AND T.Aktywny = 1 " & vbCrLf
            End If

            ' Unless short codes are allowed, codes under 8 characters are dropped. A 6-character
            ' code, for example, is not sent at all.
            If CheckKodyKrotkie.Checked = False Then
                Joiny &= " AND LEN(T.Kod)>=8 " & vbCrLf
            End If

            ' Unless weighted codes are allowed, codes with '?' as their 13th character are left
            ' out.
            If CheckKodyWazone.Checked = False Then
                Joiny &= " AND SUBSTRING(T.Kod,13,1) <> '?' " & vbCrLf
            End If

            ' Both branches add the same PoziomCen = 0 condition. The data query reports these
            ' rows as 'T' in WysylacUrz.
            If JakieTow = JakieTowary.TylkoWysylajNaUrz Then
                Joiny &= " AND T.PoziomCen = 0 " & vbCrLf
            ElseIf JakieTow = JakieTowary.WgKonfiguracji Then
                If WysylajTylkoAktywne Then
                    Joiny &= " AND T.PoziomCen = 0 " & vbCrLf
                End If
            End If

            ' Checked group names become an OR chain. Groups A and B give "Nazwa = 'A' OR Nazwa =
            ' 'B'". If the radio is set but no group is checked, no group filter is added.
            If RadioTowZGrup.Checked And CheckedListaGrup.CheckedItems.Count > 0 Then
                Dim Sep As String = " Nazwa = "
                Joiny &= " AND T.AsId IN ( SELECT AsId FROM Asort WITH (NOLOCK) WHERE "
                For Each item In CheckedListaGrup.CheckedItems
                    Joiny &= Sep & "'" & item.ToString.Replace("'", "''") & "'"
                    Sep = " OR Nazwa = "
                Next item
                Joiny &= " ) " & vbCrLf
            End If

            ' Closes the parenthesis opened with the warehouse condition.
            Joiny &= " ) " & vbCrLf

            Dim sqlIleTowarow As String = "SELECT COUNT(*) AS ILE " & Joiny
            ' The gross price is CenaDet times (1 + Stawka/10000), rounded to 2 places. For
            ' example, 10.00 with Stawka 2300 gives 12.30. A negative Stawka adds nothing and
            ' shows 'zw.' as VAT. An empty CKU is replaced by "Id:" and the TowId.
            Dim SQLstring As String = "SELECT  T.Kod, " & vbCrLf &
            "		T.Nazwa, " & vbCrLf &
            "		CAST(ROUND(T.CenaDet * (1 + CASE WHEN T.Stawka < 0 THEN CAST(0 AS decimal) ELSE CAST(T .Stawka AS decimal) / 10000 END), 2) AS decimal(8, 2)) AS CenaDet," & vbCrLf &
            "		CAST(T.CenaEw AS decimal(8, 2)) AS CenaZak, " & vbCrLf &
            "		CAST(S.StanMag AS decimal(12, 3)) AS Stan, " & vbCrLf &
            "		CASE WHEN T.Stawka < 0 THEN 'zw.' ELSE CAST(T .Stawka / 100 AS varchar) + '%' END AS VAT, " & vbCrLf &
            "		JM.Nazwa AS JM, " & vbCrLf &
            "		CASE WHEN T.CKU = '' THEN 'Id:' + CAST(T.TowId AS VARCHAR(8)) ELSE T.CKU END AS CKU, " & vbCrLf &
            "		T.IleWCalosci AS Przelicznik, " & vbCrLf &
            "		CASE WHEN T.PoziomCen = 0 THEN 'T' ELSE 'N' END AS WysylacUrz, " & vbCrLf &
            "		CONVERT(VARCHAR(19), T.Zmiana , 120) AS DataZmiany, " & vbCrLf &
            "		ISNULL(K.Nazwa,'') AS Producent," & vbCrLf &
            "		ISNULL(J.Nazwa,'') AS JednostkaPrzelicz" & vbCrLf
            SQLstring &= Joiny

            ' Local time is the fallback if the server query fails partway. If an exception is
            ' thrown, the value is set to Nothing (the default Date), and that later skips the
            ' DATE-DB command.
            DataCzasSerwera = Now

            Application.DoEvents()
            Try
                ' A second connection is opened just for GETDATE and closed again, so Conn is left
                ' for the recordset.
                Dim ConnSerwera As Connection = DajPolaczenie()
                DataCzasSerwera = ConnSerwera.Execute("SELECT GETDATE() AS DataCzasSerwera").Fields(0).Value
                ConnSerwera.Close()
            Catch ex As Exception
                DataCzasSerwera = Nothing
            End Try

            ' Rs is reused. It is opened for the count, closed, and then opened again for the data
            ' query.
            Rs.Open(sqlIleTowarow, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
            ILE = Rs.Fields(0).Value
            Rs.Close()
            Application.DoEvents()

            ' If SprawdzIlosc flags the row count, the user can stop here before anything is
            ' written to the port.
            If SprawdzIlosc(ILE) Then
                If MessageBox.Show("Wybrana konfiguracja może doprowadzić do przepełnienia pamięci kolektora." & vbCrLf & "Czy chcesz kontynuować", "Uwaga", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = System.Windows.Forms.DialogResult.No Then
                    GoTo Pozamykaj
                End If
            End If

            ProgressBar1.Maximum = ILE


            'Pobieramy aktualną zawartość bazy kolektora
            Dim TableBaza As DataTable = New DataTable
            ' The code column is the primary key, so Rows.Find by code works and a code can occur
            ' only once in the copy.
            TableBaza.Columns.Add("EAN", GetType(String))
            TableBaza.Columns.Add("Rekord", GetType(String))
            TableBaza.PrimaryKey = {TableBaza.Columns.Item(0)}

            ' Only a change send fills TableBaza. For a full send it stays empty, so every record
            ' takes the "not found" branch and is sent.
            If TypTransm = TypTransmisji.Zmiany Then
                If LblIleTowarow.Text = "0" Then
                    TypTransm = TypTransmisji.Wszystko
                Else
                    LblRodzajTransm.Text = "Sprawdzenie kopii bazy kolektora"
                    ProgressBar1.Style = ProgressBarStyle.Marquee
                    Application.DoEvents()
                    ' The copy file is named per collector from the serial number label. If it is
                    ' missing, the contents are read from the collector.
                    If File.Exists(Application.UserAppDataPath & "\Baza " & LblNumerSeryjny.Text & ".txt") Then
                        PobierzBazeZPliku(TableBaza)
                    Else
                        PobierzBazeZKolektora(TableBaza)
                    End If
                End If
            End If

            LblRodzajTransm.Text = "Sprawdzenie kopii bazy kolektora"
            ProgressBar1.Style = ProgressBarStyle.Blocks
            ProgressBar1.Maximum = ILE
            Application.DoEvents()
            ' If the data query returns no rows, the user is told and the method goes to cleanup
            ' without opening the port.
            Rs.Open(SQLstring, Conn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

            If Rs.EOF Then
                MessageBox.Show("Brak danych do wysłania", "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
                GoTo Pozamykaj
            End If

            Dim IleDodanych As Integer = 0
            Dim IleZaktualizowanych As Integer = 0
            ' Reset here because the record loop, the copy save and the closing commands all test
            ' it.
            Przerwij = False

            Try
                ' UstawComa runs only when the port is closed, so an already open port keeps its
                ' current settings.
                If SerialPortCom.IsOpen = False Then
                    UstawComa()
                    SerialPortCom.Open()
                End If
            Catch ex As Exception
                MessageBox.Show("Błąd otwarcia portu" & vbCrLf & ex.Message, "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GoTo Pozamykaj
            End Try

            'Petla glowna programu
            Dim NrRek As Integer = 0
            ' NrRek counts every row read, including skipped ones, and drives the progress bar.
            ' NrWyslanego counts only rows actually written, and decides whether a reply is
            ' awaited.
            Dim NrWyslanego As Integer = 0
            Dim WierszWbazieAktualnie As DataRow = Nothing
            Dim WierszDoDodaniaDoBazy As Boolean = True
            Dim CzyWyslanoRekord As Boolean = False
            Dim BrakPotwierdzenia As Boolean = False

            While Rs.EOF = False And Przerwij = False

                ' Appending " " before Trim turns a Null code into an empty string. CR and LF are
                ' stripped so a code cannot end the record early.
                Dim KodEAN As String = Trim(Rs.Fields("Kod").Value & " ").Replace(vbCr, "").Replace(vbLf, "")
                Dim Nazwa As String = Rs.Fields("Nazwa").Value & " "
                Dim CenaDet As Decimal = Rs.Fields("CenaDet").Value
                Dim CenaZak As Decimal = Rs.Fields("CenaZak").Value
                Dim Stan As Decimal = Rs.Fields("Stan").Value
                ' A stock value too wide for its field is sent as " ---" so the field keeps its
                ' fixed width.
                Dim StanTXT As String = Num3(Stan)
                If StanTXT.Length > DlugStan Then
                    StanTXT = " ---"
                End If
                Dim VAT As String = Rs.Fields("VAT").Value & " "
                Dim JM As String = Rs.Fields("JM").Value & " "
                Dim cku As String = Rs.Fields("CKU").Value & " "
                Dim Przelicznik As Decimal = Rs.Fields("Przelicznik").Value
                Dim Wysylacurz As String = Rs.Fields("WysylacUrz").Value & " "
                Dim DataZmiany As String = Rs.Fields("DataZmiany").Value & " "
                Dim Producent As String = Rs.Fields("Producent").Value & " "
                Dim JM2 As String = Rs.Fields("JednostkaPrzelicz").Value & " "

                ' An over-long code goes to ZaDlugiKod, and nothing is written or stored for that
                ' row.
                If KodEAN.Length > DlugKod Then
                    ZaDlugiKod(KodEAN, Nazwa)
                Else

                    ' "ADO-DB:" and "ADD-DB:" are both 7 characters, and Substring(7) everywhere
                    ' below relies on that. The offset comparisons assume each field takes exactly
                    ' its Dlug width. The '?' is removed from the code that is sent, and the table
                    ' key is the record's 13-character code field, as the copy readers key it.
                    Dim Rekord As String = IIf(LblIleTowarow.Text = "0", "ADO-DB:", "ADD-DB:") & Txt(KodEAN.Replace("?", ""), DlugKod) & Txt(Nazwa, DlugNazwa) & Num2(CenaDet, DlugCenaDet) & Num2(CenaZak, DlugCenaZak) & Txt(StanTXT, DlugStan) & Txt(VAT, DlugVAT) & Txt(JM.Trim, DlugJM) & Txt(cku.Trim, DlugCKU) & Num3(Przelicznik, DlugPrzelicznik) & Txt(Wysylacurz.Trim, DlugWysylacUrz) & Txt(DataZmiany.Trim, DlugDataZmiany)
                    If ProducentWbazie Then Rekord &= Txt(Producent, DlugProducent)
                    If JM2Wbazie Then Rekord &= Txt(JM2, DlugJM2)

                    ' Reset for each row. Only a match against the copy below clears it.
                    WierszDoDodaniaDoBazy = True

                    'Pobierz rekord
                    WierszWbazieAktualnie = TableBaza.Rows.Find(Rekord.Substring(7, DlugKod))

                    ' A code not in the copy is added to TableBaza, without the 7-character
                    ' prefix, and is always sent.
                    If WierszWbazieAktualnie Is Nothing Then
                        'Towaru nie ma w bazie, trzeba będzie dodać
                        TableBaza.Rows.Add(Rekord.Substring(7, DlugKod), Rekord.Substring(7))
                    Else

                        ' The checked radio sets how strict the match is. With all changes, the
                        ' whole stored string must be equal. The other two modes compare only two
                        ' spans and ignore the rest.
                        If RadioSyncWszystZmiany.Checked Then
                            'Sprawdza czy rekord z nowym towarem jest taki sam jak w bazie, jezeli tak, nie dodawaj
                            If WierszWbazieAktualnie.Item(1) = Rekord.Substring(7) Then
                                WierszDoDodaniaDoBazy = False 'IGNORUJ NIE WYSYLAJ TOWARU, nie dodawaj do bazy
                            End If
                        ElseIf RadioSyncZmianyPozaStanem.Checked Then
                            ' First span: Nazwa, CenaDet and CenaZak, right after the code. Second
                            ' span: from the start of VAT,
                            ' DlugKod+DlugNazwa+DlugCenaDet+DlugCenaZak+DlugStan, through JM, CKU
                            ' and Przelicznik. So a change in Stan alone, or in the fields after
                            ' Przelicznik, does not cause a send.
                            Dim Dlug_Pocz_Przelicznik As Integer = DlugNazwa + DlugCenaDet + DlugCenaZak
                            Dim Dlug_Pocz_Stan As Integer = DlugKod + Dlug_Pocz_Przelicznik + DlugStan
                            Dim Dlug_Pocz_VAT As Integer = DlugVAT + DlugJM + DlugCKU + DlugPrzelicznik

                            'Porównuje kolejno Początek1 i stan, ciąg Początek2 i stan,
                            If WierszWbazieAktualnie.Item(1).ToString.Substring(DlugKod, Dlug_Pocz_Przelicznik) = Rekord.Substring(7 + DlugKod, Dlug_Pocz_Przelicznik) And WierszWbazieAktualnie.Item(1).ToString.Substring(Dlug_Pocz_Stan, Dlug_Pocz_VAT) = Rekord.Substring(7 + Dlug_Pocz_Stan, Dlug_Pocz_VAT) Then
                                WierszDoDodaniaDoBazy = False 'IGNORUJ NIE WYSYLAJ TOWARU, nie dodawaj do bazy
                            End If

                        Else
                            ' First span: Nazwa and CenaDet. Second span: from the VAT start
                            ' through Przelicznik, as in the other mode. So CenaZak and Stan
                            ' changes are both ignored here, along with the trailing fields.
                            Dim Dlug_Pocz_Przelicznik As Integer = DlugNazwa + DlugCenaDet
                            Dim Dlug_Pocz_Stan As Integer = DlugKod + Dlug_Pocz_Przelicznik + DlugCenaZak + DlugStan
                            Dim Dlug_Pocz_VAT As Integer = DlugVAT + DlugJM + DlugCKU + DlugPrzelicznik

                            'Porównuje kolejno Początek1 i stan, ciąg Początek2 i stan,
                            If WierszWbazieAktualnie.Item(1).ToString.Substring(DlugKod, Dlug_Pocz_Przelicznik) = Rekord.Substring(7 + DlugKod, Dlug_Pocz_Przelicznik) And WierszWbazieAktualnie.Item(1).ToString.Substring(Dlug_Pocz_Stan, Dlug_Pocz_VAT) = Rekord.Substring(7 + Dlug_Pocz_Stan, Dlug_Pocz_VAT) Then
                                WierszDoDodaniaDoBazy = False 'IGNORUJ NIE WYSYLAJ TOWARU, nie dodawaj do bazy
                            End If
                        End If

                        'Jeżeli do wysłania dodaj rekord do bazy (zaktualizuj go)
                        If WierszDoDodaniaDoBazy = True Then
                            ' The stored string is replaced only for records that will be sent, so
                            ' the copy follows what the collector is sent.
                            TableBaza.Rows(TableBaza.Rows.IndexOf(WierszWbazieAktualnie))(1) = Rekord.Substring(7)
                        End If

                    End If


                    ' The CR terminator is added after the copy is updated, so stored strings
                    ' carry neither the prefix nor the CR.
                    Rekord &= vbCr

                    If WierszDoDodaniaDoBazy = True Then
                        ' Encoding.Default is the system's ANSI code page here, so characters
                        ' outside it are not sent as written.
                        Dim bajty As Byte() = System.Text.Encoding.Default.GetBytes(Rekord)

                        Dim STATUS As String = ""
                        Dim PotwierdzenieDodaniaPowtorzenia As Boolean = False
                        Dim Licznik As Integer = 0
                        ' The program keeps one record in flight. Before writing a record it waits
                        ' for the reply to the previous one; the first record (NrWyslanego = 0) is
                        ' written without waiting. The wait is at most 400 passes of Sleep(1), at
                        ' least 400 ms. STATUS gathers all bytes read, so a reply split across
                        ' reads is still matched.
                        While NrWyslanego > 0 AndAlso Licznik < 400

                            'Tutaj czeka na potwierdzenie z kolektora czy odebrał i zrozumiał polecenie
                            While SerialPortCom.BytesToRead > 0
                                ' ReadExisting is called until the input buffer is empty,
                                ' appending to STATUS, before the reply text is tested.
                                STATUS &= SerialPortCom.ReadExisting() 'Odczyt z bufora
                            End While
                            ' The reply being matched belongs to the previous record, so
                            ' IleDodanych and IleZaktualizowanych count what the collector
                            ' confirmed.
                            If STATUS.IndexOf("OK-ADD-DB") >= 0 Then
                                PotwierdzenieDodaniaPowtorzenia = True
                                IleDodanych += 1
                                Exit While

                            ElseIf STATUS.IndexOf("OK-UPD-DB") >= 0 Then
                                PotwierdzenieDodaniaPowtorzenia = True
                                IleZaktualizowanych += 1
                                Exit While

                            ElseIf STATUS.IndexOf("ERR-UPD-DB") >= 0 Then
                                PotwierdzenieDodaniaPowtorzenia = True
                                MessageBox.Show("Bład zapisu danych w pamięci kolektora" & vbCrLf & "Może to być związane z przepełnieniem pamięci lub uszkodzeniem bazy danych w kolektorze", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Przerwij = True
                                Exit While

                            ElseIf STATUS.IndexOf("BAD-ADD-DB") >= 0 Then
                                PotwierdzenieDodaniaPowtorzenia = True
                                MessageBox.Show("Nieprawidłowy format bazy danych.", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Przerwij = True
                                Exit While
                            Else
                                Thread.Sleep(1)
                                Licznik += 1
                            End If
                        End While

                        ' If no reply arrives in time, the user chooses whether to go on. The
                        ' message shows the row number, the passes waited and whatever text did
                        ' arrive.
                        If NrWyslanego > 0 Then
                            If PotwierdzenieDodaniaPowtorzenia = False Then
                                BrakPotwierdzenia = True
                                If MessageBox.Show("Utracono połączenie z kolektorem" & vbCrLf & "Czy kontynułować wysyłanie towarów " & NrRek & " / " & Licznik & " / " & STATUS, "Błąd", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                                    Przerwij = True
                                End If
                            End If
                        End If

                        ' The current record is written only after the previous reply was handled
                        ' or given up on, so at most one record is unconfirmed at a time.
                        SerialPortCom.Write(bajty, 0, bajty.Length)
                        CzyWyslanoRekord = True
                        NrWyslanego += 1
                    End If

                End If

                ' Advanced for every row, whether or not it was sent, so the bar reaches ILE when
                ' the count and data queries agree.
                Rs.MoveNext()
                NrRek += 1
                ProgressBar1.Value = NrRek

                LblRodzajTransm.Text = IIf(TypTransm = TypTransmisji.Zmiany, "Sprawdzenie zmian i wysyłanie danych ", "Wysyłanie danych ") & NrRek & " / " & ILE
                Application.DoEvents()

            End While

            ' The last record written has no following record to wait before, so its reply is
            ' collected here using the same matching.
            If CzyWyslanoRekord Then
                Dim Licznik As Integer = 0
                Dim STATUS As String = ""
                Dim PotwierdzenieDodaniaPowtorzenia As Boolean = False
                While NrWyslanego > 0 AndAlso Licznik < 400

                    'Tutaj czeka na potwierdzenie z kolektora czy odebrał i zrozumiał polecenie
                    While SerialPortCom.BytesToRead > 0
                        STATUS &= SerialPortCom.ReadExisting() 'Odczyt z bufora
                    End While
                    If STATUS.IndexOf("OK-ADD-DB") >= 0 Then
                        PotwierdzenieDodaniaPowtorzenia = True
                        IleDodanych += 1
                        Exit While

                    ElseIf STATUS.IndexOf("OK-UPD-DB") >= 0 Then
                        PotwierdzenieDodaniaPowtorzenia = True
                        IleZaktualizowanych += 1
                        Exit While

                    ElseIf STATUS.IndexOf("ERR-UPD-DB") >= 0 Then
                        PotwierdzenieDodaniaPowtorzenia = True
                        MessageBox.Show("Bład zapisu danych w pamięci kolektora" & vbCrLf & "Może to być związane z przepełnieniem pamięci lub uszkodzeniem bazy danych w kolektorze", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Przerwij = True
                        Exit While

                    ElseIf STATUS.IndexOf("BAD-ADD-DB") >= 0 Then
                        PotwierdzenieDodaniaPowtorzenia = True
                        MessageBox.Show("Nieprawidłowy format bazy danych.", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Przerwij = True
                        Exit While
                    Else
                        Thread.Sleep(1)
                        Licznik += 1
                    End If
                End While

                If NrWyslanego > 0 Then
                    If PotwierdzenieDodaniaPowtorzenia = False Then
                        BrakPotwierdzenia = True
                        If MessageBox.Show("Utracono połączenie z kolektorem" & vbCrLf & "Czy kontynułować wysyłanie towarów", "Błąd", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                            Przerwij = True
                        End If
                    End If
                End If

            End If

            'Zapis zaktualizowanej zawartość bazy kolektora
            ' TableBaza takes each record before the collector confirms it, so it is saved only
            ' when every record was confirmed and the run went on to DATE-DB. Otherwise the copy
            ' already on disk stays, and its date tells the next run whether to trust it.
            If Przerwij = False And BrakPotwierdzenia = False Then ZapiszBazeDoPliku(TableBaza, DataCzasSerwera)


            ' Brings the form back to the front after the dialogs, before the final status and
            ' summary.
            Me.BringToFront()
            Activate()
            LblRodzajTransm.Text = "Wysyłanie danych - zakończone"

            ' The closing commands and the summary run only if nothing set Przerwij.
            If Przerwij = False Then
                Dim TekstPotw As String = "."

                'Zapis daty bazy do kolektora
                Dim status3 As String = ""
                Dim iii As Integer = 0
                ' Each closing command is written once. Replies are then polled up to 100 times
                ' with Sleep(10), at least about one second, and read text is appended so split
                ' replies still match.
                If DataCzasSerwera <> Nothing Then
                    ' Preset to the "not confirmed" text, which is replaced only when OK-DATE-DB
                    ' arrives.
                    TekstPotw = ", ale nie potwierdzono aktualizacji daty bazy danych w kolektorze."
                    Dim bytes As Byte()
                    bytes = System.Text.Encoding.Default.GetBytes("DATE-DB:" & DataCzasSerwera.ToString("yyyy-MM-dd HH:mm:ss") & vbCr)
                    SerialPortCom.Write(bytes, 0, bytes.Length)

                    While iii < 100
                        While SerialPortCom.BytesToRead > 0
                            status3 &= SerialPortCom.ReadExisting()
                        End While
                        If status3.IndexOf("OK-DATE-DB") >= 0 Then
                            TekstPotw = ", data bazy danych w kolektorze zaktualizowana."
                            Exit While
                        End If
                        Thread.Sleep(10)
                        iii += 1
                    End While
                End If

                'Ustawienie rodzaju programu
                Dim StatusTytulProgram As String = ""
                Dim i As Integer = 0
                Dim ustawionoProgram As Boolean = False
                ' Sets the program type on the collector. A missing OK-PROGRAM only adds a line to
                ' the summary and does not stop the send.
                Dim bytesProgram As Byte() = System.Text.Encoding.Default.GetBytes("PROGRAM:PC-Market" & vbCr)
                SerialPortCom.Write(bytesProgram, 0, bytesProgram.Length)
                While i < 100
                    While SerialPortCom.BytesToRead > 0
                        StatusTytulProgram &= SerialPortCom.ReadExisting()
                    End While
                    If StatusTytulProgram.IndexOf("OK-PROGRAM") >= 0 Then
                        ustawionoProgram = True
                        Exit While
                    End If
                    Thread.Sleep(10)
                    i += 1
                End While

                If ustawionoProgram = False Then
                    TekstPotw &= vbCrLf & "Brak potwierdzenia aktualizacji rodzaju programu magazynowego"
                End If

                'Włącz światło
                StatusKolektora()


                ' No result is recorded for BACKLIGHT. The loop only waits for OK-BACKLIGHT.
                Dim bytesBacklight As Byte() = System.Text.Encoding.Default.GetBytes("BACKLIGHT" & vbCr)
                SerialPortCom.Write(bytesBacklight, 0, bytesBacklight.Length)

                While i < 100
                    While SerialPortCom.BytesToRead > 0
                        StatusTytulProgram &= SerialPortCom.ReadExisting()
                    End While
                    If StatusTytulProgram.IndexOf("OK-BACKLIGHT") >= 0 Then
                        Exit While
                    End If
                    Thread.Sleep(10)
                    i += 1
                End While

                Dim Wyko As Boolean = False
                ' If the collector answers ERR-UNKNOWN to the beep with parameters, or gives no
                ' OK-BEEP, the plain BEEP below is sent instead.
                Dim bytesBeep As Byte() = System.Text.Encoding.Default.GetBytes("BEEP:201052088405" & vbCr)
                SerialPortCom.Write(bytesBeep, 0, bytesBeep.Length)
                While i < 100
                    While SerialPortCom.BytesToRead > 0
                        StatusTytulProgram &= SerialPortCom.ReadExisting()
                    End While
                    If StatusTytulProgram.IndexOf("OK-BEEP") >= 0 Then
                        Wyko = True
                        Exit While
                    ElseIf StatusTytulProgram.IndexOf("ERR-UNKNOWN") >= 0 Then
                        Wyko = False
                        Exit While
                    End If
                    Thread.Sleep(10)
                    i += 1
                End While
                If Wyko = False Then

                    Dim bytesBeepBazowy As Byte() = System.Text.Encoding.Default.GetBytes("BEEP" & vbCr)
                    SerialPortCom.Write(bytesBeepBazowy, 0, bytesBeepBazowy.Length)
                    While i < 100
                        While SerialPortCom.BytesToRead > 0
                            StatusTytulProgram &= SerialPortCom.ReadExisting()
                        End While
                        If StatusTytulProgram.IndexOf("OK-BEEP") >= 0 Then
                            Exit While
                        End If
                        Thread.Sleep(10)
                        i += 1
                    End While
                End If


                ' The counts come from collector replies, not from rows written, so unconfirmed
                ' records are not included.
                MessageBox.Show("Transmisja zakończona pomyślnie" & TekstPotw & vbCrLf & "Liczba towarów dodanych: " & IleDodanych & vbCrLf & "Liczba towarów zaktualizowanych: " & IleZaktualizowanych, "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ProgressBar1.Value = 0
            LblRodzajTransm.Text = ""

            ' Errors from closing Rs are ignored so that cleanup goes on.
            Try
                Rs.Close()
            Catch ex As Exception

            End Try

        Catch ex As Exception
            ' Any exception not handled in the steps above is shown here. The method then falls
            ' through to the Pozamykaj cleanup.
            MessageBox.Show("Wystąpił błąd podczas wysyłania danych z bazy do kolektora" & vbCrLf & "(" & ex.Message & ")", "Uwaga", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

' Reached by falling through and by each GoTo. Errors from closing Conn are ignored so that
' Pozamykaj() is still called.
Pozamykaj:
        Try
            Conn.Close()
        Catch ex As Exception
        End Try
        Pozamykaj()

    End Sub

#End Region

End Class
