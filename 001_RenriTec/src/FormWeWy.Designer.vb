Partial Class FormWeWy
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormWeWy))
        Me.RadioTowWszyst = New System.Windows.Forms.RadioButton()
        Me.RadioTowZGrup = New System.Windows.Forms.RadioButton()
        Me.CheckedListaGrup = New System.Windows.Forms.CheckedListBox()
        Me.PanelGora = New System.Windows.Forms.Panel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RadioCom8300RS = New System.Windows.Forms.RadioButton()
        Me.RadioCom8400VCom = New System.Windows.Forms.RadioButton()
        Me.RadioCom8400Bt = New System.Windows.Forms.RadioButton()
        Me.RadioCom8300Dok = New System.Windows.Forms.RadioButton()
        Me.GroupMetodaSynch = New System.Windows.Forms.GroupBox()
        Me.RadioSyncZmianyIstotneEtyk = New System.Windows.Forms.RadioButton()
        Me.RadioSyncZmianyPozaStanem = New System.Windows.Forms.RadioButton()
        Me.RadioSyncWszystZmiany = New System.Windows.Forms.RadioButton()
        Me.ButSynchronizuj = New System.Windows.Forms.Button()
        Me.ButWyslijEdi = New System.Windows.Forms.Button()
        Me.CheckKodyWazone = New System.Windows.Forms.CheckBox()
        Me.ButOdbierz = New System.Windows.Forms.Button()
        Me.CheckKodyDod = New System.Windows.Forms.CheckBox()
        Me.CheckKodyKrotkie = New System.Windows.Forms.CheckBox()
        Me.ComboMagazyn = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ButStatus = New System.Windows.Forms.Button()
        Me.PanelDolny = New System.Windows.Forms.Panel()
        Me.LblRodzajTransm = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PicturePelrimex = New System.Windows.Forms.PictureBox()
        Me.PictureCipher = New System.Windows.Forms.PictureBox()
        Me.LblWersjaProgramu = New System.Windows.Forms.Label()
        Me.LblWolnaPamiec = New System.Windows.Forms.Label()
        Me.LblIleTransakcji = New System.Windows.Forms.Label()
        Me.LblIleTowarow = New System.Windows.Forms.Label()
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
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.SerialPortCom = New System.IO.Ports.SerialPort(Me.components)
        Me.PanelWew = New System.Windows.Forms.Panel()
        Me.ButWysun = New System.Windows.Forms.Button()
        Me.ButWyslijZmiany = New System.Windows.Forms.Button()
        Me.ButWyslijWszystko = New System.Windows.Forms.Button()
        Me.ButKasujBaze = New System.Windows.Forms.Button()
        Me.ButWyslijAktywne = New System.Windows.Forms.Button()
        Me.ButKasujDokumenty = New System.Windows.Forms.Button()
        Me.PanelWysuwany = New System.Windows.Forms.Panel()
        Me.PanelGora.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupMetodaSynch.SuspendLayout()
        Me.PanelDolny.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PicturePelrimex, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureCipher, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelWew.SuspendLayout()
        Me.PanelWysuwany.SuspendLayout()
        Me.SuspendLayout()
        '
        'RadioTowWszyst
        '
        Me.RadioTowWszyst.AutoSize = True
        Me.RadioTowWszyst.Checked = True
        Me.RadioTowWszyst.Location = New System.Drawing.Point(103, 216)
        Me.RadioTowWszyst.Name = "RadioTowWszyst"
        Me.RadioTowWszyst.Size = New System.Drawing.Size(108, 17)
        Me.RadioTowWszyst.TabIndex = 10
        Me.RadioTowWszyst.TabStop = True
        Me.RadioTowWszyst.Text = "z wszystkich grup"
        Me.RadioTowWszyst.UseVisualStyleBackColor = True
        '
        'RadioTowZGrup
        '
        Me.RadioTowZGrup.AutoSize = True
        Me.RadioTowZGrup.Location = New System.Drawing.Point(103, 234)
        Me.RadioTowZGrup.Name = "RadioTowZGrup"
        Me.RadioTowZGrup.Size = New System.Drawing.Size(108, 17)
        Me.RadioTowZGrup.TabIndex = 11
        Me.RadioTowZGrup.Text = "z wybranych grup"
        Me.RadioTowZGrup.UseVisualStyleBackColor = True
        '
        'CheckedListaGrup
        '
        Me.CheckedListaGrup.CheckOnClick = True
        Me.CheckedListaGrup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckedListaGrup.FormattingEnabled = True
        Me.CheckedListaGrup.HorizontalScrollbar = True
        Me.CheckedListaGrup.Location = New System.Drawing.Point(8, 269)
        Me.CheckedListaGrup.MultiColumn = True
        Me.CheckedListaGrup.Name = "CheckedListaGrup"
        Me.CheckedListaGrup.Size = New System.Drawing.Size(368, 148)
        Me.CheckedListaGrup.TabIndex = 1
        '
        'PanelGora
        '
        Me.PanelGora.Controls.Add(Me.GroupBox2)
        Me.PanelGora.Controls.Add(Me.GroupMetodaSynch)
        Me.PanelGora.Controls.Add(Me.ButSynchronizuj)
        Me.PanelGora.Controls.Add(Me.ButWyslijEdi)
        Me.PanelGora.Controls.Add(Me.CheckKodyWazone)
        Me.PanelGora.Controls.Add(Me.ButOdbierz)
        Me.PanelGora.Controls.Add(Me.CheckKodyDod)
        Me.PanelGora.Controls.Add(Me.CheckKodyKrotkie)
        Me.PanelGora.Controls.Add(Me.RadioTowZGrup)
        Me.PanelGora.Controls.Add(Me.RadioTowWszyst)
        Me.PanelGora.Controls.Add(Me.ComboMagazyn)
        Me.PanelGora.Controls.Add(Me.Label1)
        Me.PanelGora.Controls.Add(Me.Label3)
        Me.PanelGora.Controls.Add(Me.Label2)
        Me.PanelGora.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelGora.Location = New System.Drawing.Point(8, 8)
        Me.PanelGora.Name = "PanelGora"
        Me.PanelGora.Size = New System.Drawing.Size(368, 261)
        Me.PanelGora.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RadioCom8300RS)
        Me.GroupBox2.Controls.Add(Me.RadioCom8400VCom)
        Me.GroupBox2.Controls.Add(Me.RadioCom8400Bt)
        Me.GroupBox2.Controls.Add(Me.RadioCom8300Dok)
        Me.GroupBox2.Location = New System.Drawing.Point(3, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(146, 100)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Wybór połączenia"
        '
        'RadioCom8300RS
        '
        Me.RadioCom8300RS.AutoSize = True
        Me.RadioCom8300RS.Location = New System.Drawing.Point(15, 18)
        Me.RadioCom8300RS.Name = "RadioCom8300RS"
        Me.RadioCom8300RS.Size = New System.Drawing.Size(112, 17)
        Me.RadioCom8300RS.TabIndex = 0
        Me.RadioCom8300RS.Text = "CPT-8300 RS-232"
        Me.RadioCom8300RS.UseVisualStyleBackColor = True
        '
        'RadioCom8400VCom
        '
        Me.RadioCom8400VCom.AutoSize = True
        Me.RadioCom8400VCom.Checked = True
        Me.RadioCom8400VCom.Location = New System.Drawing.Point(15, 78)
        Me.RadioCom8400VCom.Name = "RadioCom8400VCom"
        Me.RadioCom8400VCom.Size = New System.Drawing.Size(107, 17)
        Me.RadioCom8400VCom.TabIndex = 3
        Me.RadioCom8400VCom.TabStop = True
        Me.RadioCom8400VCom.Text = "CPT-8400 VCOM"
        Me.RadioCom8400VCom.UseVisualStyleBackColor = True
        '
        'RadioCom8400Bt
        '
        Me.RadioCom8400Bt.AutoSize = True
        Me.RadioCom8400Bt.Location = New System.Drawing.Point(15, 58)
        Me.RadioCom8400Bt.Name = "RadioCom8400Bt"
        Me.RadioCom8400Bt.Size = New System.Drawing.Size(121, 17)
        Me.RadioCom8400Bt.TabIndex = 2
        Me.RadioCom8400Bt.Text = "CPT-8400 Bluetooth"
        Me.RadioCom8400Bt.UseVisualStyleBackColor = True
        '
        'RadioCom8300Dok
        '
        Me.RadioCom8300Dok.AutoSize = True
        Me.RadioCom8300Dok.Location = New System.Drawing.Point(15, 38)
        Me.RadioCom8300Dok.Name = "RadioCom8300Dok"
        Me.RadioCom8300Dok.Size = New System.Drawing.Size(113, 17)
        Me.RadioCom8300Dok.TabIndex = 1
        Me.RadioCom8300Dok.Text = "CPT-8300 DOK-IR"
        Me.RadioCom8300Dok.UseVisualStyleBackColor = True
        '
        'GroupMetodaSynch
        '
        Me.GroupMetodaSynch.Controls.Add(Me.RadioSyncZmianyIstotneEtyk)
        Me.GroupMetodaSynch.Controls.Add(Me.RadioSyncZmianyPozaStanem)
        Me.GroupMetodaSynch.Controls.Add(Me.RadioSyncWszystZmiany)
        Me.GroupMetodaSynch.Location = New System.Drawing.Point(3, 104)
        Me.GroupMetodaSynch.Name = "GroupMetodaSynch"
        Me.GroupMetodaSynch.Size = New System.Drawing.Size(240, 82)
        Me.GroupMetodaSynch.TabIndex = 1
        Me.GroupMetodaSynch.TabStop = False
        Me.GroupMetodaSynch.Text = "Metoda synchronizacji (wysyłania zmian)"
        '
        'RadioSyncZmianyIstotneEtyk
        '
        Me.RadioSyncZmianyIstotneEtyk.AutoSize = True
        Me.RadioSyncZmianyIstotneEtyk.Checked = True
        Me.RadioSyncZmianyIstotneEtyk.Location = New System.Drawing.Point(15, 58)
        Me.RadioSyncZmianyIstotneEtyk.Name = "RadioSyncZmianyIstotneEtyk"
        Me.RadioSyncZmianyIstotneEtyk.Size = New System.Drawing.Size(190, 17)
        Me.RadioSyncZmianyIstotneEtyk.TabIndex = 2
        Me.RadioSyncZmianyIstotneEtyk.TabStop = True
        Me.RadioSyncZmianyIstotneEtyk.Text = "zmiany istotne dla wydruku etykiety"
        Me.RadioSyncZmianyIstotneEtyk.UseVisualStyleBackColor = True
        '
        'RadioSyncZmianyPozaStanem
        '
        Me.RadioSyncZmianyPozaStanem.AutoSize = True
        Me.RadioSyncZmianyPozaStanem.Location = New System.Drawing.Point(15, 38)
        Me.RadioSyncZmianyPozaStanem.Name = "RadioSyncZmianyPozaStanem"
        Me.RadioSyncZmianyPozaStanem.Size = New System.Drawing.Size(219, 17)
        Me.RadioSyncZmianyPozaStanem.TabIndex = 1
        Me.RadioSyncZmianyPozaStanem.Text = "wszystkie zmiany poza stanem magazynu"
        Me.RadioSyncZmianyPozaStanem.UseVisualStyleBackColor = True
        '
        'RadioSyncWszystZmiany
        '
        Me.RadioSyncWszystZmiany.AutoSize = True
        Me.RadioSyncWszystZmiany.Location = New System.Drawing.Point(15, 18)
        Me.RadioSyncWszystZmiany.Name = "RadioSyncWszystZmiany"
        Me.RadioSyncWszystZmiany.Size = New System.Drawing.Size(105, 17)
        Me.RadioSyncWszystZmiany.TabIndex = 0
        Me.RadioSyncWszystZmiany.Text = "wszystkie zmiany"
        Me.RadioSyncWszystZmiany.UseVisualStyleBackColor = True
        '
        'ButSynchronizuj
        '
        Me.ButSynchronizuj.BackColor = System.Drawing.Color.Silver
        Me.ButSynchronizuj.Image = CType(resources.GetObject("ButSynchronizuj.Image"), System.Drawing.Image)
        Me.ButSynchronizuj.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ButSynchronizuj.Location = New System.Drawing.Point(162, 16)
        Me.ButSynchronizuj.Name = "ButSynchronizuj"
        Me.ButSynchronizuj.Size = New System.Drawing.Size(80, 80)
        Me.ButSynchronizuj.TabIndex = 2
        Me.ButSynchronizuj.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButSynchronizuj.UseVisualStyleBackColor = False
        '
        'ButWyslijEdi
        '
        Me.ButWyslijEdi.BackColor = System.Drawing.Color.Silver
        Me.ButWyslijEdi.Image = My.Resources.Resources.Wyslij_pliki_EDI
        Me.ButWyslijEdi.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ButWyslijEdi.Location = New System.Drawing.Point(254, 107)
        Me.ButWyslijEdi.Name = "ButWyslijEdi"
        Me.ButWyslijEdi.Size = New System.Drawing.Size(80, 80)
        Me.ButWyslijEdi.TabIndex = 4
        Me.ButWyslijEdi.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButWyslijEdi.UseVisualStyleBackColor = False
        '
        'CheckKodyWazone
        '
        Me.CheckKodyWazone.AutoSize = True
        Me.CheckKodyWazone.Location = New System.Drawing.Point(244, 193)
        Me.CheckKodyWazone.Name = "CheckKodyWazone"
        Me.CheckKodyWazone.Size = New System.Drawing.Size(63, 17)
        Me.CheckKodyWazone.TabIndex = 8
        Me.CheckKodyWazone.Text = "ważone"
        Me.CheckKodyWazone.UseVisualStyleBackColor = True
        '
        'ButOdbierz
        '
        Me.ButOdbierz.BackColor = System.Drawing.Color.Silver
        Me.ButOdbierz.Image = CType(resources.GetObject("ButOdbierz.Image"), System.Drawing.Image)
        Me.ButOdbierz.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ButOdbierz.Location = New System.Drawing.Point(254, 16)
        Me.ButOdbierz.Name = "ButOdbierz"
        Me.ButOdbierz.Size = New System.Drawing.Size(80, 80)
        Me.ButOdbierz.TabIndex = 3
        Me.ButOdbierz.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButOdbierz.UseVisualStyleBackColor = False
        '
        'CheckKodyDod
        '
        Me.CheckKodyDod.AutoSize = True
        Me.CheckKodyDod.Location = New System.Drawing.Point(157, 193)
        Me.CheckKodyDod.Name = "CheckKodyDod"
        Me.CheckKodyDod.Size = New System.Drawing.Size(79, 17)
        Me.CheckKodyDod.TabIndex = 7
        Me.CheckKodyDod.Text = "dodatkowe"
        Me.CheckKodyDod.UseVisualStyleBackColor = True
        '
        'CheckKodyKrotkie
        '
        Me.CheckKodyKrotkie.AutoSize = True
        Me.CheckKodyKrotkie.Location = New System.Drawing.Point(91, 193)
        Me.CheckKodyKrotkie.Name = "CheckKodyKrotkie"
        Me.CheckKodyKrotkie.Size = New System.Drawing.Size(58, 17)
        Me.CheckKodyKrotkie.TabIndex = 6
        Me.CheckKodyKrotkie.Text = "krótkie"
        Me.CheckKodyKrotkie.UseVisualStyleBackColor = True
        '
        'ComboMagazyn
        '
        Me.ComboMagazyn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboMagazyn.Location = New System.Drawing.Point(229, 230)
        Me.ComboMagazyn.Name = "ComboMagazyn"
        Me.ComboMagazyn.Size = New System.Drawing.Size(123, 21)
        Me.ComboMagazyn.TabIndex = 13
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 227)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Wysyłaj towary:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(226, 213)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 16)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Magazyn:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 195)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Wysyłaj kody:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButStatus
        '
        Me.ButStatus.BackColor = System.Drawing.Color.Silver
        Me.ButStatus.Image = CType(resources.GetObject("ButStatus.Image"), System.Drawing.Image)
        Me.ButStatus.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ButStatus.Location = New System.Drawing.Point(25, 93)
        Me.ButStatus.Name = "ButStatus"
        Me.ButStatus.Size = New System.Drawing.Size(80, 80)
        Me.ButStatus.TabIndex = 4
        Me.ButStatus.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButStatus.UseVisualStyleBackColor = False
        '
        'PanelDolny
        '
        Me.PanelDolny.Controls.Add(Me.LblRodzajTransm)
        Me.PanelDolny.Controls.Add(Me.GroupBox1)
        Me.PanelDolny.Controls.Add(Me.ProgressBar1)
        Me.PanelDolny.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelDolny.Location = New System.Drawing.Point(8, 417)
        Me.PanelDolny.Name = "PanelDolny"
        Me.PanelDolny.Size = New System.Drawing.Size(368, 217)
        Me.PanelDolny.TabIndex = 2
        '
        'LblRodzajTransm
        '
        Me.LblRodzajTransm.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblRodzajTransm.AutoSize = True
        Me.LblRodzajTransm.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LblRodzajTransm.Location = New System.Drawing.Point(9, 1)
        Me.LblRodzajTransm.Name = "LblRodzajTransm"
        Me.LblRodzajTransm.Size = New System.Drawing.Size(96, 13)
        Me.LblRodzajTransm.TabIndex = 0
        Me.LblRodzajTransm.Text = "Odbieranie danych"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.PicturePelrimex)
        Me.GroupBox1.Controls.Add(Me.PictureCipher)
        Me.GroupBox1.Controls.Add(Me.LblWersjaProgramu)
        Me.GroupBox1.Controls.Add(Me.LblWolnaPamiec)
        Me.GroupBox1.Controls.Add(Me.LblIleTransakcji)
        Me.GroupBox1.Controls.Add(Me.LblIleTowarow)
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
        Me.GroupBox1.Location = New System.Drawing.Point(8, 41)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(352, 166)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Podłączony kolektor"
        '
        'PicturePelrimex
        '
        Me.PicturePelrimex.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PicturePelrimex.Image = CType(resources.GetObject("PicturePelrimex.Image"), System.Drawing.Image)
        Me.PicturePelrimex.Location = New System.Drawing.Point(226, 118)
        Me.PicturePelrimex.Name = "PicturePelrimex"
        Me.PicturePelrimex.Size = New System.Drawing.Size(122, 42)
        Me.PicturePelrimex.TabIndex = 8
        Me.PicturePelrimex.TabStop = False
        '
        'PictureCipher
        '
        Me.PictureCipher.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureCipher.Image = CType(resources.GetObject("PictureCipher.Image"), System.Drawing.Image)
        Me.PictureCipher.Location = New System.Drawing.Point(280, 12)
        Me.PictureCipher.Name = "PictureCipher"
        Me.PictureCipher.Size = New System.Drawing.Size(66, 28)
        Me.PictureCipher.TabIndex = 7
        Me.PictureCipher.TabStop = False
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
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 17)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(352, 16)
        Me.ProgressBar1.TabIndex = 1
        '
        'SerialPortCom
        '
        Me.SerialPortCom.BaudRate = 115200
        Me.SerialPortCom.PortName = "COM5"
        Me.SerialPortCom.RtsEnable = True
        '
        'PanelWew
        '
        Me.PanelWew.BackColor = System.Drawing.Color.White
        Me.PanelWew.Controls.Add(Me.ButWysun)
        Me.PanelWew.Controls.Add(Me.ButWyslijZmiany)
        Me.PanelWew.Controls.Add(Me.ButWyslijWszystko)
        Me.PanelWew.Controls.Add(Me.ButKasujBaze)
        Me.PanelWew.Controls.Add(Me.ButStatus)
        Me.PanelWew.Controls.Add(Me.ButWyslijAktywne)
        Me.PanelWew.Controls.Add(Me.ButKasujDokumenty)
        Me.PanelWew.Location = New System.Drawing.Point(3, 3)
        Me.PanelWew.Name = "PanelWew"
        Me.PanelWew.Size = New System.Drawing.Size(283, 180)
        Me.PanelWew.TabIndex = 0
        '
        'ButWysun
        '
        Me.ButWysun.Location = New System.Drawing.Point(5, 70)
        Me.ButWysun.Name = "ButWysun"
        Me.ButWysun.Size = New System.Drawing.Size(15, 29)
        Me.ButWysun.TabIndex = 0
        Me.ButWysun.Text = "<"
        Me.ButWysun.UseVisualStyleBackColor = True
        '
        'ButWyslijZmiany
        '
        Me.ButWyslijZmiany.BackColor = System.Drawing.Color.Silver
        Me.ButWyslijZmiany.Image = CType(resources.GetObject("ButWyslijZmiany.Image"), System.Drawing.Image)
        Me.ButWyslijZmiany.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ButWyslijZmiany.Location = New System.Drawing.Point(25, 7)
        Me.ButWyslijZmiany.Name = "ButWyslijZmiany"
        Me.ButWyslijZmiany.Size = New System.Drawing.Size(80, 80)
        Me.ButWyslijZmiany.TabIndex = 0
        Me.ButWyslijZmiany.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButWyslijZmiany.UseVisualStyleBackColor = False
        '
        'ButWyslijWszystko
        '
        Me.ButWyslijWszystko.BackColor = System.Drawing.Color.Silver
        Me.ButWyslijWszystko.Image = CType(resources.GetObject("ButWyslijWszystko.Image"), System.Drawing.Image)
        Me.ButWyslijWszystko.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ButWyslijWszystko.Location = New System.Drawing.Point(197, 7)
        Me.ButWyslijWszystko.Name = "ButWyslijWszystko"
        Me.ButWyslijWszystko.Size = New System.Drawing.Size(80, 80)
        Me.ButWyslijWszystko.TabIndex = 2
        Me.ButWyslijWszystko.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButWyslijWszystko.UseVisualStyleBackColor = False
        '
        'ButKasujBaze
        '
        Me.ButKasujBaze.BackColor = System.Drawing.Color.Silver
        Me.ButKasujBaze.Image = CType(resources.GetObject("ButKasujBaze.Image"), System.Drawing.Image)
        Me.ButKasujBaze.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ButKasujBaze.Location = New System.Drawing.Point(111, 93)
        Me.ButKasujBaze.Name = "ButKasujBaze"
        Me.ButKasujBaze.Size = New System.Drawing.Size(80, 80)
        Me.ButKasujBaze.TabIndex = 5
        Me.ButKasujBaze.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButKasujBaze.UseVisualStyleBackColor = False
        '
        'ButWyslijAktywne
        '
        Me.ButWyslijAktywne.BackColor = System.Drawing.Color.Silver
        Me.ButWyslijAktywne.Image = CType(resources.GetObject("ButWyslijAktywne.Image"), System.Drawing.Image)
        Me.ButWyslijAktywne.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ButWyslijAktywne.Location = New System.Drawing.Point(111, 7)
        Me.ButWyslijAktywne.Name = "ButWyslijAktywne"
        Me.ButWyslijAktywne.Size = New System.Drawing.Size(80, 80)
        Me.ButWyslijAktywne.TabIndex = 1
        Me.ButWyslijAktywne.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButWyslijAktywne.UseVisualStyleBackColor = False
        '
        'ButKasujDokumenty
        '
        Me.ButKasujDokumenty.BackColor = System.Drawing.Color.Silver
        Me.ButKasujDokumenty.Image = CType(resources.GetObject("ButKasujDokumenty.Image"), System.Drawing.Image)
        Me.ButKasujDokumenty.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ButKasujDokumenty.Location = New System.Drawing.Point(197, 93)
        Me.ButKasujDokumenty.Name = "ButKasujDokumenty"
        Me.ButKasujDokumenty.Size = New System.Drawing.Size(80, 80)
        Me.ButKasujDokumenty.TabIndex = 6
        Me.ButKasujDokumenty.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButKasujDokumenty.UseVisualStyleBackColor = False
        '
        'PanelWysuwany
        '
        Me.PanelWysuwany.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelWysuwany.BackColor = System.Drawing.Color.Silver
        Me.PanelWysuwany.Controls.Add(Me.PanelWew)
        Me.PanelWysuwany.Location = New System.Drawing.Point(360, 15)
        Me.PanelWysuwany.Name = "PanelWysuwany"
        Me.PanelWysuwany.Padding = New System.Windows.Forms.Padding(3)
        Me.PanelWysuwany.Size = New System.Drawing.Size(289, 186)
        Me.PanelWysuwany.TabIndex = 0
        '
        'FormWeWy
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(384, 642)
        Me.Controls.Add(Me.PanelWysuwany)
        Me.Controls.Add(Me.CheckedListaGrup)
        Me.Controls.Add(Me.PanelGora)
        Me.Controls.Add(Me.PanelDolny)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(400, 600)
        Me.Name = "FormWeWy"
        Me.Padding = New System.Windows.Forms.Padding(8)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Komunikacja z kolektorem"
        Me.PanelGora.ResumeLayout(False)
        Me.PanelGora.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupMetodaSynch.ResumeLayout(False)
        Me.GroupMetodaSynch.PerformLayout()
        Me.PanelDolny.ResumeLayout(False)
        Me.PanelDolny.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.PicturePelrimex, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureCipher, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelWew.ResumeLayout(False)
        Me.PanelWysuwany.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
