' Stands in for the maker's shared library: the base form and its parameter editor.
Imports JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class

''' <summary>Base form: status strips at the top and bottom, a status label and the options button.</summary>
Public Class Form_Pusta
    Inherits Form

    Public WithEvents SS_Gorny As New StatusStrip With {.Name = "SS_Gorny", .Dock = DockStyle.Top, .SizingGrip = False}
    Public WithEvents SS_Dolny As New StatusStrip With {.Name = "SS_Dolny", .Dock = DockStyle.Bottom}
    Public WithEvents TSL_Status As New ToolStripStatusLabel With {.Name = "TSL_Status", .Spring = True}
    Public WithEvents _Form_Opcje As New Button With {.Name = "_Form_Opcje", .Text = "Opcje", .Size = New Size(50, 20), .Font = New Font("Arial", 7)}

    Public Sub New()
        SS_Dolny.Items.Add(TSL_Status)
        Controls.Add(_Form_Opcje)
        Controls.Add(SS_Gorny)
        Controls.Add(SS_Dolny)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        _Form_Opcje.BringToFront()
        MyBase.OnLoad(e)
    End Sub

    Private Sub _Form_Opcje_Click(sender As Object, e As EventArgs) Handles _Form_Opcje.Click
        Using f As New Form_Parametry
            f.ShowDialog(Me)
        End Using
    End Sub

End Class

''' <summary>
''' Editor of the parameters registered with MyApp_Par_Dodatkowe.AddNew: name, value, group. Values
''' are read with Rejestr_Odczytaj; "Zapisz" writes the changed ones with Rejestr_Zapisz.
''' </summary>
Public Class Form_Parametry
    Inherits Form

    Public ReadOnly DGV As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                                  .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.CellSelect}
    Public ReadOnly Button_Zapisz As New Button With {.Text = "Zapisz", .Size = New Size(100, 28)}
    Public ReadOnly Button_Anuluj As New Button With {.Text = "Anuluj", .Size = New Size(100, 28)}
    Private ReadOnly _Stare As New List(Of String)

    Public Sub New()
        Text = "Parametry"
        Size = New Size(760, 520)
        StartPosition = FormStartPosition.CenterScreen
        Dim dol As New Panel With {.Dock = DockStyle.Bottom, .Height = 40}
        Button_Zapisz.Location = New Point(8, 6)
        Button_Anuluj.Location = New Point(116, 6)
        dol.Controls.Add(Button_Zapisz)
        dol.Controls.Add(Button_Anuluj)
        Controls.Add(DGV)
        Controls.Add(dol)
        CancelButton = Button_Anuluj

        DGV.Columns.Add("Nazwa", "Nazwa")
        DGV.Columns.Add("Wartosc", "Wartość")
        DGV.Columns.Add("Grupa", "Grupa")
        DGV.Columns(0).ReadOnly = True
        DGV.Columns(2).ReadOnly = True
        DGV.Columns(0).Width = 330
        AddHandler DGV.DataError, Sub(s, ev) ev.ThrowException = False

        For Each p As Par_Dodatkowy In MyApp_Par_Dodatkowe.Lista
            Dim w As String = Rejestr_Odczytaj(p.Nazwa, False).ToString
            _Stare.Add(w)
            Dim wartosc As DataGridViewCell = New DataGridViewTextBoxCell
            If p.Typ = Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Kombo AndAlso p.Elementy IsNot Nothing Then
                Dim k As New DataGridViewComboBoxCell
                k.Items.AddRange(p.Elementy)
                If Not k.Items.Contains(w) Then k.Items.Add(w)
                wartosc = k
            End If
            wartosc.Value = w
            Dim r As New DataGridViewRow
            r.Cells.AddRange(New DataGridViewTextBoxCell With {.Value = p.Nazwa}, wartosc, New DataGridViewTextBoxCell With {.Value = p.Grupa})
            DGV.Rows.Add(r)
        Next

        AddHandler Button_Zapisz.Click, AddressOf Zapisz
        AddHandler Button_Anuluj.Click, Sub() Close()
    End Sub

    Private Sub Zapisz(sender As Object, e As EventArgs)
        DGV.EndEdit()
        For i As Integer = 0 To DGV.Rows.Count - 1
            Dim w As String = DGV.Rows(i).Cells(1).Value & ""
            If w <> _Stare(i) Then Rejestr_Zapisz(DGV.Rows(i).Cells(0).Value.ToString, w, False)
        Next
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
