' Stands in for the maker's shared library: the list of companies to import into.
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne

Public Module JK_Wielofirmowosc_Module

    ''' <summary>
    ''' Fills the form's ComboBox_Bazy_Wielofirmowosc with "Baz_Nazwa;Baz_NazwaBazy" of the active
    ''' companies: those ticked in the setting "Wybrane bazy" ('#'-separated) when any are ticked,
    ''' all of them otherwise. Selects the first.
    ''' </summary>
    Public Sub JK_OPT_Wielofirmowosc(_Forma As Form, _Par As Boolean)
        Dim znalezione() As Control = _Forma.Controls.Find("ComboBox_Bazy_Wielofirmowosc", True)
        If znalezione.Length = 0 Then Exit Sub
        Dim combo As ComboBox = CType(znalezione(0), ComboBox)

        Dim wybrane As New List(Of String)
        For Each s As String In Rejestr_Odczytaj("Wybrane bazy", False).ToString.Split("#"c)
            If s.Trim <> "" Then wybrane.Add(s.Trim)
        Next

        combo.DataSource = Nothing
        combo.Items.Clear()
        Try
            Dim dt As DataTable = SQL_Tabela("SELECT baz_nazwa, baz_nazwabazy FROM cdn.bazy WHERE baz_nieaktywna = 0 ORDER BY baz_nazwa")
            For Each r As DataRow In dt.Rows
                Dim nazwa As String = (r("baz_nazwa") & "").Trim
                If wybrane.Count = 0 OrElse wybrane.Contains(nazwa) Then combo.Items.Add(nazwa & ";" & (r("baz_nazwabazy") & "").Trim)
            Next
        Catch ex As Exception
            JK_Komunikat(_Tlo._Red, _Ikona.Blad, "Błąd", "|Nie odczytano listy firm (cdn.bazy).||" & ex.Message, "", _Button_Ikona.OK, "", , False)
        End Try
        If combo.Items.Count > 0 Then combo.SelectedIndex = 0
    End Sub

End Module
