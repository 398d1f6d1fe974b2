' Holds the state of a Windows form that works with a SQL database and a serial port, and declares
' the form's controls. Field initializers fill in the defaults in declaration order: empty
' connection settings, option flags, fixed field widths for a database record, and the current
' culture's currency decimal separator. The constructor runs after those initializers and only
' calls InitializeComponent. Dispose releases the components container before handing off to the
' base form.
Imports System.Threading
Imports System.ComponentModel
Imports System.IO.Ports
Imports ADODB

Partial Public Class FormWeWy
    Inherits System.Windows.Forms.Form


    Dim Przerwij As Boolean = False
    Private Katalog As String
    Private KatalogEdi As String
    ''' <summary>
    ''' The connection settings here have no initializer, so each is Nothing rather than an empty
    ''' string until code assigns it, and any reader must allow for Nothing.
    ''' </summary>
    Dim UserSQL As String
    Dim Haslo As String
    Dim UserPass As Boolean = False
    Dim BazaSQL As String
    Dim SerwerSQL As String
    Dim DSN As String
    Dim Driver As String
    Dim PolaczeniePCM As String

    Dim NazwaAplOld As String = "CPT-8x00 PRO - PC-Market"
    Dim NazwaApl As String = "PelmeRex - PC-Market"

    ''' <summary>
    ''' Assigning Nothing to a DateTime gives DateTime.MinValue, not a null, so comparing with
    ''' MinValue is how to spot a date that was never set.
    ''' </summary>
    Private DataBazyDanychKolekt As DateTime = Nothing
    Dim KasujBezPytania As Boolean = True

    Dim WysylajTylkoAktywne As Boolean = True
    Dim ImportPrzezEDI As Boolean = False

    'dlugosc pol w rekordzie DB
    Dim DlugKod As Integer = 13
    ''' <summary>
    ''' These widths feed the record-length sums below, so changing one changes the computed total.
    ''' </summary>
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
    ''' VB runs instance initializers in textual order, so this sum depends on the widths being
    ''' declared above it; moved above them, it would add zeros. With the current values it is 17 +
    ''' 13 + 80 + 8 + 8 + 10 + 4 + 10 + 8 + 8 + 1 + 19 = 186. DlugCenaPrzel, DlugProducent and
    ''' DlugJM2 are not among the terms.
    ''' </summary>
    Dim DlugRekorduDB As Integer = 17 + DlugKod + DlugNazwa + DlugCenaDet + DlugCenaZak + DlugStan + DlugVAT + DlugJM + DlugCKU + DlugPrzelicznik + DlugWysylacUrz + DlugDataZmiany
    ''' <summary>
    ''' Adds the producer and second unit widths to the base length: 186 + 25 + 8 = 219.
    ''' </summary>
    Dim DlugRekorduDBMax As Integer = DlugRekorduDB + DlugProducent + DlugJM2
    Dim WyslijUsuniete As Boolean = False
    Dim ProducentWbazie As Boolean = False
    Dim JM2Wbazie As Boolean = False

    Dim EdiObsluga As Boolean = False

    'pole z nazwa niestandardowa i ustawione je jako pole nazwy (zamienia oryginalne nazwy)
    Dim UzyjNazwyNiestandard As Boolean = False
    ''' <summary>
    ''' Stays empty while UzyjNazwyNiestandard is False, so it only matters once both are set.
    ''' </summary>
    Dim PoleNazwyNiestandard As String = ""

    'pobierz separator dziesiętny z bieżącego systemu Windows
    Dim SeparatorDziesietny As String = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator

    ''' <summary>
    ''' By the time this body runs, all field initializers above have run, including the separator
    ''' taken from the thread culture.
    ''' </summary>
    Sub New()

        ' To wywołanie jest wymagane przez projektanta.
        InitializeComponent()

    End Sub

    'Wymagane przez projektanta formularzy Windows
    Private components As System.ComponentModel.IContainer

    'UWAGA: następująca procedura jest wymagana przez projektanta formularzy Windows
    'Możesz to zmodyfikować, używając projektanta.  Nie należy modyfikować za pomocą 
    'tego edytora kodu.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are disposed only on an explicit Dispose call (disposing True), not when
        ' disposing is False.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base form is always disposed, whichever way the flag is set.
        MyBase.Dispose(disposing)
    End Sub
    ''' <summary>
    ''' Friend WithEvents lets Handles clauses bind to these controls, and assigning a new instance
    ''' moves those handlers to it.
    ''' </summary>
    Friend WithEvents LblRodzajTransm As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LblWersjaProgramu As System.Windows.Forms.Label
    Friend WithEvents LblWolnaPamiec As System.Windows.Forms.Label
    Friend WithEvents LblIleTransakcji As System.Windows.Forms.Label
    Friend WithEvents LblIleTowarow As System.Windows.Forms.Label
    Friend WithEvents LblDataSystKolektora As System.Windows.Forms.Label
    Friend WithEvents LblDataBazyDanychKolekt As System.Windows.Forms.Label
    Friend WithEvents LblNumerSeryjny As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioCom8300RS As System.Windows.Forms.RadioButton
    Friend WithEvents RadioCom8400VCom As System.Windows.Forms.RadioButton
    Friend WithEvents RadioCom8400Bt As System.Windows.Forms.RadioButton
    Friend WithEvents RadioCom8300Dok As System.Windows.Forms.RadioButton
    Friend WithEvents GroupMetodaSynch As System.Windows.Forms.GroupBox
    Friend WithEvents RadioSyncZmianyIstotneEtyk As System.Windows.Forms.RadioButton
    Friend WithEvents RadioSyncZmianyPozaStanem As System.Windows.Forms.RadioButton
    Friend WithEvents RadioSyncWszystZmiany As System.Windows.Forms.RadioButton
    Friend WithEvents ButWyslijEdi As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PanelWew As System.Windows.Forms.Panel
    Friend WithEvents ButSynchronizuj As System.Windows.Forms.Button
    Friend WithEvents ButStatus As System.Windows.Forms.Button
    Friend WithEvents ButWysun As System.Windows.Forms.Button
    Friend WithEvents ButWyslijZmiany As System.Windows.Forms.Button
    Friend WithEvents ButKasujBaze As System.Windows.Forms.Button
    Friend WithEvents ButKasujDokumenty As System.Windows.Forms.Button
    Friend WithEvents PanelWysuwany As System.Windows.Forms.Panel
    Friend WithEvents ButWyslijWszystko As System.Windows.Forms.Button
    Friend WithEvents ButWyslijAktywne As System.Windows.Forms.Button
    Friend WithEvents ButOdbierz As System.Windows.Forms.Button
    Friend WithEvents RadioTowWszyst As System.Windows.Forms.RadioButton
    Friend WithEvents RadioTowZGrup As System.Windows.Forms.RadioButton
    Friend WithEvents CheckedListaGrup As System.Windows.Forms.CheckedListBox
    Friend WithEvents PanelGora As System.Windows.Forms.Panel
    Friend WithEvents CheckKodyWazone As System.Windows.Forms.CheckBox
    Friend WithEvents CheckKodyDod As System.Windows.Forms.CheckBox
    Friend WithEvents CheckKodyKrotkie As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboMagazyn As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    ''' <summary>
    ''' A SerialPort is held as a WithEvents field, so its events can be handled on the form like
    ''' any control's.
    ''' </summary>
    Friend WithEvents SerialPortCom As System.IO.Ports.SerialPort
    Friend WithEvents PanelDolny As System.Windows.Forms.Panel
    Friend WithEvents PicturePelrimex As System.Windows.Forms.PictureBox
    Friend WithEvents PictureCipher As System.Windows.Forms.PictureBox
End Class
