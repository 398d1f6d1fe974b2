<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LblWersjaProgramu As System.Windows.Forms.Label
    Friend WithEvents LblWolnaPamiec As System.Windows.Forms.Label
    Friend WithEvents LblIleTransakcji As System.Windows.Forms.Label
    Friend WithEvents LblIleTowarow As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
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
    Friend WithEvents SerialPortCom As System.IO.Ports.SerialPort
    Friend WithEvents LblRodzajTransm As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents TimerPCM As System.Windows.Forms.Timer
    Friend WithEvents TimerUp As System.Windows.Forms.Timer
    Friend WithEvents TimerStart As System.Windows.Forms.Timer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.TimerPCM = New System.Windows.Forms.Timer(Me.components)
        Me.TimerUp = New System.Windows.Forms.Timer(Me.components)
        Me.TimerStart = New System.Windows.Forms.Timer(Me.components)
        Me.SerialPortCom = New System.IO.Ports.SerialPort(Me.components)
        Me.LblRodzajTransm = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LblWersjaProgramu = New System.Windows.Forms.Label()
        Me.LblWolnaPamiec = New System.Windows.Forms.Label()
        Me.LblIleTransakcji = New System.Windows.Forms.Label()
        Me.LblIleTowarow = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.LblDataSystKolektora = New System.Windows.Forms.Label()
        Me.LblDataBazyDanychKolekt = New System.Windows.Forms.Label()
        Me.LblNumerSeryjny = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 20)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(345, 16)
        Me.ProgressBar1.TabIndex = 1
        '
        'TimerPCM
        '
        Me.TimerPCM.Enabled = True
        Me.TimerPCM.Interval = 5000
        '
        'TimerStart
        '
        Me.TimerStart.Interval = 500
        '
        'SerialPortCom
        '
        Me.SerialPortCom.BaudRate = 115200
        Me.SerialPortCom.PortName = "COM5"
        Me.SerialPortCom.RtsEnable = True
        '
        'LblRodzajTransm
        '
        Me.LblRodzajTransm.AutoSize = True
        Me.LblRodzajTransm.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LblRodzajTransm.Location = New System.Drawing.Point(12, 5)
        Me.LblRodzajTransm.Name = "LblRodzajTransm"
        Me.LblRodzajTransm.Size = New System.Drawing.Size(95, 13)
        Me.LblRodzajTransm.TabIndex = 10
        Me.LblRodzajTransm.Text = "Wysyłanie danych"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.LblWersjaProgramu)
        Me.GroupBox1.Controls.Add(Me.LblWolnaPamiec)
        Me.GroupBox1.Controls.Add(Me.LblIleTransakcji)
        Me.GroupBox1.Controls.Add(Me.LblIleTowarow)
        Me.GroupBox1.Controls.Add(Me.PictureBox1)
        Me.GroupBox1.Controls.Add(Me.LblDataSystKolektora)
        Me.GroupBox1.Controls.Add(Me.LblDataBazyDanychKolekt)
        Me.GroupBox1.Controls.Add(Me.LblNumerSeryjny)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 45)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(342, 166)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Podłączony kolektor"
        '
        'LblWersjaProgramu
        '
        Me.LblWersjaProgramu.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LblWersjaProgramu.Location = New System.Drawing.Point(122, 40)
        Me.LblWersjaProgramu.Name = "LblWersjaProgramu"
        Me.LblWersjaProgramu.Size = New System.Drawing.Size(105, 20)
        Me.LblWersjaProgramu.TabIndex = 1
        Me.LblWersjaProgramu.Text = "---"
        '
        'LblWolnaPamiec
        '
        Me.LblWolnaPamiec.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LblWolnaPamiec.Location = New System.Drawing.Point(122, 100)
        Me.LblWolnaPamiec.Name = "LblWolnaPamiec"
        Me.LblWolnaPamiec.Size = New System.Drawing.Size(105, 20)
        Me.LblWolnaPamiec.TabIndex = 1
        Me.LblWolnaPamiec.Text = "---"
        '
        'LblIleTransakcji
        '
        Me.LblIleTransakcji.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LblIleTransakcji.Location = New System.Drawing.Point(122, 140)
        Me.LblIleTransakcji.Name = "LblIleTransakcji"
        Me.LblIleTransakcji.Size = New System.Drawing.Size(105, 20)
        Me.LblIleTransakcji.TabIndex = 1
        Me.LblIleTransakcji.Text = "---"
        '
        'LblIleTowarow
        '
        Me.LblIleTowarow.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LblIleTowarow.Location = New System.Drawing.Point(122, 120)
        Me.LblIleTowarow.Name = "LblIleTowarow"
        Me.LblIleTowarow.Size = New System.Drawing.Size(105, 20)
        Me.LblIleTowarow.TabIndex = 1
        Me.LblIleTowarow.Text = "---"
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(268, 130)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(66, 28)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'LblDataSystKolektora
        '
        Me.LblDataSystKolektora.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LblDataSystKolektora.Location = New System.Drawing.Point(122, 80)
        Me.LblDataSystKolektora.Name = "LblDataSystKolektora"
        Me.LblDataSystKolektora.Size = New System.Drawing.Size(105, 20)
        Me.LblDataSystKolektora.TabIndex = 1
        Me.LblDataSystKolektora.Text = "---"
        '
        'LblDataBazyDanychKolekt
        '
        Me.LblDataBazyDanychKolekt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LblDataBazyDanychKolekt.Location = New System.Drawing.Point(122, 60)
        Me.LblDataBazyDanychKolekt.Name = "LblDataBazyDanychKolekt"
        Me.LblDataBazyDanychKolekt.Size = New System.Drawing.Size(105, 20)
        Me.LblDataBazyDanychKolekt.TabIndex = 1
        Me.LblDataBazyDanychKolekt.Text = "---"
        '
        'LblNumerSeryjny
        '
        Me.LblNumerSeryjny.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LblNumerSeryjny.Location = New System.Drawing.Point(122, 20)
        Me.LblNumerSeryjny.Name = "LblNumerSeryjny"
        Me.LblNumerSeryjny.Size = New System.Drawing.Size(105, 20)
        Me.LblNumerSeryjny.TabIndex = 1
        Me.LblNumerSeryjny.Text = "---"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(21, 100)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(105, 20)
        Me.Label13.TabIndex = 6
        Me.Label13.Text = "Wolna pamięć:"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(21, 140)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(105, 20)
        Me.Label11.TabIndex = 6
        Me.Label11.Text = "Liczba transakcji:"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(21, 40)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(105, 20)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Wersja programu:"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(21, 120)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(105, 20)
        Me.Label8.TabIndex = 6
        Me.Label8.Text = "Liczba towarów:"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(21, 80)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(105, 20)
        Me.Label15.TabIndex = 6
        Me.Label15.Text = "Data systemowa:"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(21, 60)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(105, 20)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "Data bazy danych:"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(21, 20)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(105, 20)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "Numer seryjny:"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(369, 223)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.LblRodzajTransm)
        Me.Controls.Add(Me.ProgressBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Opacity = 0.0R
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Transmisja bazy towarów"
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
