<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
    Inherits JK_Bibliotekax_4.Form_Pusta

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form2))
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.DGV_Check = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DGV_Check_Lic = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DGV_Baza = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Baz_NazwaBazy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        Me.Button_Zamknij = New System.Windows.Forms.Button()
        Me.Button_CheckAll = New System.Windows.Forms.Button()
        Me.Button_unCheckAll = New System.Windows.Forms.Button()
        Me.DGV_Ustawienia = New System.Windows.Forms.DataGridView()
        Me.DGV_Ustawienia_Opis = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Ustawienia_Sprzedaz = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Ustawienia_Zakup = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Ustawienia_String = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Button_Kopiuj_Z_Konf = New System.Windows.Forms.Button()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGV_Ustawienia, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.Location = New System.Drawing.Point(154, 154)
        '
        'DGV
        '
        Me.DGV.AllowUserToAddRows = False
        Me.DGV.AllowUserToDeleteRows = False
        Me.DGV.AllowUserToResizeColumns = False
        Me.DGV.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.LightYellow
        Me.DGV.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DGV.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DGV.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.DGV.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DGV.BackgroundColor = System.Drawing.SystemColors.ActiveCaptionText
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.LightBlue
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGV_Check, Me.DGV_Check_Lic, Me.DGV_Baza, Me.DGV_Baz_NazwaBazy})
        Me.DGV.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGV.Location = New System.Drawing.Point(12, 40)
        Me.DGV.MultiSelect = False
        Me.DGV.Name = "DGV"
        Me.DGV.RowHeadersVisible = False
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.Color.Black
        Me.DGV.RowsDefaultCellStyle = DataGridViewCellStyle5
        Me.DGV.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV.Size = New System.Drawing.Size(295, 219)
        Me.DGV.TabIndex = 21
        '
        'DGV_Check
        '
        Me.DGV_Check.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Check.HeaderText = "Wybrana"
        Me.DGV_Check.Name = "DGV_Check"
        Me.DGV_Check.Width = 56
        '
        'DGV_Check_Lic
        '
        Me.DGV_Check_Lic.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Check_Lic.HeaderText = "Licencja aktywna"
        Me.DGV_Check_Lic.Name = "DGV_Check_Lic"
        Me.DGV_Check_Lic.ReadOnly = True
        Me.DGV_Check_Lic.Width = 96
        '
        'DGV_Baza
        '
        Me.DGV_Baza.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DGV_Baza.DataPropertyName = "Baz_Nazwa"
        Me.DGV_Baza.HeaderText = "Baza"
        Me.DGV_Baza.Name = "DGV_Baza"
        '
        'DGV_Baz_NazwaBazy
        '
        Me.DGV_Baz_NazwaBazy.DataPropertyName = "Baz_NazwaBazy"
        Me.DGV_Baz_NazwaBazy.HeaderText = "Baz_NazwaBazy"
        Me.DGV_Baz_NazwaBazy.Name = "DGV_Baz_NazwaBazy"
        Me.DGV_Baz_NazwaBazy.Visible = False
        Me.DGV_Baz_NazwaBazy.Width = 112
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zapisz.BackgroundImage = CType(resources.GetObject("Button_Zapisz.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zapisz.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zapisz.Enabled = False
        Me.Button_Zapisz.Image = Global.JK_ImportVAT_AUTO1.My.Resources.Resources.ZAPISZ_OK
        Me.Button_Zapisz.Location = New System.Drawing.Point(560, 265)
        Me.Button_Zapisz.Name = "Button_Zapisz"
        Me.Button_Zapisz.Size = New System.Drawing.Size(129, 42)
        Me.Button_Zapisz.TabIndex = 19
        Me.Button_Zapisz.Text = "Zapisz zmiany dla kontrahenta"
        Me.Button_Zapisz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Zapisz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zapisz.UseVisualStyleBackColor = True
        '
        'Button_Zamknij
        '
        Me.Button_Zamknij.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zamknij.BackgroundImage = CType(resources.GetObject("Button_Zamknij.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zamknij.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zamknij.Image = Global.JK_ImportVAT_AUTO1.My.Resources.Resources.ZAMKNIJ
        Me.Button_Zamknij.Location = New System.Drawing.Point(695, 265)
        Me.Button_Zamknij.Name = "Button_Zamknij"
        Me.Button_Zamknij.Size = New System.Drawing.Size(98, 42)
        Me.Button_Zamknij.TabIndex = 20
        Me.Button_Zamknij.Text = "Zamknij"
        Me.Button_Zamknij.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zamknij.UseVisualStyleBackColor = True
        '
        'Button_CheckAll
        '
        Me.Button_CheckAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_CheckAll.BackgroundImage = CType(resources.GetObject("Button_CheckAll.BackgroundImage"), System.Drawing.Image)
        Me.Button_CheckAll.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_CheckAll.Image = CType(resources.GetObject("Button_CheckAll.Image"), System.Drawing.Image)
        Me.Button_CheckAll.Location = New System.Drawing.Point(116, 265)
        Me.Button_CheckAll.Name = "Button_CheckAll"
        Me.Button_CheckAll.Size = New System.Drawing.Size(98, 42)
        Me.Button_CheckAll.TabIndex = 22
        Me.Button_CheckAll.Text = "Zaznacz wszystkie"
        Me.Button_CheckAll.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_CheckAll.UseVisualStyleBackColor = True
        '
        'Button_unCheckAll
        '
        Me.Button_unCheckAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_unCheckAll.BackgroundImage = CType(resources.GetObject("Button_unCheckAll.BackgroundImage"), System.Drawing.Image)
        Me.Button_unCheckAll.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_unCheckAll.Image = CType(resources.GetObject("Button_unCheckAll.Image"), System.Drawing.Image)
        Me.Button_unCheckAll.Location = New System.Drawing.Point(12, 265)
        Me.Button_unCheckAll.Name = "Button_unCheckAll"
        Me.Button_unCheckAll.Size = New System.Drawing.Size(98, 42)
        Me.Button_unCheckAll.TabIndex = 23
        Me.Button_unCheckAll.Text = "Odznacz wszystkie"
        Me.Button_unCheckAll.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_unCheckAll.UseVisualStyleBackColor = True
        '
        'DGV_Ustawienia
        '
        Me.DGV_Ustawienia.AllowUserToAddRows = False
        Me.DGV_Ustawienia.AllowUserToDeleteRows = False
        Me.DGV_Ustawienia.AllowUserToResizeColumns = False
        Me.DGV_Ustawienia.AllowUserToResizeRows = False
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.LightYellow
        Me.DGV_Ustawienia.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle2
        Me.DGV_Ustawienia.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV_Ustawienia.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.DGV_Ustawienia.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DGV_Ustawienia.BackgroundColor = System.Drawing.SystemColors.ActiveCaptionText
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.LightBlue
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_Ustawienia.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DGV_Ustawienia.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Ustawienia.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGV_Ustawienia_Opis, Me.DGV_Ustawienia_Sprzedaz, Me.DGV_Ustawienia_Zakup, Me.DGV_Ustawienia_String})
        Me.DGV_Ustawienia.Location = New System.Drawing.Point(313, 40)
        Me.DGV_Ustawienia.MultiSelect = False
        Me.DGV_Ustawienia.Name = "DGV_Ustawienia"
        Me.DGV_Ustawienia.RowHeadersVisible = False
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.Black
        Me.DGV_Ustawienia.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.DGV_Ustawienia.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_Ustawienia.Size = New System.Drawing.Size(480, 219)
        Me.DGV_Ustawienia.TabIndex = 24
        '
        'DGV_Ustawienia_Opis
        '
        Me.DGV_Ustawienia_Opis.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Ustawienia_Opis.DataPropertyName = "JK_ImportVAT_AUTO1_Opis"
        Me.DGV_Ustawienia_Opis.HeaderText = "Opis"
        Me.DGV_Ustawienia_Opis.Name = "DGV_Ustawienia_Opis"
        Me.DGV_Ustawienia_Opis.ReadOnly = True
        Me.DGV_Ustawienia_Opis.Width = 53
        '
        'DGV_Ustawienia_Sprzedaz
        '
        Me.DGV_Ustawienia_Sprzedaz.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DGV_Ustawienia_Sprzedaz.DataPropertyName = "JK_ImportVAT_AUTO1_Sprzedaz"
        Me.DGV_Ustawienia_Sprzedaz.HeaderText = "Sprzedaż"
        Me.DGV_Ustawienia_Sprzedaz.Name = "DGV_Ustawienia_Sprzedaz"
        '
        'DGV_Ustawienia_Zakup
        '
        Me.DGV_Ustawienia_Zakup.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DGV_Ustawienia_Zakup.DataPropertyName = "JK_ImportVAT_AUTO1_Zakup"
        Me.DGV_Ustawienia_Zakup.HeaderText = "Zakup"
        Me.DGV_Ustawienia_Zakup.Name = "DGV_Ustawienia_Zakup"
        '
        'DGV_Ustawienia_String
        '
        Me.DGV_Ustawienia_String.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Ustawienia_String.DataPropertyName = "JK_ImportVAT_AUTO1_String"
        Me.DGV_Ustawienia_String.HeaderText = "Pole tekstowe"
        Me.DGV_Ustawienia_String.Name = "DGV_Ustawienia_String"
        Me.DGV_Ustawienia_String.Visible = False
        '
        'Button_Kopiuj_Z_Konf
        '
        Me.Button_Kopiuj_Z_Konf.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_Kopiuj_Z_Konf.BackgroundImage = CType(resources.GetObject("Button_Kopiuj_Z_Konf.BackgroundImage"), System.Drawing.Image)
        Me.Button_Kopiuj_Z_Konf.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Kopiuj_Z_Konf.Enabled = False
        Me.Button_Kopiuj_Z_Konf.Image = CType(resources.GetObject("Button_Kopiuj_Z_Konf.Image"), System.Drawing.Image)
        Me.Button_Kopiuj_Z_Konf.Location = New System.Drawing.Point(313, 265)
        Me.Button_Kopiuj_Z_Konf.Name = "Button_Kopiuj_Z_Konf"
        Me.Button_Kopiuj_Z_Konf.Size = New System.Drawing.Size(168, 42)
        Me.Button_Kopiuj_Z_Konf.TabIndex = 25
        Me.Button_Kopiuj_Z_Konf.Text = "Kopiuj z konfiguracji"
        Me.Button_Kopiuj_Z_Konf.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Kopiuj_Z_Konf.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Kopiuj_Z_Konf.UseVisualStyleBackColor = True
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(805, 319)
        Me.Controls.Add(Me.Button_Kopiuj_Z_Konf)
        Me.Controls.Add(Me.DGV_Ustawienia)
        Me.Controls.Add(Me.Button_unCheckAll)
        Me.Controls.Add(Me.Button_CheckAll)
        Me.Controls.Add(Me.DGV)
        Me.Controls.Add(Me.Button_Zapisz)
        Me.Controls.Add(Me.Button_Zamknij)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form2"
        Me.Text = "Konfiguracja baz"
        Me.Controls.SetChildIndex(Me.Button_Zamknij, 0)
        Me.Controls.SetChildIndex(Me.Button_Zapisz, 0)
        Me.Controls.SetChildIndex(Me.DGV, 0)
        Me.Controls.SetChildIndex(Me.Button_CheckAll, 0)
        Me.Controls.SetChildIndex(Me.Button_unCheckAll, 0)
        Me.Controls.SetChildIndex(Me.DGV_Ustawienia, 0)
        Me.Controls.SetChildIndex(Me.Button_Kopiuj_Z_Konf, 0)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGV_Ustawienia, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Friend WithEvents Button_Zapisz As System.Windows.Forms.Button
    Friend WithEvents Button_Zamknij As System.Windows.Forms.Button
    Friend WithEvents Button_CheckAll As System.Windows.Forms.Button
    Friend WithEvents Button_unCheckAll As System.Windows.Forms.Button
    Friend WithEvents DGV_Ustawienia As System.Windows.Forms.DataGridView
    Friend WithEvents Button_Kopiuj_Z_Konf As System.Windows.Forms.Button
    Friend WithEvents DGV_Ustawienia_Opis As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Ustawienia_Sprzedaz As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Ustawienia_Zakup As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Ustawienia_String As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DGV_Check As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DGV_Check_Lic As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DGV_Baza As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Baz_NazwaBazy As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
