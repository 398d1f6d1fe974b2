Imports System.Data.Odbc
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the collector stand-in on COM7 in /tmp/pcm-testy, the database
''' stand-in, the settings in the registry, the forms' own members, and a user who answers
''' message boxes and the file dialog.
''' </summary>
Public Module Pomocnik
    Public ReadOnly Praca As String = "/tmp/pcm-testy"
    Public ReadOnly Pamiec As String = Praca & "/kolektor"
    Public ReadOnly Katalog As String = Praca & "/dokumenty/"
    Public ReadOnly KatalogEdi As String = Praca & "/edi/"
    ''' <summary>The key as the programs write it, so that Mono's registry serves one cached copy.</summary>
    Public Const Klucz As String = "SOFTWARE\\PELRIMEX\\PelmeRex - PC-Market\\"
    ''' <summary>The box both programs show when the collector refuses a record.</summary>
    Public Const BladZapisu As String = "Bład zapisu danych w pamięci kolektora" & vbLf & "Może to być związane z przepełnieniem pamięci lub uszkodzeniem bazy danych w kolektorze"
    Const Wszystkie As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance

    Public Function Repo() As String
        Dim Kat As String = Path.GetDirectoryName(New Uri(GetType(Pomocnik).Assembly.CodeBase).LocalPath)
        Do Until Directory.Exists(Path.Combine(Kat, "stubs"))
            Kat = Path.GetDirectoryName(Kat)
        Loop
        Return Kat
    End Function

    ''' <summary>Runs the test's body on a thread of its own, as the program's UI thread.</summary>
    Public Sub NaWatkuOkna(ByVal Akcja As Action)
        Dim Blad As Exception = Nothing
        Dim Watek As New Thread(Sub()
                                    Try
                                        Akcja()
                                    Catch ex As Exception
                                        Blad = ex
                                    End Try
                                End Sub)
        Watek.SetApartmentState(ApartmentState.STA)
        Watek.Start()
        If Not Watek.Join(TimeSpan.FromMinutes(3)) Then Throw New TimeoutException("Okno nie skończyło pracy")
        If Blad IsNot Nothing Then Throw New Exception(Blad.Message, Blad)
    End Sub

    ''' <summary>
    ''' Starts the collector stand-in afresh with an empty memory, or with the files given
    ''' (name, content) written there first.
    ''' </summary>
    Public Sub Kolektor(ByVal Program As String, ByVal ParamArray Pliki() As String)
        Kolektor(Program, 16000000, Pliki)
    End Sub

    ''' <summary>The same, with a memory of the bytes given.</summary>
    Public Sub Kolektor(ByVal Program As String, ByVal Bajty As Long, ByVal ParamArray Pliki() As String)
        Dim Pliki0 As String = Path.Combine(Praca, "pliki")
        If Directory.Exists(Pliki0) Then Directory.Delete(Pliki0, True)
        Directory.CreateDirectory(Pliki0)
        For i As Integer = 0 To Pliki.Length - 1 Step 2
            File.WriteAllText(Path.Combine(Pliki0, Pliki(i)), Pliki(i + 1))
        Next
        Process.Start(New ProcessStartInfo("bash", Repo() & "/stubs/Kolektor/start.sh " & Praca & " 7 " & Pamiec & " """ & Program & """ " & Bajty & " " & Pliki0) With {.UseShellExecute = False}).WaitForExit()
        Directory.SetCurrentDirectory(Praca)
        Thread.Sleep(700)
    End Sub

    ''' <summary>The product the collector stand-in holds under a code.</summary>
    Public Function Produkt(ByVal Kod As String) As String
        Return Pamieci("produkty.txt").Single(Function(r) r.StartsWith(Kod.PadRight(13)))
    End Function

    ''' <summary>A file of the collector stand-in's memory, as lines.</summary>
    Public Function Pamieci(ByVal Nazwa As String) As String()
        Thread.Sleep(500)
        If Not File.Exists(Path.Combine(Pamiec, Nazwa)) Then Return New String() {}
        Return File.ReadAllLines(Path.Combine(Pamiec, Nazwa))
    End Function

    ''' <summary>
    ''' Replaces the programs' settings with working ones that point at the stand-ins, then applies
    ''' the changes given as name, value pairs (Nothing removes a value).
    ''' </summary>
    Public Sub Ustawienia(ByVal ParamArray Zmiany() As String)
        Dim Konf As RegistryKey = Rejestr("Konfiguracja")
        Dim Grupy As RegistryKey = Rejestr("Asortymenty")
        For Each K As RegistryKey In {Konf, Grupy}
            For Each Nazwa As String In K.GetValueNames
                K.DeleteValue(Nazwa)
            Next
        Next
        Dim Wartosci() As String = {"Serwer", "127.0.0.1,54329", "Baza", "pcmarket", "Driver", "SQLNCLI11", "PolaczeniePCM", "PCMarket",
                                    "User", "kolektor", "Pass", New RenriTec.Szyfrowanie().Encrypt("kolektor"), "Transmisyjny", "Tak",
                                    "Magazyn", "Sklep", "Numer portu Com dla 8400 VCOM", "7", "Katalog", Katalog, "Katalog EDI", KatalogEdi}
        For Each Lista In {Wartosci, Zmiany}
            For i As Integer = 0 To Lista.Length - 1 Step 2
                If Lista(i + 1) Is Nothing Then Konf.DeleteValue(Lista(i), False) Else Konf.SetValue(Lista(i), Lista(i + 1))
            Next
        Next
        For Each Kat As String In {Katalog, KatalogEdi}
            If Directory.Exists(Kat) Then Directory.Delete(Kat, True)
            Directory.CreateDirectory(Kat)
        Next
        For Each Kopia As String In Directory.GetFiles(Application.UserAppDataPath, "Baza *.txt")
            File.Delete(Kopia)
        Next
    End Sub

    Public Function Rejestr(ByVal Podklucz As String) As RegistryKey
        Return Registry.CurrentUser.CreateSubKey(Klucz & Podklucz)
    End Function

    Public Sub Zaznacz(ByVal Grupa As String)
        Rejestr("Asortymenty").SetValue(Grupa, "True")
    End Sub

    ''' <summary>
    ''' Empties the database stand-in and fills it with a warehouse "Sklep" (and "Hurtownia"), the
    ''' units, the groups, and the products given as (TowId, Kod, Nazwa, CenaDet, Stawka) rows,
    ''' each in group 1, with stock 10 in Sklep.
    ''' </summary>
    Public Sub Baza(ByVal ParamArray Towary()() As Object)
        Wykonaj("TRUNCATE Towar, KodDod, Istw, Notatki, Asort, Magazyn, JM, Kontrahent")
        Wykonaj("INSERT INTO Magazyn VALUES (1, 'Sklep'), (2, 'Hurtownia')")
        Wykonaj("INSERT INTO JM VALUES (1, 'szt.'), (2, 'kg'), (3, 'opak.')")
        Wykonaj("INSERT INTO Asort VALUES (1, 'Napoje'), (2, 'Słodycze')")
        For Each T In Towary
            Wykonaj("INSERT INTO Towar (TowId, AsId, Kod, Nazwa, CenaDet, CenaEw, Stawka, JMId, IleWCalosci, Zmiana) VALUES (?, 1, ?, ?, ?, 5, ?, 1, 1, '2026-12-01 10:00:00')", T)
            Wykonaj("INSERT INTO Istw VALUES (?, 1, 10)", T(0))
        Next
    End Sub

    Public Function Wiersz(ByVal ParamArray Pola() As Object) As Object()
        Return Pola
    End Function

    ''' <summary>Runs a statement on the database stand-in, with ? parameters.</summary>
    Public Sub Wykonaj(ByVal Sql As String, ByVal ParamArray Wartosci() As Object)
        Using Pol As New OdbcConnection("Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=54329;Database=pcmarket;UID=" & Environment.UserName)
            Pol.Open()
            Using Pyt As New OdbcCommand(Sql, Pol)
                For Each W In Wartosci
                    Pyt.Parameters.AddWithValue("", W)
                Next
                Pyt.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function Pole(Of T)(ByVal Obiekt As Object, ByVal Nazwa As String) As T
        Dim Typ As Type = Obiekt.GetType
        Do
            Dim Wlasc As PropertyInfo = Typ.GetProperty(Nazwa, Wszystkie Or BindingFlags.DeclaredOnly)
            If Wlasc IsNot Nothing Then Return CType(Wlasc.GetValue(Obiekt), T)
            Dim Zmienna As FieldInfo = Typ.GetField(Nazwa, Wszystkie Or BindingFlags.DeclaredOnly)
            If Zmienna IsNot Nothing Then Return CType(Zmienna.GetValue(Obiekt), T)
            Typ = Typ.BaseType
        Loop
    End Function

    Public Sub UstawPole(ByVal Obiekt As Object, ByVal Nazwa As String, ByVal Wartosc As Object)
        Obiekt.GetType.GetField(Nazwa, Wszystkie).SetValue(Obiekt, Wartosc)
    End Sub

    Public Function Tekst(ByVal Forma As Form, ByVal Nazwa As String) As String
        Return Pole(Of Control)(Forma, Nazwa).Text
    End Function

    ''' <summary>Calls a member of the form, private ones too.</summary>
    Public Function Wywolaj(ByVal Obiekt As Object, ByVal Nazwa As String, ByVal ParamArray Argumenty() As Object) As Object
        Dim Metody = Obiekt.GetType.GetMethods(Wszystkie).Where(Function(m) m.Name = Nazwa AndAlso m.GetParameters.Length = Argumenty.Length)
        Try
            Return Metody.First.Invoke(Obiekt, Argumenty)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>Presses a button of the form as the user does.</summary>
    Public Sub Kliknij(ByVal Forma As Form, ByVal Przycisk As String)
        Pole(Of Button)(Forma, Przycisk).PerformClick()
    End Sub
End Module

''' <summary>
''' The user at the screen: answers every message box while the form's code waits on it, with
''' the answer given for a text it contains, else with its first button (OK or Yes), and picks
''' the files given (as a String() in place of an answer) in the file dialog. It keeps the texts of the boxes it saw.
''' </summary>
Public Class Uzytkownik
    Implements IDisposable
    Public ReadOnly Komunikaty As New List(Of String)
    ReadOnly Odpowiedzi As New Dictionary(Of String, DialogResult)
    Public Pliki As String() = Nothing
    ReadOnly Obsluzone As New HashSet(Of Form)
    WithEvents Zegar As New System.Windows.Forms.Timer With {.Interval = 50}

    Public Sub New(ByVal ParamArray TekstIOdpowiedz() As Object)
        For i As Integer = 0 To TekstIOdpowiedz.Length - 1 Step 2
            If TypeOf TekstIOdpowiedz(i + 1) Is String() Then
                Pliki = CType(TekstIOdpowiedz(i + 1), String())
            Else
                Odpowiedzi(CStr(TekstIOdpowiedz(i))) = CType(TekstIOdpowiedz(i + 1), DialogResult)
            End If
        Next
        Zegar.Start()
    End Sub

    Public ReadOnly Property Wszystkie As String
        Get
            Return String.Join(" | ", Komunikaty)
        End Get
    End Property

    Private Sub Zegar_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Zegar.Tick
        For Each Okno As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) Not o.InvokeRequired).ToList
            If Okno.GetType.Name = "MessageBoxForm" AndAlso Okno.Visible Then
                Dim Tresc As String = Pole(Of String)(Okno, "msgbox_text")
                Dim Pierwszy As Boolean = Obsluzone.Add(Okno)
                If Pierwszy Then Komunikaty.Add(Tresc.Replace(vbCr, ""))
                Dim Przyciski() As Button = Pole(Of Button())(Okno, "buttons")
                Dim Wybor As Button = Przyciski.First(Function(b) b IsNot Nothing)
                For Each Para In Odpowiedzi
                    If Tresc.Contains(Para.Key) Then Wybor = Przyciski.First(Function(b) b IsNot Nothing AndAlso b.Text = Para.Value.ToString)
                Next
                If Pierwszy Then Wybor.PerformClick() Else Okno.DialogResult = CType([Enum].Parse(GetType(DialogResult), Wybor.Text), DialogResult)
            ElseIf Okno.GetType.Name = "DialogForm" AndAlso Okno.Visible Then
                Dim Dialog As Object = Pole(Of Object)(Okno, "owner")
                If Pliki Is Nothing Then
                    Pole(Of Button)(Dialog, "cancelButton").PerformClick()
                Else
                    Pole(Of ComboBox)(Dialog, "fileNameComboBox").Text = String.Join(" ", Pliki.Select(Function(p) """" & p & """"))
                    Pole(Of Button)(Dialog, "openSaveButton").PerformClick()
                End If
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Zegar.Dispose()
    End Sub
End Class
