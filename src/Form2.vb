' Lets the user pick, from the active databases in CDN.Bazy, which ones are ticked, and edit the
' JK_ImportVAT_AUTO1 settings rows of the selected database. Ticks are restored from the "Wybrane
' bazy" registry value at load and written back on every click in the first column. Selecting a
' database row loads its settings into DGV_Ustawienia. When it has no settings rows, they are
' seeded from DGV_Par_Dodatkowe_Old and registry values. Saving deletes every row for that
' database and inserts one row per grid line, and _load keeps selection events from loading
' settings until Form2_Load ends.
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne

Public Class Form2
    ''' <summary>
    ''' Stays True until the end of Form2_Load, so DGV_SelectionChanged ignores the selection
    ''' changes raised while the grid is bound and its rows are ticked.
    ''' </summary>
    Dim _load As Boolean = True

    Private JK_Progres As New JK_Bibliotekax_4.JK_Progress
    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SS_Dolny.Visible = False
        SS_Gorny.Visible = True

        DGV.AutoGenerateColumns = False
        ' The progress window is shown only for version numbers 2 to 998, but JK_Progres_Ukryj
        ' further down is called in every case.
        If JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr > 1 And JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr < 999 Then
            JK_Bibliotekax_4.JK_Progres_Pokaz_Center_Form(Me, JK_Progres)
            My.Application.DoEvents()
        End If
        ' Only databases with Baz_Nieaktywna = 0 are listed, ordered by Baz_Nazwa, and saving
        ' stays disabled when the list is empty.
        DGV.DataSource = JK_Bibliotekax_4.Tabela_Select("Baz_Nazwa, Baz_NazwaBazy", "CDN.Bazy", "(Baz_Nieaktywna = 0)", "Baz_Nazwa", True, 0)
        Button_Zapisz.Enabled = (DGV.Rows.Count > 0)

        Dim buf As String()

        buf = Nothing
        If JK_Bibliotekax_4.JK_Rejestry.Rejestr_Czy_jest("Wybrane bazy", False) = True Then
            ' The stored value is split on "#", so "A#B" gives {"A", "B"}, and each row is then
            ' ticked only on an exact, case-sensitive match with its trimmed DGV_Baza value.
            buf = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Wybrane bazy", False).ToString.Trim.Split("#"c)
        End If

        If Not IsNothing(buf) Then
            If buf.Length > 0 Then
                For Each r As DataGridViewRow In DGV.Rows
                    My.Application.DoEvents()
                    ' Any exception while matching a row is swallowed, and that row is left
                    ' unticked.
                    Try
                        If Array.IndexOf(buf, JK_Bibliotekax_4.JK_Nothing(r.Cells("DGV_Baza").Value, "").ToString.Trim) > -1 Then
                            r.Cells("DGV_Check").Value = True
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End If
        End If
        DGV.Columns("DGV_Check_Lic").Visible = False
        JK_Bibliotekax_4.JK_Progres_Ukryj(JK_Progres)

        ' With no row selected after load, no settings are loaded until the user picks a database.
        DGV.ClearSelection()

        _load = False
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        Dim zapytanie_ As String
        Dim zapytanie_2_start, zapytanie_2_koniec As String

        If DGV.SelectedCells.Count > 0 Then
            ' All existing rows for the selected database are removed first, so the inserts below
            ' replace its settings rather than add to them; single quotes are doubled to fit
            ' inside the N'...' literals.
            zapytanie_ = "delete from JK_ImportVAT_AUTO1 where JK_ImportVAT_AUTO1_KNT = N'" & DGV.SelectedRows(0).Cells("DGV_Baza").Value.ToString.Trim.Replace("'", "''") & "'" & vbCrLf & vbCrLf
            JK_Bibliotekax_4.Tabela_WykonajPolecenie(zapytanie_, False, 0)
            ' The prefix ends inside an open N' for Opis, and each row appends its text columns
            ' plus String as an unquoted 1 or 0. For example, Opis "A's", Sprzedaz "X", Zakup "Y"
            ' and String True give values (N'DB',N'A''s',N'X',N'Y',1).
            zapytanie_2_start = "insert into JK_ImportVAT_AUTO1 (JK_ImportVAT_AUTO1_KNT, JK_ImportVAT_AUTO1_Opis, JK_ImportVAT_AUTO1_Sprzedaz, JK_ImportVAT_AUTO1_Zakup, JK_ImportVAT_AUTO1_String) values (N'" & DGV.SelectedRows(0).Cells("DGV_Baza").Value.ToString.Trim.Replace("'", "''") & "',N'"
            zapytanie_2_koniec = ")" & vbCrLf & vbCrLf
            For Each r As DataGridViewRow In DGV_Ustawienia.Rows
                zapytanie_ = zapytanie_2_start &
                             r.Cells("DGV_Ustawienia_Opis").Value.ToString.Replace("'", "''") & "',N'" &
                             r.Cells("DGV_Ustawienia_Sprzedaz").Value.ToString.Replace("'", "''") & "',N'" &
                             r.Cells("DGV_Ustawienia_Zakup").Value.ToString.Replace("'", "''") & "'," &
                             IIf(CBool(r.Cells("DGV_Ustawienia_String").Value), 1, 0) & zapytanie_2_koniec
                JK_Bibliotekax_4.Tabela_WykonajPolecenie(zapytanie_, False, 0)
            Next
            JK_Bibliotekax_4.JK_Komunikat(_Tlo.Tlo_Zielone, _Ikona.Info_inf, "Informacja",
                                          "|||Zapisano zmiany.", "",
                                          _Button_Ikona.OK_ok, "", _Button_Ikona.Brak, False, -1,
                                          DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
        End If
    End Sub

    Private Sub Button_Zamknij_Click(sender As Object, e As EventArgs) Handles Button_Zamknij.Click
        Me.Close()
    End Sub

    Private Sub DGV_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellClick
        Dim s_ As String
        ' Only clicks on column 0 of a data row toggle the tick. The header row, with index -1, is
        ' skipped. The whole list is then rebuilt and stored, so ticks on A and C store "A#C".
        If (e.RowIndex >= 0) And e.ColumnIndex = 0 Then
            DGV.Rows(e.RowIndex).Cells(0).Value = Not DGV.Rows(e.RowIndex).Cells(0).Value
            s_ = ""
            For Each r As DataGridViewRow In DGV.Rows
                If r.Cells("DGV_Check").Value = True Then
                    s_ = s_ & IIf(s_.Trim <> "", "#", "") & r.Cells("DGV_Baza").Value
                End If
            Next
            JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("Wybrane bazy", s_, False)
        End If
    End Sub

    Private Sub Button_CheckAll_Click(sender As Object, e As EventArgs) Handles Button_CheckAll.Click
        ' Ticks changed here are not written to the registry until the next click in column 0.
        For Each r As DataGridViewRow In DGV.Rows
            r.Cells(0).Value = True
        Next
    End Sub

    Private Sub Button_unCheckAll_Click(sender As Object, e As EventArgs) Handles Button_unCheckAll.Click
        For Each r As DataGridViewRow In DGV.Rows
            r.Cells(0).Value = False
        Next
    End Sub
    Private Sub Button_Kopiuj_Z_Konf_Click(sender As Object, e As EventArgs) Handles Button_Kopiuj_Z_Konf.Click
        ' The existing settings are replaced only when the dialog returns Button2_Pierwszy.
        If JK_Bibliotekax_4.JK_Komunikat(_Tlo.Tlo_Pomaranczowe, _Ikona.Cross_gre, "Uwaga",
                                      "||Kopiowanie ustawień z konfiguracji skasuje Twoje ustawienia dla tego klienta!",
                                      "Kontynułuj",
                                      _Button_Ikona.OK_ok,
                                      "Anuluj",
                                      _Button_Ikona.Cancel_no,
                                      True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing) = JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat_DialogResult_Enum.Button2_Pierwszy Then
            Kopiuj_Z_Konfiguracji()
        End If
    End Sub

    ''' <summary>
    ''' Replaces the selected database's settings with one row per DGV_Par_Dodatkowe_Old item. Its
    ''' first element becomes Opis, the registry value stored under that name fills both Sprzedaz
    ''' and Zakup, and String is fixed to 0 by ",0)". The grid is then reloaded.
    ''' </summary>
    Private Sub Kopiuj_Z_Konfiguracji()
        Dim zapytanie_ As String
        Dim zapytanie_2_start, zapytanie_2_koniec As String

        If DGV.SelectedCells.Count > 0 Then
            zapytanie_ = "delete from JK_ImportVAT_AUTO1 where JK_ImportVAT_AUTO1_KNT = N'" & DGV.SelectedRows(0).Cells("DGV_Baza").Value.ToString.Trim.Replace("'", "''") & "'" & vbCrLf & vbCrLf
            JK_Bibliotekax_4.Tabela_WykonajPolecenie(zapytanie_, False, 0)
            zapytanie_2_start = "insert into JK_ImportVAT_AUTO1 (JK_ImportVAT_AUTO1_KNT, JK_ImportVAT_AUTO1_Opis, JK_ImportVAT_AUTO1_Sprzedaz, JK_ImportVAT_AUTO1_Zakup, JK_ImportVAT_AUTO1_String) values (N'" & DGV.SelectedRows(0).Cells("DGV_Baza").Value.ToString.Trim.Replace("'", "''") & "',N'"
            zapytanie_2_koniec = ",0)" & vbCrLf & vbCrLf
            For Each r In JK_Bibliotekax_4.JK_Module1.DGV_Par_Dodatkowe_Old
                zapytanie_ = zapytanie_2_start & CStr(r(0)).Replace("'", "''") & "',N'" &
                             JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj(CStr(r(0)), False).ToString.Replace("'", "''") & "',N'" &
                             JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj(CStr(r(0)), False).ToString.Replace("'", "''") & "'" &
                             zapytanie_2_koniec
                JK_Bibliotekax_4.Tabela_WykonajPolecenie(zapytanie_, False, 0)
            Next
            Wczytaj_Ustawienia()
        End If
    End Sub

    Private Sub DGV_SelectionChanged(sender As Object, e As EventArgs) Handles DGV.SelectionChanged
        If _load = True Then Exit Sub

        ' The copy button is disabled and the settings grid emptied first, so both stay that way
        ' when no database is selected.
        Button_Kopiuj_Z_Konf.Enabled = False
        DGV_Ustawienia.DataSource = Nothing
        If DGV.RowCount > 0 Then
            If DGV.SelectedCells.Count > 0 Then
                Button_Kopiuj_Z_Konf.Enabled = True

                Wczytaj_Ustawienia()

                ' A database with no settings rows is seeded at once, without the confirmation
                ' dialog.
                If DGV_Ustawienia.Rows.Count = 0 Then Kopiuj_Z_Konfiguracji()
            End If
        End If
    End Sub

    Private Sub Wczytaj_Ustawienia()
        Dim tabela As DataTable
        ' Reads every settings row stored for the selected database.
        tabela = JK_Bibliotekax_4.Tabela_Select("*", "JK_ImportVAT_AUTO1", "JK_ImportVAT_AUTO1_KNT = N'" & DGV.SelectedRows(0).Cells("DGV_Baza").Value.ToString.Trim.Replace("'", "''") & "'", "", False, 0)
        DGV_Ustawienia.AutoGenerateColumns = False
        ' Rows are added by position, so the order Opis, Sprzedaz, Zakup, String must match
        ' DGV_Ustawienia's columns, and manual Rows.Add needs the grid unbound, which
        ' DGV_SelectionChanged ensures by clearing its DataSource.
        DGV_Ustawienia.Rows.Clear()

        For Each r As DataRow In tabela.Rows
            DGV_Ustawienia.Rows.Add(r("JK_ImportVAT_AUTO1_Opis"),
                                    r("JK_ImportVAT_AUTO1_Sprzedaz"),
                                    r("JK_ImportVAT_AUTO1_Zakup"),
                                    r("JK_ImportVAT_AUTO1_String"))
        Next
    End Sub

    Private Sub DGV_Ustawienia_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_Ustawienia.CellClick

    End Sub

    Private Sub DGV_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellContentClick

    End Sub
End Class
