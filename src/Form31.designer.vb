Partial Class Form31
    Inherits JK_Bibliotekax_4.Form_Pusta

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form31))
        Me.TreeView_Grupy = New System.Windows.Forms.TreeView()
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        Me.ComboBox_JM = New System.Windows.Forms.ComboBox()
        Me.ComboBox_StawkaVAT = New System.Windows.Forms.ComboBox()
        Me.ComboBox_KNT_Dostawca = New System.Windows.Forms.ComboBox()
        Me.ComboBox_GTU = New System.Windows.Forms.ComboBox()
        Me.Button_Odswiez = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button_Towary_FiltrujKasuj = New System.Windows.Forms.Button()
        Me.Button_Towary_Filtruj = New System.Windows.Forms.Button()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.DGV_Towary = New System.Windows.Forms.DataGridView()
        Me.PrzeliczCene = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.JK_CheckBox13 = New JK_Bibliotekax_4.JK_CheckBox()
        Me.UstawJM = New JK_Bibliotekax_4.JK_CheckBox()
        Me.UstawVAT = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Ustaw_GrTow = New JK_Bibliotekax_4.JK_CheckBox()
        Me.UstawGTU = New JK_Bibliotekax_4.JK_CheckBox()
        Me.UstawDostawce = New JK_Bibliotekax_4.JK_CheckBox()
        Me.UstawMPP = New JK_Bibliotekax_4.JK_CheckBox()
        Me.FormatCalkowity = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Generuj_EAN = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Kopiuj_EAN_NrKatalogowy = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Kopiuj_EAN_KDostawcy = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Kopiuj_EAN_Kod = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Kopiuj_Kod_NrKatalogowy = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ComboBox_Towar_Uslug = New System.Windows.Forms.ComboBox()
        Me.TowraUsluga = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Kopiuj_Kod_KDostawcy = New JK_Bibliotekax_4.JK_CheckBox()
        Me.CheckBox_EditOnGrid = New System.Windows.Forms.CheckBox()
        Me.Button_Wczytaj = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboBox_TypPliku = New System.Windows.Forms.ComboBox()
        Me.Button_WykonajDzialania = New System.Windows.Forms.Button()
        Me.Button_Clear_Dzialania = New System.Windows.Forms.Button()
        Me.Button_KNF_Kompresja_Zdjec = New System.Windows.Forms.Button()
        Me.JK_CheckBox_Pomijaj_W_Optimie = New JK_Bibliotekax_4.JK_CheckBox()
        CType(Me.DGV_Towary, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.Location = New System.Drawing.Point(26, 26)
        '
        'TreeView_Grupy
        '
        Me.TreeView_Grupy.BackColor = System.Drawing.Color.White
        Me.TreeView_Grupy.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeView_Grupy.HideSelection = False
        Me.TreeView_Grupy.Location = New System.Drawing.Point(43, 594)
        Me.TreeView_Grupy.Name = "TreeView_Grupy"
        Me.TreeView_Grupy.Size = New System.Drawing.Size(291, 301)
        Me.TreeView_Grupy.TabIndex = 111
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zapisz.BackgroundImage = CType(resources.GetObject("Button_Zapisz.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zapisz.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zapisz.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Zapisz.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Zapisz.Image = CType(resources.GetObject("Button_Zapisz.Image"), System.Drawing.Image)
        Me.Button_Zapisz.Location = New System.Drawing.Point(1157, 646)
        Me.Button_Zapisz.Name = "Button_Zapisz"
        Me.Button_Zapisz.Size = New System.Drawing.Size(156, 42)
        Me.Button_Zapisz.TabIndex = 113
        Me.Button_Zapisz.Text = "Generuj towary"
        Me.Button_Zapisz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zapisz.UseVisualStyleBackColor = True
        '
        'ComboBox_JM
        '
        Me.ComboBox_JM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_JM.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_JM.FormattingEnabled = True
        Me.ComboBox_JM.Location = New System.Drawing.Point(43, 393)
        Me.ComboBox_JM.Name = "ComboBox_JM"
        Me.ComboBox_JM.Size = New System.Drawing.Size(291, 21)
        Me.ComboBox_JM.TabIndex = 117
        '
        'ComboBox_StawkaVAT
        '
        Me.ComboBox_StawkaVAT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_StawkaVAT.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_StawkaVAT.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ComboBox_StawkaVAT.FormattingEnabled = True
        Me.ComboBox_StawkaVAT.Location = New System.Drawing.Point(43, 333)
        Me.ComboBox_StawkaVAT.Name = "ComboBox_StawkaVAT"
        Me.ComboBox_StawkaVAT.Size = New System.Drawing.Size(123, 24)
        Me.ComboBox_StawkaVAT.TabIndex = 127
        '
        'ComboBox_KNT_Dostawca
        '
        Me.ComboBox_KNT_Dostawca.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ComboBox_KNT_Dostawca.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ComboBox_KNT_Dostawca.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_KNT_Dostawca.FormattingEnabled = True
        Me.ComboBox_KNT_Dostawca.Location = New System.Drawing.Point(43, 537)
        Me.ComboBox_KNT_Dostawca.MaxDropDownItems = 25
        Me.ComboBox_KNT_Dostawca.Name = "ComboBox_KNT_Dostawca"
        Me.ComboBox_KNT_Dostawca.Size = New System.Drawing.Size(291, 21)
        Me.ComboBox_KNT_Dostawca.TabIndex = 129
        '
        'ComboBox_GTU
        '
        Me.ComboBox_GTU.AutoCompleteCustomSource.AddRange(New String() {"", "GTU_01", "GTU_02", "GTU_03", "GTU_04", "GTU_05", "GTU_06", "GTU_07", "GTU_08", "GTU_09", "GTU_10", "GTU_11", "GTU_12", "GTU_13", "SW", "EE", "TP", "TT_WNT", "TT_D", "MR_T", "MR_UZ", "I_42", "I_63 ", "B_SPV", "B_SPV_DOSTAWA", "B_MPV_PROWIZJA", "MPP", "IMP", "ZakupVAT_Marza"})
        Me.ComboBox_GTU.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ComboBox_GTU.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ComboBox_GTU.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_GTU.FormattingEnabled = True
        Me.ComboBox_GTU.Items.AddRange(New Object() {"", "GTU_01", "GTU_02", "GTU_03", "GTU_04", "GTU_05", "GTU_06", "GTU_07", "GTU_08", "GTU_09", "GTU_10", "GTU_11", "GTU_12", "GTU_13", "SW", "EE", "TP", "TT_WNT", "TT_D", "MR_T", "MR_UZ", "I_42", "I_63 ", "B_SPV", "B_SPV_DOSTAWA", "B_MPV_PROWIZJA", "MPP", "IMP", "ZakupVAT_Marza"})
        Me.ComboBox_GTU.Location = New System.Drawing.Point(43, 480)
        Me.ComboBox_GTU.MaxDropDownItems = 25
        Me.ComboBox_GTU.Name = "ComboBox_GTU"
        Me.ComboBox_GTU.Size = New System.Drawing.Size(291, 21)
        Me.ComboBox_GTU.TabIndex = 132
        '
        'Button_Odswiez
        '
        Me.Button_Odswiez.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_Odswiez.BackgroundImage = CType(resources.GetObject("Button_Odswiez.BackgroundImage"), System.Drawing.Image)
        Me.Button_Odswiez.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Odswiez.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Odswiez.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Odswiez.Image = CType(resources.GetObject("Button_Odswiez.Image"), System.Drawing.Image)
        Me.Button_Odswiez.Location = New System.Drawing.Point(12, 618)
        Me.Button_Odswiez.Name = "Button_Odswiez"
        Me.Button_Odswiez.Size = New System.Drawing.Size(35, 22)
        Me.Button_Odswiez.TabIndex = 128
        Me.Button_Odswiez.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(12, 89)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(171, 13)
        Me.Label1.TabIndex = 124
        Me.Label1.Text = "Lista towarów odczytanych z pliku."
        '
        'Button_Towary_FiltrujKasuj
        '
        Me.Button_Towary_FiltrujKasuj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Towary_FiltrujKasuj.BackgroundImage = CType(resources.GetObject("Button_Towary_FiltrujKasuj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Towary_FiltrujKasuj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Towary_FiltrujKasuj.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Towary_FiltrujKasuj.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Towary_FiltrujKasuj.Image = CType(resources.GetObject("Button_Towary_FiltrujKasuj.Image"), System.Drawing.Image)
        Me.Button_Towary_FiltrujKasuj.Location = New System.Drawing.Point(914, 618)
        Me.Button_Towary_FiltrujKasuj.Name = "Button_Towary_FiltrujKasuj"
        Me.Button_Towary_FiltrujKasuj.Size = New System.Drawing.Size(35, 22)
        Me.Button_Towary_FiltrujKasuj.TabIndex = 127
        Me.Button_Towary_FiltrujKasuj.UseVisualStyleBackColor = True
        '
        'Button_Towary_Filtruj
        '
        Me.Button_Towary_Filtruj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Towary_Filtruj.BackgroundImage = CType(resources.GetObject("Button_Towary_Filtruj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Towary_Filtruj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Towary_Filtruj.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Towary_Filtruj.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Towary_Filtruj.Image = CType(resources.GetObject("Button_Towary_Filtruj.Image"), System.Drawing.Image)
        Me.Button_Towary_Filtruj.Location = New System.Drawing.Point(873, 618)
        Me.Button_Towary_Filtruj.Name = "Button_Towary_Filtruj"
        Me.Button_Towary_Filtruj.Size = New System.Drawing.Size(35, 22)
        Me.Button_Towary_Filtruj.TabIndex = 126
        Me.Button_Towary_Filtruj.UseVisualStyleBackColor = True
        '
        'TextBox2
        '
        Me.TextBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox2.Location = New System.Drawing.Point(53, 620)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(814, 20)
        Me.TextBox2.TabIndex = 125
        '
        'DGV_Towary
        '
        Me.DGV_Towary.AllowUserToAddRows = False
        Me.DGV_Towary.AllowUserToDeleteRows = False
        Me.DGV_Towary.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV_Towary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Towary.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGV_Towary.Location = New System.Drawing.Point(12, 105)
        Me.DGV_Towary.Name = "DGV_Towary"
        Me.DGV_Towary.RowHeadersVisible = False
        Me.DGV_Towary.RowTemplate.Height = 16
        Me.DGV_Towary.Size = New System.Drawing.Size(937, 507)
        Me.DGV_Towary.TabIndex = 129
        '
        'PrzeliczCene
        '
        Me.PrzeliczCene.AutoSize = True
        Me.PrzeliczCene.BackColor = System.Drawing.Color.Transparent
        Me.PrzeliczCene.Checked = False
        Me.PrzeliczCene.EditMode = False
        Me.PrzeliczCene.Label_Text = "Przelicz cenę przez jednostkę"
        Me.PrzeliczCene.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.PrzeliczCene.Label_Text_DataPropertyName = Nothing
        Me.PrzeliczCene.Location = New System.Drawing.Point(15, 420)
        Me.PrzeliczCene.Name = "PrzeliczCene"
        Me.PrzeliczCene.Size = New System.Drawing.Size(319, 24)
        Me.PrzeliczCene.TabIndex = 157
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(952, 41)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(136, 13)
        Me.Label3.TabIndex = 143
        Me.Label3.Text = "Działania na liście towarów"
        '
        'JK_CheckBox13
        '
        Me.JK_CheckBox13.AutoSize = True
        Me.JK_CheckBox13.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox13.Checked = False
        Me.JK_CheckBox13.EditMode = False
        Me.JK_CheckBox13.Label_Text = "Kopiuj kod towaru do kodu u dostawcy"
        Me.JK_CheckBox13.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox13.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox13.Location = New System.Drawing.Point(15, 63)
        Me.JK_CheckBox13.Name = "JK_CheckBox13"
        Me.JK_CheckBox13.Size = New System.Drawing.Size(319, 24)
        Me.JK_CheckBox13.TabIndex = 156
        '
        'UstawJM
        '
        Me.UstawJM.AutoSize = True
        Me.UstawJM.BackColor = System.Drawing.Color.Transparent
        Me.UstawJM.Checked = False
        Me.UstawJM.EditMode = False
        Me.UstawJM.Label_Text = "Ustaw jednostkę miary"
        Me.UstawJM.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.UstawJM.Label_Text_DataPropertyName = Nothing
        Me.UstawJM.Location = New System.Drawing.Point(15, 363)
        Me.UstawJM.Name = "UstawJM"
        Me.UstawJM.Size = New System.Drawing.Size(319, 24)
        Me.UstawJM.TabIndex = 155
        '
        'UstawVAT
        '
        Me.UstawVAT.AutoSize = True
        Me.UstawVAT.BackColor = System.Drawing.Color.Transparent
        Me.UstawVAT.Checked = False
        Me.UstawVAT.EditMode = False
        Me.UstawVAT.Label_Text = "Ustaw stawkę VAT"
        Me.UstawVAT.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.UstawVAT.Label_Text_DataPropertyName = Nothing
        Me.UstawVAT.Location = New System.Drawing.Point(15, 303)
        Me.UstawVAT.Name = "UstawVAT"
        Me.UstawVAT.Size = New System.Drawing.Size(319, 24)
        Me.UstawVAT.TabIndex = 154
        '
        'Ustaw_GrTow
        '
        Me.Ustaw_GrTow.AutoSize = True
        Me.Ustaw_GrTow.BackColor = System.Drawing.Color.Transparent
        Me.Ustaw_GrTow.Checked = False
        Me.Ustaw_GrTow.EditMode = False
        Me.Ustaw_GrTow.Label_Text = "Ustaw grupę towarową"
        Me.Ustaw_GrTow.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.Ustaw_GrTow.Label_Text_DataPropertyName = Nothing
        Me.Ustaw_GrTow.Location = New System.Drawing.Point(15, 564)
        Me.Ustaw_GrTow.Name = "Ustaw_GrTow"
        Me.Ustaw_GrTow.Size = New System.Drawing.Size(319, 24)
        Me.Ustaw_GrTow.TabIndex = 153
        '
        'UstawGTU
        '
        Me.UstawGTU.AutoSize = True
        Me.UstawGTU.BackColor = System.Drawing.Color.Transparent
        Me.UstawGTU.Checked = False
        Me.UstawGTU.EditMode = False
        Me.UstawGTU.Label_Text = "Ustaw GTU"
        Me.UstawGTU.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.UstawGTU.Label_Text_DataPropertyName = Nothing
        Me.UstawGTU.Location = New System.Drawing.Point(15, 450)
        Me.UstawGTU.Name = "UstawGTU"
        Me.UstawGTU.Size = New System.Drawing.Size(319, 24)
        Me.UstawGTU.TabIndex = 152
        '
        'UstawDostawce
        '
        Me.UstawDostawce.AutoSize = True
        Me.UstawDostawce.BackColor = System.Drawing.Color.Transparent
        Me.UstawDostawce.Checked = False
        Me.UstawDostawce.EditMode = False
        Me.UstawDostawce.Label_Text = "Ustaw dostawcę"
        Me.UstawDostawce.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.UstawDostawce.Label_Text_DataPropertyName = Nothing
        Me.UstawDostawce.Location = New System.Drawing.Point(15, 507)
        Me.UstawDostawce.Name = "UstawDostawce"
        Me.UstawDostawce.Size = New System.Drawing.Size(319, 24)
        Me.UstawDostawce.TabIndex = 151
        '
        'UstawMPP
        '
        Me.UstawMPP.AutoSize = True
        Me.UstawMPP.BackColor = System.Drawing.Color.Transparent
        Me.UstawMPP.Checked = False
        Me.UstawMPP.EditMode = False
        Me.UstawMPP.Label_Text = "Ustaw MPP - metoda podzielonej płatności"
        Me.UstawMPP.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.UstawMPP.Label_Text_DataPropertyName = Nothing
        Me.UstawMPP.Location = New System.Drawing.Point(15, 273)
        Me.UstawMPP.Name = "UstawMPP"
        Me.UstawMPP.Size = New System.Drawing.Size(319, 24)
        Me.UstawMPP.TabIndex = 150
        '
        'FormatCalkowity
        '
        Me.FormatCalkowity.AutoSize = True
        Me.FormatCalkowity.BackColor = System.Drawing.Color.Transparent
        Me.FormatCalkowity.Checked = False
        Me.FormatCalkowity.EditMode = False
        Me.FormatCalkowity.Label_Text = "Ustaw format całkowity"
        Me.FormatCalkowity.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.FormatCalkowity.Label_Text_DataPropertyName = Nothing
        Me.FormatCalkowity.Location = New System.Drawing.Point(15, 243)
        Me.FormatCalkowity.Name = "FormatCalkowity"
        Me.FormatCalkowity.Size = New System.Drawing.Size(319, 24)
        Me.FormatCalkowity.TabIndex = 149
        '
        'Generuj_EAN
        '
        Me.Generuj_EAN.AutoSize = True
        Me.Generuj_EAN.BackColor = System.Drawing.Color.Transparent
        Me.Generuj_EAN.Checked = False
        Me.Generuj_EAN.EditMode = False
        Me.Generuj_EAN.Label_Text = "Generuj EAN"
        Me.Generuj_EAN.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.Generuj_EAN.Label_Text_DataPropertyName = Nothing
        Me.Generuj_EAN.Location = New System.Drawing.Point(15, 123)
        Me.Generuj_EAN.Name = "Generuj_EAN"
        Me.Generuj_EAN.Size = New System.Drawing.Size(319, 24)
        Me.Generuj_EAN.TabIndex = 148
        '
        'Kopiuj_EAN_NrKatalogowy
        '
        Me.Kopiuj_EAN_NrKatalogowy.AutoSize = True
        Me.Kopiuj_EAN_NrKatalogowy.BackColor = System.Drawing.Color.Transparent
        Me.Kopiuj_EAN_NrKatalogowy.Checked = False
        Me.Kopiuj_EAN_NrKatalogowy.EditMode = False
        Me.Kopiuj_EAN_NrKatalogowy.Label_Text = "Kopiuj EAN do nr.katalogowego"
        Me.Kopiuj_EAN_NrKatalogowy.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.Kopiuj_EAN_NrKatalogowy.Label_Text_DataPropertyName = Nothing
        Me.Kopiuj_EAN_NrKatalogowy.Location = New System.Drawing.Point(15, 213)
        Me.Kopiuj_EAN_NrKatalogowy.Name = "Kopiuj_EAN_NrKatalogowy"
        Me.Kopiuj_EAN_NrKatalogowy.Size = New System.Drawing.Size(319, 24)
        Me.Kopiuj_EAN_NrKatalogowy.TabIndex = 147
        '
        'Kopiuj_EAN_KDostawcy
        '
        Me.Kopiuj_EAN_KDostawcy.AutoSize = True
        Me.Kopiuj_EAN_KDostawcy.BackColor = System.Drawing.Color.Transparent
        Me.Kopiuj_EAN_KDostawcy.Checked = False
        Me.Kopiuj_EAN_KDostawcy.EditMode = False
        Me.Kopiuj_EAN_KDostawcy.Label_Text = "Kopiuj EAN do kodu u dostawcy"
        Me.Kopiuj_EAN_KDostawcy.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.Kopiuj_EAN_KDostawcy.Label_Text_DataPropertyName = Nothing
        Me.Kopiuj_EAN_KDostawcy.Location = New System.Drawing.Point(15, 183)
        Me.Kopiuj_EAN_KDostawcy.Name = "Kopiuj_EAN_KDostawcy"
        Me.Kopiuj_EAN_KDostawcy.Size = New System.Drawing.Size(319, 24)
        Me.Kopiuj_EAN_KDostawcy.TabIndex = 146
        '
        'Kopiuj_EAN_Kod
        '
        Me.Kopiuj_EAN_Kod.AutoSize = True
        Me.Kopiuj_EAN_Kod.BackColor = System.Drawing.Color.Transparent
        Me.Kopiuj_EAN_Kod.Checked = False
        Me.Kopiuj_EAN_Kod.EditMode = False
        Me.Kopiuj_EAN_Kod.Label_Text = "Kopiuj EAN do kodu towaru"
        Me.Kopiuj_EAN_Kod.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.Kopiuj_EAN_Kod.Label_Text_DataPropertyName = Nothing
        Me.Kopiuj_EAN_Kod.Location = New System.Drawing.Point(15, 153)
        Me.Kopiuj_EAN_Kod.Name = "Kopiuj_EAN_Kod"
        Me.Kopiuj_EAN_Kod.Size = New System.Drawing.Size(319, 24)
        Me.Kopiuj_EAN_Kod.TabIndex = 145
        '
        'Kopiuj_Kod_NrKatalogowy
        '
        Me.Kopiuj_Kod_NrKatalogowy.AutoSize = True
        Me.Kopiuj_Kod_NrKatalogowy.BackColor = System.Drawing.Color.Transparent
        Me.Kopiuj_Kod_NrKatalogowy.Checked = False
        Me.Kopiuj_Kod_NrKatalogowy.EditMode = False
        Me.Kopiuj_Kod_NrKatalogowy.Label_Text = "Kopiuj kod towaru do nr.katalogowego"
        Me.Kopiuj_Kod_NrKatalogowy.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.Kopiuj_Kod_NrKatalogowy.Label_Text_DataPropertyName = Nothing
        Me.Kopiuj_Kod_NrKatalogowy.Location = New System.Drawing.Point(15, 93)
        Me.Kopiuj_Kod_NrKatalogowy.Name = "Kopiuj_Kod_NrKatalogowy"
        Me.Kopiuj_Kod_NrKatalogowy.Size = New System.Drawing.Size(319, 24)
        Me.Kopiuj_Kod_NrKatalogowy.TabIndex = 144
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.AutoScroll = True
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.ComboBox_Towar_Uslug)
        Me.Panel1.Controls.Add(Me.TowraUsluga)
        Me.Panel1.Controls.Add(Me.Kopiuj_Kod_KDostawcy)
        Me.Panel1.Controls.Add(Me.PrzeliczCene)
        Me.Panel1.Controls.Add(Me.ComboBox_StawkaVAT)
        Me.Panel1.Controls.Add(Me.JK_CheckBox13)
        Me.Panel1.Controls.Add(Me.ComboBox_KNT_Dostawca)
        Me.Panel1.Controls.Add(Me.UstawJM)
        Me.Panel1.Controls.Add(Me.ComboBox_GTU)
        Me.Panel1.Controls.Add(Me.UstawVAT)
        Me.Panel1.Controls.Add(Me.ComboBox_JM)
        Me.Panel1.Controls.Add(Me.Ustaw_GrTow)
        Me.Panel1.Controls.Add(Me.TreeView_Grupy)
        Me.Panel1.Controls.Add(Me.UstawGTU)
        Me.Panel1.Controls.Add(Me.Kopiuj_Kod_NrKatalogowy)
        Me.Panel1.Controls.Add(Me.UstawDostawce)
        Me.Panel1.Controls.Add(Me.Kopiuj_EAN_Kod)
        Me.Panel1.Controls.Add(Me.UstawMPP)
        Me.Panel1.Controls.Add(Me.Kopiuj_EAN_KDostawcy)
        Me.Panel1.Controls.Add(Me.FormatCalkowity)
        Me.Panel1.Controls.Add(Me.Kopiuj_EAN_NrKatalogowy)
        Me.Panel1.Controls.Add(Me.Generuj_EAN)
        Me.Panel1.Location = New System.Drawing.Point(955, 57)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(358, 583)
        Me.Panel1.TabIndex = 142
        '
        'ComboBox_Towar_Uslug
        '
        Me.ComboBox_Towar_Uslug.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Towar_Uslug.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_Towar_Uslug.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ComboBox_Towar_Uslug.FormattingEnabled = True
        Me.ComboBox_Towar_Uslug.Location = New System.Drawing.Point(43, 33)
        Me.ComboBox_Towar_Uslug.Name = "ComboBox_Towar_Uslug"
        Me.ComboBox_Towar_Uslug.Size = New System.Drawing.Size(291, 24)
        Me.ComboBox_Towar_Uslug.TabIndex = 159
        '
        'TowraUsluga
        '
        Me.TowraUsluga.AutoSize = True
        Me.TowraUsluga.BackColor = System.Drawing.Color.Transparent
        Me.TowraUsluga.Checked = False
        Me.TowraUsluga.EditMode = False
        Me.TowraUsluga.Label_Text = "Ustaw towar / usługa"
        Me.TowraUsluga.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.TowraUsluga.Label_Text_DataPropertyName = Nothing
        Me.TowraUsluga.Location = New System.Drawing.Point(15, 3)
        Me.TowraUsluga.Name = "TowraUsluga"
        Me.TowraUsluga.Size = New System.Drawing.Size(319, 24)
        Me.TowraUsluga.TabIndex = 157
        '
        'Kopiuj_Kod_KDostawcy
        '
        Me.Kopiuj_Kod_KDostawcy.AutoSize = True
        Me.Kopiuj_Kod_KDostawcy.BackColor = System.Drawing.Color.Transparent
        Me.Kopiuj_Kod_KDostawcy.Checked = False
        Me.Kopiuj_Kod_KDostawcy.EditMode = False
        Me.Kopiuj_Kod_KDostawcy.Label_Text = "Kopiuj kod towaru do kodu u dostawcy"
        Me.Kopiuj_Kod_KDostawcy.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.Kopiuj_Kod_KDostawcy.Label_Text_DataPropertyName = Nothing
        Me.Kopiuj_Kod_KDostawcy.Location = New System.Drawing.Point(15, 63)
        Me.Kopiuj_Kod_KDostawcy.Name = "Kopiuj_Kod_KDostawcy"
        Me.Kopiuj_Kod_KDostawcy.Size = New System.Drawing.Size(319, 24)
        Me.Kopiuj_Kod_KDostawcy.TabIndex = 158
        '
        'CheckBox_EditOnGrid
        '
        Me.CheckBox_EditOnGrid.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_EditOnGrid.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBox_EditOnGrid.AutoSize = True
        Me.CheckBox_EditOnGrid.BackgroundImage = CType(resources.GetObject("CheckBox_EditOnGrid.BackgroundImage"), System.Drawing.Image)
        Me.CheckBox_EditOnGrid.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CheckBox_EditOnGrid.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox_EditOnGrid.Location = New System.Drawing.Point(12, 665)
        Me.CheckBox_EditOnGrid.Name = "CheckBox_EditOnGrid"
        Me.CheckBox_EditOnGrid.Size = New System.Drawing.Size(90, 23)
        Me.CheckBox_EditOnGrid.TabIndex = 144
        Me.CheckBox_EditOnGrid.Text = "Edycja na liście"
        Me.CheckBox_EditOnGrid.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CheckBox_EditOnGrid.UseVisualStyleBackColor = True
        '
        'Button_Wczytaj
        '
        Me.Button_Wczytaj.BackgroundImage = CType(resources.GetObject("Button_Wczytaj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Wczytaj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Wczytaj.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Wczytaj.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Wczytaj.Image = CType(resources.GetObject("Button_Wczytaj.Image"), System.Drawing.Image)
        Me.Button_Wczytaj.Location = New System.Drawing.Point(463, 37)
        Me.Button_Wczytaj.Name = "Button_Wczytaj"
        Me.Button_Wczytaj.Size = New System.Drawing.Size(192, 47)
        Me.Button_Wczytaj.TabIndex = 145
        Me.Button_Wczytaj.Text = "Otwórz plik"
        Me.Button_Wczytaj.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Wczytaj.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Wczytaj.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(12, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 146
        Me.Label2.Text = "Format pliku"
        '
        'ComboBox_TypPliku
        '
        Me.ComboBox_TypPliku.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_TypPliku.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_TypPliku.FormattingEnabled = True
        Me.ComboBox_TypPliku.Location = New System.Drawing.Point(12, 53)
        Me.ComboBox_TypPliku.Name = "ComboBox_TypPliku"
        Me.ComboBox_TypPliku.Size = New System.Drawing.Size(445, 21)
        Me.ComboBox_TypPliku.TabIndex = 147
        '
        'Button_WykonajDzialania
        '
        Me.Button_WykonajDzialania.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_WykonajDzialania.BackgroundImage = CType(resources.GetObject("Button_WykonajDzialania.BackgroundImage"), System.Drawing.Image)
        Me.Button_WykonajDzialania.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_WykonajDzialania.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_WykonajDzialania.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_WykonajDzialania.Image = CType(resources.GetObject("Button_WykonajDzialania.Image"), System.Drawing.Image)
        Me.Button_WykonajDzialania.Location = New System.Drawing.Point(995, 646)
        Me.Button_WykonajDzialania.Name = "Button_WykonajDzialania"
        Me.Button_WykonajDzialania.Size = New System.Drawing.Size(156, 42)
        Me.Button_WykonajDzialania.TabIndex = 148
        Me.Button_WykonajDzialania.Text = "Wykonaj działania"
        Me.Button_WykonajDzialania.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_WykonajDzialania.UseVisualStyleBackColor = True
        '
        'Button_Clear_Dzialania
        '
        Me.Button_Clear_Dzialania.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Clear_Dzialania.BackgroundImage = CType(resources.GetObject("Button_Clear_Dzialania.BackgroundImage"), System.Drawing.Image)
        Me.Button_Clear_Dzialania.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Clear_Dzialania.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Clear_Dzialania.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Clear_Dzialania.Location = New System.Drawing.Point(1204, 32)
        Me.Button_Clear_Dzialania.Name = "Button_Clear_Dzialania"
        Me.Button_Clear_Dzialania.Size = New System.Drawing.Size(109, 22)
        Me.Button_Clear_Dzialania.TabIndex = 149
        Me.Button_Clear_Dzialania.Text = "wyczyść działania"
        Me.Button_Clear_Dzialania.UseVisualStyleBackColor = True
        '
        'Button_KNF_Kompresja_Zdjec
        '
        Me.Button_KNF_Kompresja_Zdjec.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_KNF_Kompresja_Zdjec.BackgroundImage = CType(resources.GetObject("Button_KNF_Kompresja_Zdjec.BackgroundImage"), System.Drawing.Image)
        Me.Button_KNF_Kompresja_Zdjec.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_KNF_Kompresja_Zdjec.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_KNF_Kompresja_Zdjec.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_KNF_Kompresja_Zdjec.Image = CType(resources.GetObject("Button_KNF_Kompresja_Zdjec.Image"), System.Drawing.Image)
        Me.Button_KNF_Kompresja_Zdjec.Location = New System.Drawing.Point(833, 646)
        Me.Button_KNF_Kompresja_Zdjec.Name = "Button_KNF_Kompresja_Zdjec"
        Me.Button_KNF_Kompresja_Zdjec.Size = New System.Drawing.Size(156, 42)
        Me.Button_KNF_Kompresja_Zdjec.TabIndex = 150
        Me.Button_KNF_Kompresja_Zdjec.Text = "Konfiguracja kompresji zdjęć"
        Me.Button_KNF_Kompresja_Zdjec.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_KNF_Kompresja_Zdjec.UseVisualStyleBackColor = True
        '
        'JK_CheckBox_Pomijaj_W_Optimie
        '
        Me.JK_CheckBox_Pomijaj_W_Optimie.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.JK_CheckBox_Pomijaj_W_Optimie.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox_Pomijaj_W_Optimie.Checked = False
        Me.JK_CheckBox_Pomijaj_W_Optimie.EditMode = False
        Me.JK_CheckBox_Pomijaj_W_Optimie.Label_Text = "Pomijaj towary istniejące w Optimie"
        Me.JK_CheckBox_Pomijaj_W_Optimie.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox_Pomijaj_W_Optimie.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox_Pomijaj_W_Optimie.Location = New System.Drawing.Point(774, 57)
        Me.JK_CheckBox_Pomijaj_W_Optimie.Name = "JK_CheckBox_Pomijaj_W_Optimie"
        Me.JK_CheckBox_Pomijaj_W_Optimie.Size = New System.Drawing.Size(175, 42)
        Me.JK_CheckBox_Pomijaj_W_Optimie.TabIndex = 158
        '
        'Form31
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1325, 726)
        Me.Controls.Add(Me.JK_CheckBox_Pomijaj_W_Optimie)
        Me.Controls.Add(Me.Button_KNF_Kompresja_Zdjec)
        Me.Controls.Add(Me.Button_Clear_Dzialania)
        Me.Controls.Add(Me.CheckBox_EditOnGrid)
        Me.Controls.Add(Me.Button_WykonajDzialania)
        Me.Controls.Add(Me.Button_Zapisz)
        Me.Controls.Add(Me.Button_Wczytaj)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ComboBox_TypPliku)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Button_Odswiez)
        Me.Controls.Add(Me.DGV_Towary)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Button_Towary_FiltrujKasuj)
        Me.Controls.Add(Me.Button_Towary_Filtruj)
        Me.Controls.Add(Me.TextBox2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(1047, 574)
        Me.Name = "Form31"
        Me.Text = "Edycja pozycji dokumentu"
        Me.Controls.SetChildIndex(Me.TextBox2, 0)
        Me.Controls.SetChildIndex(Me.Button_Towary_Filtruj, 0)
        Me.Controls.SetChildIndex(Me.Button_Towary_FiltrujKasuj, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.DGV_Towary, 0)
        Me.Controls.SetChildIndex(Me.Button_Odswiez, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.ComboBox_TypPliku, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Button_Wczytaj, 0)
        Me.Controls.SetChildIndex(Me.Button_Zapisz, 0)
        Me.Controls.SetChildIndex(Me.Button_WykonajDzialania, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_EditOnGrid, 0)
        Me.Controls.SetChildIndex(Me.Button_Clear_Dzialania, 0)
        Me.Controls.SetChildIndex(Me.Button_KNF_Kompresja_Zdjec, 0)
        Me.Controls.SetChildIndex(Me.JK_CheckBox_Pomijaj_W_Optimie, 0)
        CType(Me.DGV_Towary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
