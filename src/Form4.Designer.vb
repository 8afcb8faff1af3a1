<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form4
    Inherits JK_Bibliotekax_4.Form_Pusta

    'Formularz przesłania metodę dispose, aby wyczyścić listę składników.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wymagane przez Projektanta formularzy systemu Windows
    Private components As System.ComponentModel.IContainer

    'UWAGA: następująca procedura jest wymagana przez program Projektanta formularzy systemu Windows
    'Możesz to modyfikować, używając Projektanta formularzy systemu Windows. 
    'Nie należy modyfikować za pomocą edytora kodu.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form4))
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.DGV_Check_Lic = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DGV_Formaty_Nazwa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Formaty_Test = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Button_Zamknij = New System.Windows.Forms.Button()
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        Me.Button_Testuj_Plik = New System.Windows.Forms.Button()
        Me.Button_CheckAll = New System.Windows.Forms.Button()
        Me.Button_UnCheckAll = New System.Windows.Forms.Button()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.Location = New System.Drawing.Point(176, 176)
        '
        'DGV
        '
        Me.DGV.AllowUserToAddRows = False
        Me.DGV.AllowUserToDeleteRows = False
        Me.DGV.AllowUserToResizeColumns = False
        Me.DGV.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.LightYellow
        Me.DGV.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DGV.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.DGV.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DGV.BackgroundColor = System.Drawing.Color.White
        Me.DGV.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.LightBlue
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGV_Check_Lic, Me.DGV_Formaty_Nazwa, Me.DGV_Formaty_Test})
        Me.DGV.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGV.Location = New System.Drawing.Point(12, 39)
        Me.DGV.MultiSelect = False
        Me.DGV.Name = "DGV"
        Me.DGV.RowHeadersVisible = False
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.Black
        Me.DGV.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.DGV.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV.Size = New System.Drawing.Size(811, 283)
        Me.DGV.TabIndex = 21
        '
        'DGV_Check_Lic
        '
        Me.DGV_Check_Lic.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.[AllCells]
        Me.DGV_Check_Lic.HeaderText = "Format dostęny"
        Me.DGV_Check_Lic.Name = "DGV_Check_Lic"
        Me.DGV_Check_Lic.ReadOnly = True
        Me.DGV_Check_Lic.Width = 77
        '
        'DGV_Formaty_Nazwa
        '
        Me.DGV_Formaty_Nazwa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DGV_Formaty_Nazwa.HeaderText = "Format pliku"
        Me.DGV_Formaty_Nazwa.Name = "DGV_Formaty_Nazwa"
        '
        'DGV_Formaty_Test
        '
        Me.DGV_Formaty_Test.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.[AllCells]
        Me.DGV_Formaty_Test.HeaderText = "Status testu pliku"
        Me.DGV_Formaty_Test.Name = "DGV_Formaty_Test"
        Me.DGV_Formaty_Test.Visible = False
        '
        'Button_Zamknij
        '
        Me.Button_Zamknij.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zamknij.BackgroundImage = CType(resources.GetObject("Button_Zamknij.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zamknij.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zamknij.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Zamknij.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Zamknij.Image = CType(resources.GetObject("Button_Zamknij.Image"), System.Drawing.Image)
        Me.Button_Zamknij.Location = New System.Drawing.Point(725, 328)
        Me.Button_Zamknij.Name = "Button_Zamknij"
        Me.Button_Zamknij.Size = New System.Drawing.Size(98, 42)
        Me.Button_Zamknij.TabIndex = 20
        Me.Button_Zamknij.Text = "Zamknij"
        Me.Button_Zamknij.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zamknij.UseVisualStyleBackColor = True
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zapisz.BackgroundImage = CType(resources.GetObject("Button_Zapisz.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zapisz.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zapisz.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Zapisz.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Zapisz.Image = CType(resources.GetObject("Button_Zapisz.Image"), System.Drawing.Image)
        Me.Button_Zapisz.Location = New System.Drawing.Point(621, 328)
        Me.Button_Zapisz.Name = "Button_Zapisz"
        Me.Button_Zapisz.Size = New System.Drawing.Size(98, 42)
        Me.Button_Zapisz.TabIndex = 22
        Me.Button_Zapisz.Text = "Zapisz"
        Me.Button_Zapisz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zapisz.UseVisualStyleBackColor = True
        '
        'Button_Testuj_Plik
        '
        Me.Button_Testuj_Plik.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Testuj_Plik.BackgroundImage = CType(resources.GetObject("Button_Testuj_Plik.BackgroundImage"), System.Drawing.Image)
        Me.Button_Testuj_Plik.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Testuj_Plik.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Testuj_Plik.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Testuj_Plik.Image = CType(resources.GetObject("Button_Testuj_Plik.Image"), System.Drawing.Image)
        Me.Button_Testuj_Plik.Location = New System.Drawing.Point(517, 328)
        Me.Button_Testuj_Plik.Name = "Button_Testuj_Plik"
        Me.Button_Testuj_Plik.Size = New System.Drawing.Size(98, 42)
        Me.Button_Testuj_Plik.TabIndex = 23
        Me.Button_Testuj_Plik.Text = "Testuj plik"
        Me.Button_Testuj_Plik.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Testuj_Plik.UseVisualStyleBackColor = True
        Me.Button_Testuj_Plik.Visible = False
        '
        'Button_CheckAll
        '
        Me.Button_CheckAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_CheckAll.BackgroundImage = CType(resources.GetObject("Button_CheckAll.BackgroundImage"), System.Drawing.Image)
        Me.Button_CheckAll.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_CheckAll.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_CheckAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_CheckAll.Image = CType(resources.GetObject("Button_CheckAll.Image"), System.Drawing.Image)
        Me.Button_CheckAll.Location = New System.Drawing.Point(12, 328)
        Me.Button_CheckAll.Name = "Button_CheckAll"
        Me.Button_CheckAll.Size = New System.Drawing.Size(129, 42)
        Me.Button_CheckAll.TabIndex = 24
        Me.Button_CheckAll.Text = "Zaznacz wszystkie"
        Me.Button_CheckAll.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_CheckAll.UseVisualStyleBackColor = True
        '
        'Button_UnCheckAll
        '
        Me.Button_UnCheckAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_UnCheckAll.BackgroundImage = CType(resources.GetObject("Button_UnCheckAll.BackgroundImage"), System.Drawing.Image)
        Me.Button_UnCheckAll.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_UnCheckAll.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_UnCheckAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_UnCheckAll.Image = CType(resources.GetObject("Button_UnCheckAll.Image"), System.Drawing.Image)
        Me.Button_UnCheckAll.Location = New System.Drawing.Point(147, 328)
        Me.Button_UnCheckAll.Name = "Button_UnCheckAll"
        Me.Button_UnCheckAll.Size = New System.Drawing.Size(129, 42)
        Me.Button_UnCheckAll.TabIndex = 25
        Me.Button_UnCheckAll.Text = "Odznacz wszystkie"
        Me.Button_UnCheckAll.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_UnCheckAll.UseVisualStyleBackColor = True
        '
        'Form4
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(835, 408)
        Me.Controls.Add(Me.Button_UnCheckAll)
        Me.Controls.Add(Me.Button_CheckAll)
        Me.Controls.Add(Me.Button_Testuj_Plik)
        Me.Controls.Add(Me.Button_Zapisz)
        Me.Controls.Add(Me.DGV)
        Me.Controls.Add(Me.Button_Zamknij)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(512, 414)
        Me.Name = "Form4"
        Me.Text = "Lista formatów"
        Me.Controls.SetChildIndex(Me.Button_Zamknij, 0)
        Me.Controls.SetChildIndex(Me.DGV, 0)
        Me.Controls.SetChildIndex(Me.Button_Zapisz, 0)
        Me.Controls.SetChildIndex(Me.Button_Testuj_Plik, 0)
        Me.Controls.SetChildIndex(Me.Button_CheckAll, 0)
        Me.Controls.SetChildIndex(Me.Button_UnCheckAll, 0)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents Button_Zamknij As System.Windows.Forms.Button
    Friend WithEvents Button_Zapisz As System.Windows.Forms.Button
    Friend WithEvents Button_Testuj_Plik As System.Windows.Forms.Button
    Friend WithEvents DGV_Check_Lic As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DGV_Formaty_Nazwa As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Formaty_Test As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Button_CheckAll As System.Windows.Forms.Button
    Friend WithEvents Button_UnCheckAll As System.Windows.Forms.Button
End Class
