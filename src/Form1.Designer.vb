<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Button_Wczytaj = New System.Windows.Forms.Button()
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.RadioButton_Po_Akronimie = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Po_NIPie = New System.Windows.Forms.RadioButton()
        Me.CheckBox_Zakladac_KNT = New System.Windows.Forms.CheckBox()
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.ComboBox_Bazy_Wielofirmowosc = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboBox_Waluta = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CheckBox_Kurs_Reczny = New System.Windows.Forms.CheckBox()
        Me.CheckBox_Excel = New System.Windows.Forms.CheckBox()
        Me.ComboBox_Arkusz = New System.Windows.Forms.ComboBox()
        Me.Button_WczytajArkusz = New System.Windows.Forms.Button()
        Me.CheckBox_Tylko_Po_Nipie = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.Location = New System.Drawing.Point(110, 110)
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "*.xls"
        Me.OpenFileDialog1.Filter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
        '
        'Button_Wczytaj
        '
        Me.Button_Wczytaj.BackgroundImage = CType(resources.GetObject("Button_Wczytaj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Wczytaj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Wczytaj.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Wczytaj.Image = CType(resources.GetObject("Button_Wczytaj.Image"), System.Drawing.Image)
        Me.Button_Wczytaj.Location = New System.Drawing.Point(29, 144)
        Me.Button_Wczytaj.Name = "Button_Wczytaj"
        Me.Button_Wczytaj.Size = New System.Drawing.Size(319, 58)
        Me.Button_Wczytaj.TabIndex = 79
        Me.Button_Wczytaj.Text = "Otwórz plik XLS"
        Me.Button_Wczytaj.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Wczytaj.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Wczytaj.UseVisualStyleBackColor = True
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.BackgroundImage = CType(resources.GetObject("Button_Zapisz.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zapisz.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zapisz.Enabled = False
        Me.Button_Zapisz.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Zapisz.Image = CType(resources.GetObject("Button_Zapisz.Image"), System.Drawing.Image)
        Me.Button_Zapisz.Location = New System.Drawing.Point(29, 551)
        Me.Button_Zapisz.Name = "Button_Zapisz"
        Me.Button_Zapisz.Size = New System.Drawing.Size(319, 58)
        Me.Button_Zapisz.TabIndex = 78
        Me.Button_Zapisz.Text = "Rozpocznij import"
        Me.Button_Zapisz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Zapisz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zapisz.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(26, 128)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(132, 13)
        Me.Label1.TabIndex = 81
        Me.Label1.Text = "Nazwa arkusza do importu"
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"Sprzedaż", "Zakup"})
        Me.ComboBox1.Location = New System.Drawing.Point(138, 86)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(210, 21)
        Me.ComboBox1.TabIndex = 82
        '
        'RadioButton_Po_Akronimie
        '
        Me.RadioButton_Po_Akronimie.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RadioButton_Po_Akronimie.AutoSize = True
        Me.RadioButton_Po_Akronimie.BackColor = System.Drawing.Color.Transparent
        Me.RadioButton_Po_Akronimie.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton_Po_Akronimie.Location = New System.Drawing.Point(43, 340)
        Me.RadioButton_Po_Akronimie.Name = "RadioButton_Po_Akronimie"
        Me.RadioButton_Po_Akronimie.Size = New System.Drawing.Size(297, 17)
        Me.RadioButton_Po_Akronimie.TabIndex = 83
        Me.RadioButton_Po_Akronimie.Text = "Identyfikacja po Akronimie, jak nie znaleziono to po NIP-ie"
        Me.RadioButton_Po_Akronimie.UseVisualStyleBackColor = False
        '
        'RadioButton_Po_NIPie
        '
        Me.RadioButton_Po_NIPie.AutoSize = True
        Me.RadioButton_Po_NIPie.BackColor = System.Drawing.Color.Transparent
        Me.RadioButton_Po_NIPie.Checked = True
        Me.RadioButton_Po_NIPie.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton_Po_NIPie.Location = New System.Drawing.Point(43, 370)
        Me.RadioButton_Po_NIPie.Name = "RadioButton_Po_NIPie"
        Me.RadioButton_Po_NIPie.Size = New System.Drawing.Size(300, 17)
        Me.RadioButton_Po_NIPie.TabIndex = 84
        Me.RadioButton_Po_NIPie.TabStop = True
        Me.RadioButton_Po_NIPie.Text = "Identyfikacja po NIP-ie, jak nie znaleziono to po Akronimie."
        Me.RadioButton_Po_NIPie.UseVisualStyleBackColor = False
        '
        'CheckBox_Zakladac_KNT
        '
        Me.CheckBox_Zakladac_KNT.AutoSize = True
        Me.CheckBox_Zakladac_KNT.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Zakladac_KNT.Checked = True
        Me.CheckBox_Zakladac_KNT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_Zakladac_KNT.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox_Zakladac_KNT.Location = New System.Drawing.Point(43, 425)
        Me.CheckBox_Zakladac_KNT.Name = "CheckBox_Zakladac_KNT"
        Me.CheckBox_Zakladac_KNT.Size = New System.Drawing.Size(205, 17)
        Me.CheckBox_Zakladac_KNT.TabIndex = 85
        Me.CheckBox_Zakladac_KNT.Text = "Zakładać brakujących kontrahentów?"
        Me.CheckBox_Zakladac_KNT.UseVisualStyleBackColor = False
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.CustomFormat = "yyyy-MM-dd"
        Me.DateTimePicker1.Enabled = False
        Me.DateTimePicker1.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePicker1.Location = New System.Drawing.Point(259, 451)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(79, 20)
        Me.DateTimePicker1.TabIndex = 86
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox2.Location = New System.Drawing.Point(43, 454)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(151, 17)
        Me.CheckBox2.TabIndex = 87
        Me.CheckBox2.Text = "Stała data wpływu (zakup)"
        Me.CheckBox2.UseVisualStyleBackColor = False
        '
        'ComboBox_Bazy_Wielofirmowosc
        '
        Me.ComboBox_Bazy_Wielofirmowosc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Bazy_Wielofirmowosc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_Bazy_Wielofirmowosc.FormattingEnabled = True
        Me.ComboBox_Bazy_Wielofirmowosc.Location = New System.Drawing.Point(29, 51)
        Me.ComboBox_Bazy_Wielofirmowosc.Name = "ComboBox_Bazy_Wielofirmowosc"
        Me.ComboBox_Bazy_Wielofirmowosc.Size = New System.Drawing.Size(319, 21)
        Me.ComboBox_Bazy_Wielofirmowosc.TabIndex = 89
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(26, 35)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 13)
        Me.Label2.TabIndex = 88
        Me.Label2.Text = "Importuj do bazy:"
        '
        'ComboBox_Waluta
        '
        Me.ComboBox_Waluta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Waluta.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_Waluta.FormattingEnabled = True
        Me.ComboBox_Waluta.Items.AddRange(New Object() {"Sprzedaż", "Zakup"})
        Me.ComboBox_Waluta.Location = New System.Drawing.Point(29, 523)
        Me.ComboBox_Waluta.Name = "ComboBox_Waluta"
        Me.ComboBox_Waluta.Size = New System.Drawing.Size(319, 21)
        Me.ComboBox_Waluta.TabIndex = 91
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(26, 484)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(260, 13)
        Me.Label3.TabIndex = 90
        Me.Label3.Text = "Symbol kursu waluty dla pozycji z walutą inną niż PLN"
        '
        'CheckBox_Kurs_Reczny
        '
        Me.CheckBox_Kurs_Reczny.AutoSize = True
        Me.CheckBox_Kurs_Reczny.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Kurs_Reczny.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox_Kurs_Reczny.Location = New System.Drawing.Point(29, 500)
        Me.CheckBox_Kurs_Reczny.Name = "CheckBox_Kurs_Reczny"
        Me.CheckBox_Kurs_Reczny.Size = New System.Drawing.Size(201, 17)
        Me.CheckBox_Kurs_Reczny.TabIndex = 92
        Me.CheckBox_Kurs_Reczny.Text = "Kurs ręczny (pobiera kurs z pliku XLS)"
        Me.CheckBox_Kurs_Reczny.UseVisualStyleBackColor = False
        '
        'CheckBox_Excel
        '
        Me.CheckBox_Excel.AutoSize = True
        Me.CheckBox_Excel.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Excel.Enabled = False
        Me.CheckBox_Excel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox_Excel.Location = New System.Drawing.Point(43, 219)
        Me.CheckBox_Excel.Name = "CheckBox_Excel"
        Me.CheckBox_Excel.Size = New System.Drawing.Size(189, 17)
        Me.CheckBox_Excel.TabIndex = 93
        Me.CheckBox_Excel.Text = "Używam programu MS Office Excel"
        Me.CheckBox_Excel.UseVisualStyleBackColor = False
        '
        'ComboBox_Arkusz
        '
        Me.ComboBox_Arkusz.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Arkusz.Enabled = False
        Me.ComboBox_Arkusz.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_Arkusz.FormattingEnabled = True
        Me.ComboBox_Arkusz.Location = New System.Drawing.Point(29, 242)
        Me.ComboBox_Arkusz.Name = "ComboBox_Arkusz"
        Me.ComboBox_Arkusz.Size = New System.Drawing.Size(319, 21)
        Me.ComboBox_Arkusz.TabIndex = 94
        '
        'Button_WczytajArkusz
        '
        Me.Button_WczytajArkusz.BackgroundImage = CType(resources.GetObject("Button_WczytajArkusz.BackgroundImage"), System.Drawing.Image)
        Me.Button_WczytajArkusz.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_WczytajArkusz.Enabled = False
        Me.Button_WczytajArkusz.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_WczytajArkusz.Image = CType(resources.GetObject("Button_WczytajArkusz.Image"), System.Drawing.Image)
        Me.Button_WczytajArkusz.Location = New System.Drawing.Point(29, 269)
        Me.Button_WczytajArkusz.Name = "Button_WczytajArkusz"
        Me.Button_WczytajArkusz.Size = New System.Drawing.Size(319, 58)
        Me.Button_WczytajArkusz.TabIndex = 95
        Me.Button_WczytajArkusz.Text = "Wczytaj dane z arkusza"
        Me.Button_WczytajArkusz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_WczytajArkusz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_WczytajArkusz.UseVisualStyleBackColor = True
        '
        'CheckBox_Tylko_Po_Nipie
        '
        Me.CheckBox_Tylko_Po_Nipie.AutoSize = True
        Me.CheckBox_Tylko_Po_Nipie.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Tylko_Po_Nipie.Checked = True
        Me.CheckBox_Tylko_Po_Nipie.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_Tylko_Po_Nipie.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox_Tylko_Po_Nipie.Location = New System.Drawing.Point(64, 393)
        Me.CheckBox_Tylko_Po_Nipie.Name = "CheckBox_Tylko_Po_Nipie"
        Me.CheckBox_Tylko_Po_Nipie.Size = New System.Drawing.Size(294, 17)
        Me.CheckBox_Tylko_Po_Nipie.TabIndex = 96
        Me.CheckBox_Tylko_Po_Nipie.Text = "Szukaj TYLKO po NIP-ie, jak nie ma to zakładaj nowego."
        Me.CheckBox_Tylko_Po_Nipie.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(26, 89)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(70, 13)
        Me.Label4.TabIndex = 98
        Me.Label4.Text = "Importuj jako:"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(391, 655)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CheckBox_Tylko_Po_Nipie)
        Me.Controls.Add(Me.Button_WczytajArkusz)
        Me.Controls.Add(Me.ComboBox_Arkusz)
        Me.Controls.Add(Me.CheckBox_Excel)
        Me.Controls.Add(Me.CheckBox_Kurs_Reczny)
        Me.Controls.Add(Me.ComboBox_Waluta)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ComboBox_Bazy_Wielofirmowosc)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.DateTimePicker1)
        Me.Controls.Add(Me.CheckBox_Zakladac_KNT)
        Me.Controls.Add(Me.RadioButton_Po_NIPie)
        Me.Controls.Add(Me.RadioButton_Po_Akronimie)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button_Wczytaj)
        Me.Controls.Add(Me.Button_Zapisz)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(391, 655)
        Me.MinimumSize = New System.Drawing.Size(391, 655)
        Me.Name = "Form1"
        Me.Text = "Import VAT"
        Me.Controls.SetChildIndex(Me.Button_Zapisz, 0)
        Me.Controls.SetChildIndex(Me.Button_Wczytaj, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.ComboBox1, 0)
        Me.Controls.SetChildIndex(Me.RadioButton_Po_Akronimie, 0)
        Me.Controls.SetChildIndex(Me.RadioButton_Po_NIPie, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_Zakladac_KNT, 0)
        Me.Controls.SetChildIndex(Me.DateTimePicker1, 0)
        Me.Controls.SetChildIndex(Me.CheckBox2, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.ComboBox_Bazy_Wielofirmowosc, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.ComboBox_Waluta, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_Kurs_Reczny, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_Excel, 0)
        Me.Controls.SetChildIndex(Me.ComboBox_Arkusz, 0)
        Me.Controls.SetChildIndex(Me.Button_WczytajArkusz, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_Tylko_Po_Nipie, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Public WithEvents Button_Wczytaj As System.Windows.Forms.Button
    Public WithEvents Button_Zapisz As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents RadioButton_Po_Akronimie As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Po_NIPie As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBox_Zakladac_KNT As System.Windows.Forms.CheckBox
    Friend WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboBox_Waluta As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CheckBox_Kurs_Reczny As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_Excel As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBox_Arkusz As System.Windows.Forms.ComboBox
    Public WithEvents Button_WczytajArkusz As System.Windows.Forms.Button
    Public WithEvents ComboBox_Bazy_Wielofirmowosc As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox_Tylko_Po_Nipie As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label

End Class
