Imports System.Globalization
Imports JK_Bibliotekax_4

''' <summary>
''' Runs the program as a user would: the one Form1 that My.Forms makes, its buttons and the
''' stand-in database. Modal windows are answered by a timer: message boxes by their first button,
''' the file dialog with PlikDoOtwarcia, any other window by NaOkno.
''' </summary>
Public Module Pomocnicze

    Public Komunikaty As New List(Of String)
    Public PlikDoOtwarcia As String = ""
    Public NaOkno As Action(Of Form)
    Private WithEvents Zegar As Timer

    Public Function Okno() As JK_ImportVAT_AUTO1.Form1
        Dim f As JK_ImportVAT_AUTO1.Form1 = Global.JK_ImportVAT_AUTO1.My.MyProject.Forms.Form1
        If Not f.Visible Then f.Show()
        Return f
    End Function

    ''' <summary>Default settings, empty registers, the main window in sales mode.</summary>
    Public Sub Przygotuj()
        CultureInfo.CurrentCulture = New CultureInfo("pl-PL")
        Using k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\JK_Bibliotekax_4")
            For Each n In k.GetValueNames : k.DeleteValue(n) : Next
        End Using
        Module_JK_Licencja._Licencja_WersjaNr = 0
        Komunikaty.Clear()
        If Zegar Is Nothing Then Zegar = New Timer With {.Interval = 50, .Enabled = True}
        Dim f = Okno()
        Sql("delete from cdn.vatelementy; delete from cdn.vatatrybuty; delete from cdn.vatnag; delete from cdn.kntatrybuty; delete from cdn.kontrahenci where knt_kntid > 1; delete from JK_ImportVAT_AUTO1")
        For Each o In Application.OpenForms.OfType(Of JK_Form_Status)() : o.RichTextBox_Opis.Clear() : Next
        f.ComboBox1.Text = "Sprzedaż"
        f.RadioButton_Po_NIPie.Checked = True
        f.CheckBox_Tylko_Po_Nipie.Checked = True
        f.CheckBox_Zakladac_KNT.Checked = True
        f.CheckBox_Kurs_Reczny.Checked = False
        f.CheckBox2.Checked = False
        _DataTable = New DataTable
    End Sub

    Public Sub Sql(polecenie As String)
        Assert.IsTrue(Tabela_WykonajPolecenie(polecenie, False, 0), polecenie)
    End Sub

    Public Function Wiersze(kolumny As String, tabela As String, warunek As String, kolejnosc As String) As DataRowCollection
        Return Tabela_Select(kolumny, tabela, warunek, kolejnosc, False, 0).Rows
    End Function

    ''' <summary>The saved VAT entries with their contractor snapshot, in the order they were saved.</summary>
    Public Function Zapisy() As DataRowCollection
        Return Wiersze("*", "cdn.vatnag", "", "van_vanid")
    End Function

    Public Function Elementy(zapis As DataRow) As DataRowCollection
        Return Wiersze("*", "cdn.vatelementy", "vae_vanid = " & zapis("van_vanid"), "vae_lp")
    End Function

    Public Function Status() As String
        Return String.Join(vbLf, Application.OpenForms.OfType(Of JK_Form_Status)().Select(Function(o) o.RichTextBox_Opis.Text))
    End Function

    ''' <summary>An empty sheet with these columns, typed as the OLE DB read leaves mixed cells.</summary>
    Public Function Dane(kolumny As String) As DataTable
        Dim t As New DataTable
        For Each k In kolumny.Split(","c) : t.Columns.Add(k.Trim, GetType(Object)) : Next
        Return t
    End Function

    ''' <summary>Stores settings as the options editor does.</summary>
    Public Sub Ustaw(ParamArray pary() As String)
        For i = 0 To pary.Length - 1 Step 2
            JK_Rejestry.Rejestr_Zapisz(pary(i), pary(i + 1), False)
        Next
    End Sub

    ''' <summary>Reads the settings as "Wczytaj dane z arkusza" does, then presses "Rozpocznij import".</summary>
    Public Sub Importuj(wiersze As DataTable)
        Dim f = Okno()
        Assert.IsTrue(Odczytaj_Parametry_Kolumn(f.ComboBox1.Text = "Sprzedaż"))
        _DataTable = wiersze
        f.Button_Zapisz.Enabled = True
        f.Button_Zapisz.PerformClick()
    End Sub

    Private Sub Zegar_Tick(sender As Object, e As EventArgs) Handles Zegar.Tick
        ' While the "working" window is up, the window below is still loading.
        If Application.OpenForms.OfType(Of JK_Progress).Any(Function(p) p.Visible) Then Exit Sub
        For Each o As Form In Application.OpenForms.Cast(Of Form)().ToList
            If Not o.Modal OrElse Not o.Visible OrElse Not o.IsHandleCreated Then Continue For
            If TypeOf o Is JK_Komunikat_Form Then
                Komunikaty.Add(CType(o, JK_Komunikat_Form).Label_Tekst.Text)
                CType(o, JK_Komunikat_Form).Button_1.PerformClick()
            ElseIf o.GetType.FullName = "System.Windows.Forms.CommonDialog+DialogForm" Then
                ' Mono's file dialog: the file name is typed in and "Open" pressed.
                Dim d = Okno().OpenFileDialog1, pole = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                CType(GetType(FileDialog).GetField("fileNameComboBox", pole).GetValue(d), ComboBox).Text = PlikDoOtwarcia
                CType(GetType(FileDialog).GetField("openSaveButton", pole).GetValue(d), Button).PerformClick()
            ElseIf NaOkno IsNot Nothing Then
                Dim a = NaOkno
                NaOkno = Nothing
                a(o)
            Else
                Komunikaty.Add(o.GetType.Name & ": " & o.Text)
                o.Close()
            End If
        Next
    End Sub

End Module
