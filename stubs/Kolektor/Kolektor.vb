' Stand-in for the handheld data collector on the serial port. socat runs it on the far end of a
' pseudo-terminal whose near end is the link COM<n> that the programs open. It reads the text
' commands they send (ended by CR) on standard input and answers on standard output with lines
' ended by CR alone. Its memory lives in plain files in the folder named first on its command line:
'   produkty.txt   the product records, one per line as sent, keyed by their 13-character code
'   data.txt       the database date set by DATE-DB
'   dokumenty.txt  the documents scanned on it: lines DOK|…, POZ|code|quantity, WYDR|…, by hand
'   edi.txt        the EDI documents as sent: ADD-TRA-EX3 headers and ADD-DB-EX4 lines
'   zegar.txt      the offset of its clock from the computer's, in seconds
' KOLEKTOR_PROGRAM is the program text it reports (its letters P, J and E after "ver." switch on
' the producer field, the second unit and EDI), KOLEKTOR_PAMIEC its memory size in bytes.
Imports System.IO
Imports System.Text

Module Kolektor
    Dim Katalog As String
    Dim Program As String = "PelmeRex ver.3.52 PJE"
    Dim Pamiec As Long = 16000000
    ReadOnly Produkty As New Dictionary(Of String, String)
    ReadOnly Kolejnosc As New List(Of String)
    Dim BajtyProduktow As Long = 0
    Dim Zmienione As Boolean = False
    ReadOnly Zamek As New Object
    Dim Wyjscie As Stream

    Sub Main(ByVal Argumenty() As String)
        Katalog = Argumenty(0)
        If Environment.GetEnvironmentVariable("KOLEKTOR_PROGRAM") <> "" Then Program = Environment.GetEnvironmentVariable("KOLEKTOR_PROGRAM")
        If Environment.GetEnvironmentVariable("KOLEKTOR_PAMIEC") <> "" Then Pamiec = CLng(Environment.GetEnvironmentVariable("KOLEKTOR_PAMIEC"))
        Directory.CreateDirectory(Katalog)
        If File.Exists(Plik("produkty.txt")) Then
            For Each Wiersz As String In File.ReadAllLines(Plik("produkty.txt"), Encoding.UTF8)
                If Wiersz.Length >= 13 Then Zapamietaj(Wiersz)
            Next
        End If
        Dim Zapis As New Threading.Thread(AddressOf ZapisujProdukty) With {.IsBackground = True}
        Zapis.Start()
        Dim Wejscie As Stream = Console.OpenStandardInput()
        Wyjscie = Console.OpenStandardOutput()
        Dim Dekoder As Decoder = Encoding.UTF8.GetDecoder()
        Dim Bufor(4095) As Byte
        Dim Znaki(4096) As Char
        Dim Polecenie As New StringBuilder
        Do
            Dim Ile As Integer = Wejscie.Read(Bufor, 0, Bufor.Length)
            If Ile <= 0 Then Exit Do
            Dim IleZnakow As Integer = Dekoder.GetChars(Bufor, 0, Ile, Znaki, 0)
            For i As Integer = 0 To IleZnakow - 1
                If Znaki(i) = vbCr Then
                    SyncLock Zamek
                        Odpowiedz(Polecenie.ToString())
                    End SyncLock
                    Polecenie.Clear()
                ElseIf Znaki(i) <> vbLf Then
                    Polecenie.Append(Znaki(i))
                End If
            Next
        Loop
        SyncLock Zamek
            If Zmienione Then ZapiszProdukty()
        End SyncLock
    End Sub

    Function Plik(ByVal Nazwa As String) As String
        Return Path.Combine(Katalog, Nazwa)
    End Function

    Function Czytaj(ByVal Nazwa As String, ByVal Domyslnie As String) As String
        If Not File.Exists(Plik(Nazwa)) Then Return Domyslnie
        Return File.ReadAllText(Plik(Nazwa), Encoding.UTF8).Trim()
    End Function

    Function Linie(ByVal Nazwa As String) As List(Of String)
        If Not File.Exists(Plik(Nazwa)) Then Return New List(Of String)
        Return File.ReadAllLines(Plik(Nazwa), Encoding.UTF8).Where(Function(l) l.Trim() <> "").ToList()
    End Function

    Sub Wyslij(ByVal ParamArray Wiersze() As String)
        Dim Bajty() As Byte = Encoding.UTF8.GetBytes(String.Join(vbCr, Wiersze) & vbCr)
        Wyjscie.Write(Bajty, 0, Bajty.Length)
        Wyjscie.Flush()
    End Sub

    ''' <summary>Keeps a record under its code field; True when the code was new.</summary>
    Function Zapamietaj(ByVal Rekord As String) As Boolean
        Dim Kod As String = Rekord.Substring(0, 13)
        Dim Nowy As Boolean = Not Produkty.ContainsKey(Kod)
        If Nowy Then Kolejnosc.Add(Kod) Else BajtyProduktow -= Produkty(Kod).Length + 17
        Produkty(Kod) = Rekord
        BajtyProduktow += Rekord.Length + 17
        Return Nowy
    End Function

    Function Zajete() As Long
        Return BajtyProduktow + Linie("dokumenty.txt").Sum(Function(l) CLng(l.Length)) + Linie("edi.txt").Sum(Function(l) CLng(l.Length))
    End Function

    Function Zegar() As Date
        Return Now.AddSeconds(CDbl(Czytaj("zegar.txt", "0")))
    End Function

    Sub UstawZegar(ByVal Nowy As Date)
        File.WriteAllText(Plik("zegar.txt"), CStr(CLng((Nowy - Now).TotalSeconds)))
    End Sub

    Sub Odpowiedz(ByVal Polecenie As String)
        Dim Nazwa As String = Polecenie
        Dim Tresc As String = ""
        If Polecenie.Contains(":") Then
            Nazwa = Polecenie.Substring(0, Polecenie.IndexOf(":"))
            Tresc = Polecenie.Substring(Polecenie.IndexOf(":") + 1)
        End If
        Select Case Nazwa
            Case "STATUS"
                Dim Teraz As Date = Zegar()
                Wyslij("S/N:" & Czytaj("sn.txt", "KOL0001"), "Program:" & Program, "Records DB:" & Produkty.Count,
                       "Transactions:" & Linie("dokumenty.txt").Count, "Free mem.:" & Math.Max(0, Pamiec - Zajete()),
                       "Date DB:" & Czytaj("data.txt", "2000-01-01 00:00:00"), "System date:" & Teraz.ToString("yyyy-MM-dd"),
                       "System time:" & Teraz.ToString("HH:mm:ss"), "OK-STATUS")
            Case "ADO-DB", "ADD-DB"
                If Tresc.Length < 13 Then
                    Wyslij("BAD-ADD-DB")
                ElseIf Zajete() + Tresc.Length + 17 > Pamiec Then
                    Wyslij("ERR-UPD-DB")
                Else
                    Dim Nowy As Boolean = Zapamietaj(Tresc)
                    Zmienione = True
                    Wyslij(If(Nowy, "OK-ADD-DB", "OK-UPD-DB"))
                End If
            Case "SEND-DB"
                Dim Odp As New List(Of String)
                For i As Integer = 0 To Kolejnosc.Count - 1
                    Odp.Add((i + 1).ToString("000000") & ":" & Produkty(Kolejnosc(i)))
                Next
                Odp.Add("OK-SEND-DB")
                Wyslij(Odp.ToArray())
            Case "CLEAR-DB"
                Produkty.Clear()
                Kolejnosc.Clear()
                BajtyProduktow = 0
                ZapiszProdukty()
                Wyslij("OK-CLEAR-DB")
            Case "DATE-DB"
                File.WriteAllText(Plik("data.txt"), Tresc)
                Wyslij("OK-DATE-DB")
            Case "SEND-TRA"
                Dim Dokumenty As List(Of String) = Linie("dokumenty.txt")
                Dim Odp As New List(Of String)
                For i As Integer = 0 To Dokumenty.Count - 1
                    Odp.Add((i + 1) & ":" & Dokumenty(i))
                Next
                Odp.Add("OK-SEND-TRA")
                Wyslij(Odp.ToArray())
            Case "CLEAR-TRA"
                File.WriteAllText(Plik("dokumenty.txt"), "")
                Wyslij("OK-CLEAR-TRA")
            Case "SEND-TRA-EX3"
                Dim Naglowki As List(Of String) = Linie("edi.txt").Where(Function(l) l.StartsWith("ADD-TRA-EX3:")).ToList()
                Dim Odp As New List(Of String)
                For i As Integer = 0 To Naglowki.Count - 1
                    Odp.Add((i + 1) & ":" & Naglowki(i).Substring(12))
                Next
                Odp.Add("OK-SEND-TRA-EX3")
                Wyslij(Odp.ToArray())
            Case "ADD-TRA-EX3", "ADD-DB-EX4"
                If Zajete() + Polecenie.Length > Pamiec Then
                    Wyslij("ERR-" & Nazwa)
                Else
                    File.AppendAllText(Plik("edi.txt"), Polecenie & vbLf, Encoding.UTF8)
                    Wyslij("OK-" & Nazwa)
                End If
            Case "PROGRAM"
                Wyslij("OK-PROGRAM")
            Case "BACKLIGHT"
                Wyslij("OK-BACKLIGHT")
            Case "BEEP"
                Wyslij("OK-BEEP")
            Case "SYS-DATE"
                UstawZegar(Date.Parse(Tresc & " " & Zegar().ToString("HH:mm:ss")))
            Case "SYS-TIME"
                UstawZegar(Date.Parse(Zegar().ToString("yyyy-MM-dd") & " " & Tresc))
            Case Else
                Wyslij("ERR-UNKNOWN")
        End Select
    End Sub

    Sub ZapiszProdukty()
        File.WriteAllLines(Plik("produkty.txt"), Kolejnosc.Select(Function(k) Produkty(k)), New UTF8Encoding(False))
        Zmienione = False
    End Sub

    ''' <summary>Writes the products down a moment after they change, not once per record.</summary>
    Sub ZapisujProdukty()
        Do
            Threading.Thread.Sleep(200)
            SyncLock Zamek
                If Zmienione Then ZapiszProdukty()
            End SyncLock
        Loop
    End Sub
End Module
