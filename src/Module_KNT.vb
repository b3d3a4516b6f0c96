' Holds the import settings as module-wide strings, most of them names of columns in the imported
' data rows, and uses them to find or create the counterparty for a row. The settings come either
' from stored program settings or, when the licence version number is above 1, from rows of the
' JK_ImportVAT_AUTO1 table for the chosen company and for the sale or purchase side. Both load
' paths turn '.' into '#' in every value except the two mapping texts, which are split on ';' and
' then on '#' into lists of string arrays. Oddaj_KNT looks the counterparty up by acronym and/or
' NIP as the form's options say, and falls back to Dodaj_KNT, which creates a new one in a fresh
' session or, when that fails or creation is switched off, returns the !NIEOKREŚLONY! record
' filled from the row. The lookup functions read the module fields, so a load routine has to run
' first, and __Podmiot_Wartosc and __Podmiot_Nazwa_Wartosc, used as the acronym and the name, need
' to be set for the row before the call.
Imports JK_Bibliotekax_4

Module Module_KNT
    ''' <summary>
    ''' Late-bound counterparty collection taken from sesja_KNT; Dodaj_KNT replaces it on every call
    ''' before adding a new record to it.
    ''' </summary>
    Public Podmioty As Object
    Public excelConnection As OleDb.OleDbConnection
    Public connectionString As String
    ''' <summary>
    ''' Used as the acronym of a created counterparty when the NIP is empty or rejected, and quoted
    ''' in status messages; the settings branch of Odczytaj_Parametry_Kolumn resets it and the name
    ''' below to "".
    ''' </summary>
    Public __Podmiot_Wartosc As String = ""
    Public __Podmiot_Nazwa_Wartosc As String = ""

    ''' <summary>
    ''' Session used to create and save counterparties; Dodaj_KNT and Uzyj_KNT_Nieokreslony each
    ''' overwrite it with a new session, so an object fetched through an older session is not tied
    ''' to the current one.
    ''' </summary>
    Public sesja_KNT As CDNBase.AdoSession
    'do mapowania rodzaju zakupu
    Public __Rodzaj_zakupu_Mapowanie As New ArrayList
    'do mapowania sposobu rozliczenia
    Public __Sposob_rozliczenia_Mapowanie As New ArrayList
    ''' <summary>
    ''' Shared table declared with an instance at module start; nothing in this module fills or
    ''' reads it.
    ''' </summary>
    Public _DataTable As New DataTable

    ''' <summary>
    ''' Only the database branch of Odczytaj_Parametry_Kolumn assigns the two sheet settings;
    ''' Wczytaj_Zmienne_Publiczne and the settings branch leave them as they were.
    ''' </summary>
    Public __Arkusz_przychodowy As String
    Public __Arkusz_kosztowy As String
    Public __JPK_FA As String
    ''' <summary>
    ''' Read trimmed and without the '.' to '#' step, and only by Wczytaj_Zmienne_Publiczne; the
    ''' settings key itself lists the four accepted codes 1 to 4.
    ''' </summary>
    Public __Sortowanie As String

    'wczytywanie firm w KSH
    Public __Podmiot_pom() As String
    ''' <summary>
    ''' Both arrays hold one element per ';'-separated part of the Podmiot and Podmiot_Nazwa
    ''' settings; Wczytaj_Zmienne_Publiczne does not fill them, only Odczytaj_Parametry_Kolumn does.
    ''' </summary>
    Public __Podmiot_Nazwa_pom() As String

    ''' <summary>
    ''' Each address setting is a column name of the data row, or "BRAK" (any case, surrounding
    ''' spaces ignored) to leave that address field untouched when a counterparty is built.
    ''' </summary>
    Public __Podmiot_Ulica As String
    Public __Podmiot_Kod_Pocztowy As String
    Public __Podmiot_Miasto As String
    Public __Podmiot_Kraj As String

    ''' <summary>
    ''' From here on each field holds one setting as loaded, normally a column name with its dots
    ''' already turned into '#'.
    ''' </summary>
    Public __Atrybut_KNT_ID As String
    Public __Atrybut_VAT_KNT_ID As String
    Public __Atrybut_KNT As String
    Public __Atrybut_DOK_ID As String
    Public __Atrybut_DOK As String
    Public __Kolumna_z_typem_dokumentu As String
    Public __Kolumna_z_wartoscia_Marzy As String
    Public __PLATNOSC_VAT_W_PLN As String
    Public __Waluta As String
    Public __Kategoria_P As String
    Public __Kategoria_K As String
    Public __Kategoria_P_stala As String
    Public __Kategoria_K_stala As String
    Public __Opis As String
    Public __Numer_Kosz As String
    Public __Numer_Przy As String
    Public __Rejestr As String
    Public __Inny_kurs_do_księgowania As String
    Public __Data_wystawienia As String
    Public __Data_sprzedazy As String
    Public __Data_wplywu As String
    Public __Data_zakupu As String
    Public __Termin As String
    Public __Korekta As String
    Public __Korekta_Numer As String

    Public __STAWKA_VAT As String
    Public __UWZ_W_PROPORCJI As String
    Public __ODLICZENIA_VAT As String
    Public __Status_VAT As String
    Public __Rodzaj_zakupu As String
    Public __Rodzaj_zakupu_Mapowanie_Tekst As String
    ''' <summary>
    ''' Raw ';'-separated parts of the mapping text, kept after parsing; each part becomes one
    ''' '#'-split array in __Rodzaj_zakupu_Mapowanie.
    ''' </summary>
    Public __Rodzaj_zakupu_Mapowanie_Wpisy() As String
    Public __NETTOWal As String
    Public __NettoSys As String
    Public __NettoSysDoVAT As String
    Public __VATWal As String
    Public __VATSys As String
    Public __VATSysDoVAT As String

    ''' <summary>
    ''' The per-rate sets (_0, _8, _23) are filled only from stored settings; the database branch of
    ''' Odczytaj_Parametry_Kolumn has no case for them, so there they keep whatever an earlier load
    ''' put in.
    ''' </summary>
    Public __NETTOWal_0 As String
    Public __NettoSys_0 As String
    Public __NettoSysDoVAT_0 As String
    Public __VATWal_0 As String
    Public __VATSys_0 As String
    Public __VATSysDoVAT_0 As String

    Public __NETTOWal_8 As String
    Public __NettoSys_8 As String
    Public __NettoSysDoVAT_8 As String
    Public __VATWal_8 As String
    Public __VATSys_8 As String
    Public __VATSysDoVAT_8 As String

    Public __NETTOWal_23 As String
    Public __NettoSys_23 As String
    Public __NettoSysDoVAT_23 As String
    Public __VATWal_23 As String
    Public __VATSys_23 As String
    Public __VATSysDoVAT_23 As String

    'do kasy
    Public __Kategoria_POS As String
    Public __Kategoria_POS2 As String
    'do kontrahenta
    Public __Nip As String
    ''' <summary>
    ''' Column holding the country code that prefixes the NIP, or "" / "BRAK" when none is used; the
    ''' settings paths turn "BRAK" into "", the database path stores it as given, which is why the
    ''' lookups test for both values.
    ''' </summary>
    Public __Nip_ISO As String

    Public __Forma_Platnosci As String

    Public __Sposob_rozliczenia As String
    Public __Sposob_rozliczenia_Mapowanie_Tekst As String
    ''' <summary>
    ''' Same layout as the purchase-kind mapping: raw ';' parts here, '#'-split arrays in
    ''' __Sposob_rozliczenia_Mapowanie.
    ''' </summary>
    Public __Sposob_rozliczenia_Mapowanie_Wpisy() As String
    Public __SprawdzDuplikatVATEx As String

    'nowe
    Public __KursL As String
    Public __DataKur As String

    ''' <summary>
    ''' Fills the fields from stored settings in one pass; it skips Podmiot, Podmiot_Nazwa and the
    ''' two sheet names, and only resets the two mapping lists to empty, because the parsing of the
    ''' mapping texts is done in Odczytaj_Parametry_Kolumn.
    ''' </summary>
    Public Sub Wczytaj_Zmienne_Publiczne()

        ' Every column-name value gets the same '.' to '#' step as in Odczytaj_Parametry_Kolumn,
        ' so both load paths produce values in the same form.
        __JPK_FA = JK_Rejestry.Rejestr_Odczytaj("JPK_FA <Tak/Nie>", False).ToString.Replace(".", "#")
        ' Trimmed so a value stored as " 2 " still compares equal to "2"; no dot replacement, as
        ' this is a code and not a column name.
        __Sortowanie = JK_Rejestry.Rejestr_Odczytaj("Sortowanie dokumentów <1 - KNT+DOK, 2 - DOK+KNT, 3 - D.OPER+DOK+KNT, 4 - D.OPER+KNT+DOK", False).ToString.Trim
        __Podmiot_Ulica = JK_Rejestry.Rejestr_Odczytaj("Podmiot_Ulica", False).ToString.Replace(".", "#")
        __Podmiot_Kod_Pocztowy = JK_Rejestry.Rejestr_Odczytaj("Podmiot_Kod_Pocztowy", False).ToString.Replace(".", "#")
        __Podmiot_Miasto = JK_Rejestry.Rejestr_Odczytaj("Podmiot_Miasto", False).ToString.Replace(".", "#")
        __Podmiot_Kraj = JK_Rejestry.Rejestr_Odczytaj("Podmiot_Kraj", False).ToString.Replace(".", "#")
        __Atrybut_KNT = JK_Rejestry.Rejestr_Odczytaj("Atrybut_KNT", False).ToString.Replace(".", "#")
        __Atrybut_KNT_ID = JK_Rejestry.Rejestr_Odczytaj("Atrybut_KNT_ID", False).ToString.Replace(".", "#")
        __Atrybut_VAT_KNT_ID = JK_Rejestry.Rejestr_Odczytaj("Atrybut_VAT_KNT_ID", False).ToString.Replace(".", "#")
        __Atrybut_DOK = JK_Rejestry.Rejestr_Odczytaj("Atrybut_DOK", False).ToString.Replace(".", "#")
        __Atrybut_DOK_ID = JK_Rejestry.Rejestr_Odczytaj("Atrybut_DOK_ID", False).ToString.Replace(".", "#")
        __Kolumna_z_typem_dokumentu = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z typem dokumentu", False).ToString.Replace(".", "#")
        __Kolumna_z_wartoscia_Marzy = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z wartością marży", False).ToString.Replace(".", "#")
        __PLATNOSC_VAT_W_PLN = JK_Rejestry.Rejestr_Odczytaj("PLATNOSC_VAT_W_PLN", False).ToString.Replace(".", "#")
        __Waluta = JK_Rejestry.Rejestr_Odczytaj("Waluta", False).ToString.Replace(".", "#")
        __Kategoria_P = JK_Rejestry.Rejestr_Odczytaj("Kategoria_P", False).ToString.Replace(".", "#")
        __Kategoria_K = JK_Rejestry.Rejestr_Odczytaj("Kategoria_K", False).ToString.Replace(".", "#")
        __Kategoria_P_stala = JK_Rejestry.Rejestr_Odczytaj("Kategoria_P_stala", False).ToString.Replace(".", "#")
        __Kategoria_K_stala = JK_Rejestry.Rejestr_Odczytaj("Kategoria_K_stala", False).ToString.Replace(".", "#")
        __Opis = JK_Rejestry.Rejestr_Odczytaj("Opis", False).ToString.Replace(".", "#")
        __Numer_Kosz = JK_Rejestry.Rejestr_Odczytaj("Numer dok koszty", False).ToString.Replace(".", "#")
        __Numer_Przy = JK_Rejestry.Rejestr_Odczytaj("Numer dok przychody", False).ToString.Replace(".", "#")
        __Rejestr = JK_Rejestry.Rejestr_Odczytaj("Rejestr", False).ToString.Replace(".", "#")
        __Inny_kurs_do_księgowania = JK_Rejestry.Rejestr_Odczytaj("Inny_kurs_do_księgowania", False).ToString.Replace(".", "#")

        __Data_wystawienia = JK_Rejestry.Rejestr_Odczytaj("Data_wystawienia", False).ToString.Replace(".", "#")
        __Data_sprzedazy = JK_Rejestry.Rejestr_Odczytaj("Data_sprzedazy", False).ToString.Replace(".", "#")
        __Data_wplywu = JK_Rejestry.Rejestr_Odczytaj("Data_wpływu", False).ToString.Replace(".", "#")
        __Data_zakupu = JK_Rejestry.Rejestr_Odczytaj("Data_zakupu", False).ToString.Replace(".", "#")
        __Termin = JK_Rejestry.Rejestr_Odczytaj("Termin", False).ToString.Replace(".", "#")
        __Korekta = JK_Rejestry.Rejestr_Odczytaj("Korekta", False).ToString.Replace(".", "#")
        __Korekta_Numer = JK_Rejestry.Rejestr_Odczytaj("Korekta_Numer", False).ToString.Replace(".", "#")

        __STAWKA_VAT = JK_Rejestry.Rejestr_Odczytaj("STAWKA_VAT", False).ToString.Replace(".", "#")
        __UWZ_W_PROPORCJI = JK_Rejestry.Rejestr_Odczytaj("UWZ_W_PROPORCJI", False).ToString.Replace(".", "#")
        __ODLICZENIA_VAT = JK_Rejestry.Rejestr_Odczytaj("ODLICZENIA_VAT", False).ToString.Replace(".", "#")
        __Status_VAT = JK_Rejestry.Rejestr_Odczytaj("Status_VAT", False).ToString.Replace(".", "#")
        __Rodzaj_zakupu = JK_Rejestry.Rejestr_Odczytaj("Rodzaj_zakupu", False).ToString.Replace(".", "#")
        ' Mapping text is read raw, without the '.' to '#' step, so a dot inside an entry is not
        ' later taken as a '#' separator.
        __Rodzaj_zakupu_Mapowanie_Tekst = JK_Rejestry.Rejestr_Odczytaj("Rodzaj_zakupu_Mapowanie", False).ToString
        ' A fresh empty list drops pairs parsed by an earlier load; this routine does not parse
        ' the text, so the list stays empty until Odczytaj_Parametry_Kolumn runs.
        __Rodzaj_zakupu_Mapowanie = New ArrayList
        __NETTOWal = JK_Rejestry.Rejestr_Odczytaj("NETTOWal", False).ToString.Replace(".", "#")
        __NettoSys = JK_Rejestry.Rejestr_Odczytaj("NettoSys", False).ToString.Replace(".", "#")
        __NettoSysDoVAT = JK_Rejestry.Rejestr_Odczytaj("NettoSysDoVAT", False).ToString.Replace(".", "#")
        __VATWal = JK_Rejestry.Rejestr_Odczytaj("VATWal", False).ToString.Replace(".", "#")
        __VATSys = JK_Rejestry.Rejestr_Odczytaj("VATSys", False).ToString.Replace(".", "#")
        __VATSysDoVAT = JK_Rejestry.Rejestr_Odczytaj("VATSysDoVAT", False).ToString.Replace(".", "#")

        __NETTOWal_0 = JK_Rejestry.Rejestr_Odczytaj("NETTOWal_0", False).ToString.Replace(".", "#")
        __NettoSys_0 = JK_Rejestry.Rejestr_Odczytaj("NettoSys_0", False).ToString.Replace(".", "#")
        __NettoSysDoVAT_0 = JK_Rejestry.Rejestr_Odczytaj("NettoSysDoVAT_0", False).ToString.Replace(".", "#")
        __VATWal_0 = JK_Rejestry.Rejestr_Odczytaj("VATWal_0", False).ToString.Replace(".", "#")
        __VATSys_0 = JK_Rejestry.Rejestr_Odczytaj("VATSys_0", False).ToString.Replace(".", "#")
        __VATSysDoVAT_0 = JK_Rejestry.Rejestr_Odczytaj("VATSysDoVAT_0", False).ToString.Replace(".", "#")

        __NETTOWal_8 = JK_Rejestry.Rejestr_Odczytaj("NETTOWal_8", False).ToString.Replace(".", "#")
        __NettoSys_8 = JK_Rejestry.Rejestr_Odczytaj("NettoSys_8", False).ToString.Replace(".", "#")
        __NettoSysDoVAT_8 = JK_Rejestry.Rejestr_Odczytaj("NettoSysDoVAT_8", False).ToString.Replace(".", "#")
        __VATWal_8 = JK_Rejestry.Rejestr_Odczytaj("VATWal_8", False).ToString.Replace(".", "#")
        __VATSys_8 = JK_Rejestry.Rejestr_Odczytaj("VATSys_8", False).ToString.Replace(".", "#")
        __VATSysDoVAT_8 = JK_Rejestry.Rejestr_Odczytaj("VATSysDoVAT_8", False).ToString.Replace(".", "#")

        __NETTOWal_23 = JK_Rejestry.Rejestr_Odczytaj("NETTOWal_23", False).ToString.Replace(".", "#")
        __NettoSys_23 = JK_Rejestry.Rejestr_Odczytaj("NettoSys_23", False).ToString.Replace(".", "#")
        __NettoSysDoVAT_23 = JK_Rejestry.Rejestr_Odczytaj("NettoSysDoVAT_23", False).ToString.Replace(".", "#")
        __VATWal_23 = JK_Rejestry.Rejestr_Odczytaj("VATWal_23", False).ToString.Replace(".", "#")
        __VATSys_23 = JK_Rejestry.Rejestr_Odczytaj("VATSys_23", False).ToString.Replace(".", "#")
        __VATSysDoVAT_23 = JK_Rejestry.Rejestr_Odczytaj("VATSysDoVAT_23", False).ToString.Replace(".", "#")

        __Kategoria_POS = JK_Rejestry.Rejestr_Odczytaj("Kategoria_POS", False).ToString.Replace(".", "#")
        __Kategoria_POS2 = JK_Rejestry.Rejestr_Odczytaj("Kategoria_POS2", False).ToString.Replace(".", "#")
        __Nip = JK_Rejestry.Rejestr_Odczytaj("NIP", False).ToString.Replace(".", "#")
        __Nip_ISO = JK_Rejestry.Rejestr_Odczytaj("NIP kraj ISO", False).ToString.Replace(".", "#")
        ' "BRAK" in any case or with padding is stored as "", so later code that only tests for ""
        ' treats it as not configured.
        If __Nip_ISO.Trim.ToUpper = "BRAK" Then __Nip_ISO = ""
        __Forma_Platnosci = JK_Rejestry.Rejestr_Odczytaj("Forma_Platnosci", False).ToString.Replace(".", "#")

        __Sposob_rozliczenia = JK_Rejestry.Rejestr_Odczytaj("Sposob_rozliczenia", False).ToString.Replace(".", "#")
        __Sposob_rozliczenia_Mapowanie_Tekst = JK_Rejestry.Rejestr_Odczytaj("Sposob_rozliczenia_Mapowanie", False).ToString
        __Sposob_rozliczenia_Mapowanie = New ArrayList
        __SprawdzDuplikatVATEx = JK_Rejestry.Rejestr_Odczytaj("Sprawdz_Duplikat_VAT", False).ToString.Replace(".", "#")

        'nowe
        __KursL = JK_Rejestry.Rejestr_Odczytaj("KursL", False).ToString.Replace(".", "#")
        __DataKur = JK_Rejestry.Rejestr_Odczytaj("DataKur", False).ToString.Replace(".", "#")
    End Sub

    ''' <summary>
    ''' Loads the column settings for the sale side (Czy_Sprzedaz True) or purchase side, returning
    ''' False when the database branch finds no rows for the company or hits an error outside the
    ''' per-field handlers; per-field parse errors are written to the status window instead of
    ''' stopping the load.
    ''' </summary>
    Public Function Odczytaj_Parametry_Kolumn(Czy_Sprzedaz As Boolean) As Boolean

        ' Licence version above 1 reads per-company settings from the database table; otherwise
        ' every value comes from stored settings as in Wczytaj_Zmienne_Publiczne.
        If JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr > 1 Then

            ' The company key is the combo box text up to its first ';' with apostrophes doubled
            ' for the SQL literal; for example "FIRMA1;opis" gives the filter
            ' JK_ImportVAT_AUTO1_KNT = 'FIRMA1'.
            Dim pomDT As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("*", "JK_ImportVAT_AUTO1", "JK_ImportVAT_AUTO1_KNT = '" & Form1.ComboBox_Bazy_Wielofirmowosc.Text.Split(";"c)(0).Replace("'", "''") & "'", "", False, 0)

            ' With no rows the user sees an error box and the function returns False without
            ' touching any field.
            If pomDT.Rows.Count = 0 Then
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Komunikat,
                                           JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Blad, "Błąd", "|||Prawdopodobnie błędnie określono parametry w konfiguracji bazy klienta!", "",
                                           JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Potwierdz, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak,
                                           True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Return False
            End If

            ' Declared outside the Try so the outer Catch can report which setting and value were
            ' being handled.
            Dim PomWartosc As String = ""
            Dim PomNazwa As String = ""

            Try
                For Each pomTR As DataRow In pomDT.Rows

                    ' Each row carries both a sale and a purchase value; the flag picks one
                    ' column, and the description column names the setting.
                    If Czy_Sprzedaz Then
                        PomWartosc = pomTR("JK_ImportVAT_AUTO1_Sprzedaz").ToString.Replace(".", "#")
                    Else
                        PomWartosc = pomTR("JK_ImportVAT_AUTO1_Zakup").ToString.Replace(".", "#")
                    End If

                    ' Converting the description to a String fails on a database null, and that
                    ' failure lands in the outer Catch with the previous row's name and value
                    ' still shown.
                    PomNazwa = pomTR("JK_ImportVAT_AUTO1_Opis")

                    ' Names must match exactly, including case and Polish letters; unknown names
                    ' are ignored, a name that appears twice ends with the value of the later row,
                    ' and a setting with no row keeps its earlier value.
                    Select Case PomNazwa
                        Case "Arkusz przychodowy"
                            __Arkusz_przychodowy = PomWartosc
                        Case "Arkusz kosztowy"
                            __Arkusz_kosztowy = PomWartosc
                        Case "Podmiot"
                            Try
                                ' Splitting yields at least one element; an empty value gives a
                                ' one-element array holding "".
                                __Podmiot_pom = PomWartosc.Trim.Split(";"c)
                            Catch ex As Exception
                                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd w zapisie konfiguracji pola: Podmiot; " & ex.Message, False, "", False, False)
                                ' Only a status message is written here; the loop carries on with
                                ' the next row.
                                Odczytaj_Parametry_Kolumn = False
                            End Try
                        Case "Podmiot_Nazwa"
                            Try
                                __Podmiot_Nazwa_pom = PomWartosc.Trim.Split(";"c)
                            Catch ex As Exception
                                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd w zapisie konfiguracji pola: Podmiot_Nazwa; " & ex.Message, False, "", False, False)
                                Odczytaj_Parametry_Kolumn = False
                            End Try
                        Case "JPK_FA <Tak/Nie>"
                            __JPK_FA = PomWartosc
                        Case "Podmiot_Ulica"
                            __Podmiot_Ulica = PomWartosc
                        Case "Podmiot_Kod_Pocztowy"
                            __Podmiot_Kod_Pocztowy = PomWartosc
                        Case "Podmiot_Miasto"
                            __Podmiot_Miasto = PomWartosc
                        Case "Podmiot_Kraj"
                            __Podmiot_Kraj = PomWartosc
                        Case "Atrybut_KNT"
                            __Atrybut_KNT = PomWartosc
                        Case "Atrybut_KNT_ID"
                            __Atrybut_KNT_ID = PomWartosc
                        Case "Atrybut_VAT_KNT_ID"
                            __Atrybut_VAT_KNT_ID = PomWartosc
                        Case "Atrybut_DOK"
                            __Atrybut_DOK = PomWartosc
                        Case "Atrybut_DOK_ID"
                            __Atrybut_DOK_ID = PomWartosc
                        Case "Nazwa kolumny z typem dokumentu"
                            __Kolumna_z_typem_dokumentu = PomWartosc
                        Case "Nazwa kolumny z wartością marży"
                            __Kolumna_z_wartoscia_Marzy = PomWartosc
                        Case "PLATNOSC_VAT_W_PLN"
                            __PLATNOSC_VAT_W_PLN = PomWartosc
                        Case "Waluta"
                            __Waluta = PomWartosc
                        Case "Kategoria_P"
                            __Kategoria_P = PomWartosc
                        Case "Kategoria_K"
                            __Kategoria_K = PomWartosc
                        Case "Kategoria_P_stala"
                            __Kategoria_P_stala = PomWartosc
                        Case "Kategoria_K_stala"
                            __Kategoria_K_stala = PomWartosc
                        Case "Opis"
                            __Opis = PomWartosc
                        Case "Numer dok koszty"
                            __Numer_Kosz = PomWartosc
                        Case "Numer dok przychody"
                            __Numer_Przy = PomWartosc
                        Case "Rejestr"
                            __Rejestr = PomWartosc
                        Case "Inny_kurs_do_księgowania"
                            __Inny_kurs_do_księgowania = PomWartosc

                        Case "Data_wystawienia"
                            __Data_wystawienia = PomWartosc
                        Case "Data_sprzedazy"
                            __Data_sprzedazy = PomWartosc
                        Case "Data_wpływu"
                            __Data_wplywu = PomWartosc
                        Case "Data_zakupu"
                            __Data_zakupu = PomWartosc
                        Case "Termin"
                            __Termin = PomWartosc
                        Case "Korekta"
                            __Korekta = PomWartosc
                        Case "Korekta_Numer"
                            __Korekta_Numer = PomWartosc

                        Case "STAWKA_VAT"
                            __STAWKA_VAT = PomWartosc
                        Case "UWZ_W_PROPORCJI"
                            __UWZ_W_PROPORCJI = PomWartosc
                        Case "ODLICZENIA_VAT"
                            __ODLICZENIA_VAT = PomWartosc
                        Case "Status_VAT"
                            __Status_VAT = PomWartosc
                        Case "Rodzaj_zakupu"
                            __Rodzaj_zakupu = PomWartosc
                        Case "Rodzaj_zakupu_Mapowanie"
                            ' Read again without '.' turned into '#', as the settings path
                            ' does, so a dot in a mapping entry is no extra split point below.
                            __Rodzaj_zakupu_Mapowanie_Tekst = pomTR(IIf(Czy_Sprzedaz, "JK_ImportVAT_AUTO1_Sprzedaz", "JK_ImportVAT_AUTO1_Zakup")).ToString
                            ' A new list per load, so parsing again does not append to pairs from
                            ' the previous company or side.
                            __Rodzaj_zakupu_Mapowanie = New ArrayList

                            Try
                                ' Example: "A#1;B#2" gives two arrays {"A","1"} and {"B","2"}; an
                                ' empty text gives one array {""}, so consumers can meet a single
                                ' empty entry.
                                __Rodzaj_zakupu_Mapowanie_Wpisy = __Rodzaj_zakupu_Mapowanie_Tekst.Split(";"c)
                                For Each m1 In __Rodzaj_zakupu_Mapowanie_Wpisy
                                    __Rodzaj_zakupu_Mapowanie.Add(m1.Split("#"c))
                                Next
                            Catch ex As Exception
                                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd w zapisie konfiguracji pola: Rodzaj_zakupu_Mapowanie; " & ex.Message, False, "", False, False)
                                Odczytaj_Parametry_Kolumn = False
                            End Try
                        Case "NETTOWal"
                            __NETTOWal = PomWartosc
                        Case "NettoSys"
                            __NettoSys = PomWartosc
                        Case "NettoSysDoVAT"
                            __NettoSysDoVAT = PomWartosc
                        Case "VATWal"
                            __VATWal = PomWartosc
                        Case "VATSys"
                            __VATSys = PomWartosc
                        Case "VATSysDoVAT"
                            __VATSysDoVAT = PomWartosc
                        Case "Kategoria_POS"
                            __Kategoria_POS = PomWartosc
                        Case "Kategoria_POS2"
                            __Kategoria_POS2 = PomWartosc
                        Case "NIP"
                            __Nip = PomWartosc
                        Case "NIP kraj ISO"
                            ' Stored as read; unlike the settings path, "BRAK" is not turned into
                            ' "" here.
                            __Nip_ISO = PomWartosc
                        Case "Forma_Platnosci"
                            __Forma_Platnosci = PomWartosc
                        Case "Sposob_rozliczenia"
                            __Sposob_rozliczenia = PomWartosc
                        Case "Sposob_rozliczenia_Mapowanie"
                            ' Read raw for the same reason as the purchase-kind mapping: the text
                            ' is split on '#' just below, so dots must not be turned into
                            ' separators.
                            __Sposob_rozliczenia_Mapowanie_Tekst = pomTR(IIf(Czy_Sprzedaz, "JK_ImportVAT_AUTO1_Sprzedaz", "JK_ImportVAT_AUTO1_Zakup")).ToString

                            __Sposob_rozliczenia_Mapowanie = New ArrayList
                            Try
                                __Sposob_rozliczenia_Mapowanie_Wpisy = __Sposob_rozliczenia_Mapowanie_Tekst.Split(";"c)
                                For Each mn In __Sposob_rozliczenia_Mapowanie_Wpisy
                                    __Sposob_rozliczenia_Mapowanie.Add(mn.Split("#"c))
                                Next

                            Catch ex As Exception
                                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd w zapisie konfiguracji pola: Sposob_rozliczenia_Mapowanie; " & ex.Message, False, "", False, False)
                                Odczytaj_Parametry_Kolumn = False
                            End Try
                        Case "Sprawdz_Duplikat_VAT"
                            __SprawdzDuplikatVATEx = PomWartosc
                        Case "KursL"
                            __KursL = PomWartosc
                        Case "DataKur"
                            __DataKur = PomWartosc
                    End Select

                Next

                ' Reached after every row has been routed, whether or not a per-field handler
                ' logged an error.
                Return True
            Catch ex As Exception
                ' The message names the function and the setting and value in progress, then the
                ' exception text; nothing set before the failure is rolled back.
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Komunikat,
                                           JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Blad, "Błąd!", "funkcja => Odczytaj_Parametry_Kolumn|" &
                                           "pole: " & PomNazwa & "|wartość: " & PomWartosc & "||" & ex.Message, "",
                                           JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Potwierdz, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak,
                                           True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Return False
            End Try

        Else

            ' Settings branch: each value is read from stored settings in the same way as in
            ' Wczytaj_Zmienne_Publiczne, with Podmiot and Podmiot_Nazwa also split here.
            __JPK_FA = JK_Rejestry.Rejestr_Odczytaj("JPK_FA <Tak/Nie>", False).ToString.Replace(".", "#")

            Try
                ' Same ';' split as on the database path; the value gets the '.' to '#' step
                ' first.
                __Podmiot_pom = JK_Rejestry.Rejestr_Odczytaj("Podmiot", False).ToString.Replace(".", "#").Trim.Split(";"c)
            Catch ex As Exception
                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd w zapisie konfiguracji pola: Podmiot; " & ex.Message, False, "", False, False)
                Odczytaj_Parametry_Kolumn = False
            End Try

            Try
                __Podmiot_Nazwa_pom = JK_Rejestry.Rejestr_Odczytaj("Podmiot_Nazwa", False).ToString.Replace(".", "#").Trim.Split(";"c)
            Catch ex As Exception
                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd w zapisie konfiguracji pola: Podmiot_Nazwa; " & ex.Message, False, "", False, False)
                Odczytaj_Parametry_Kolumn = False
            End Try

            ' Cleared so no acronym or name left over from an earlier row can leak into a
            ' counterparty built before they are set again.
            __Podmiot_Wartosc = ""
            __Podmiot_Nazwa_Wartosc = ""

            __Podmiot_Ulica = JK_Rejestry.Rejestr_Odczytaj("Podmiot_Ulica", False).ToString.Replace(".", "#")
            __Podmiot_Kod_Pocztowy = JK_Rejestry.Rejestr_Odczytaj("Podmiot_Kod_Pocztowy", False).ToString.Replace(".", "#")
            __Podmiot_Miasto = JK_Rejestry.Rejestr_Odczytaj("Podmiot_Miasto", False).ToString.Replace(".", "#")
            __Podmiot_Kraj = JK_Rejestry.Rejestr_Odczytaj("Podmiot_Kraj", False).ToString.Replace(".", "#")

            __Atrybut_KNT = JK_Rejestry.Rejestr_Odczytaj("Atrybut_KNT", False).ToString.Replace(".", "#")
            __Atrybut_KNT_ID = JK_Rejestry.Rejestr_Odczytaj("Atrybut_KNT_ID", False).ToString.Replace(".", "#")
            __Atrybut_VAT_KNT_ID = JK_Rejestry.Rejestr_Odczytaj("Atrybut_VAT_KNT_ID", False).ToString.Replace(".", "#")
            __Atrybut_DOK = JK_Rejestry.Rejestr_Odczytaj("Atrybut_DOK", False).ToString.Replace(".", "#")
            __Atrybut_DOK_ID = JK_Rejestry.Rejestr_Odczytaj("Atrybut_DOK_ID", False).ToString.Replace(".", "#")
            __Kolumna_z_typem_dokumentu = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z typem dokumentu", False).ToString.Replace(".", "#")
            __Kolumna_z_wartoscia_Marzy = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z wartością marży", False).ToString.Replace(".", "#")
            __PLATNOSC_VAT_W_PLN = JK_Rejestry.Rejestr_Odczytaj("PLATNOSC_VAT_W_PLN", False).ToString.Replace(".", "#")
            __Waluta = JK_Rejestry.Rejestr_Odczytaj("Waluta", False).ToString.Replace(".", "#")
            __Kategoria_P = JK_Rejestry.Rejestr_Odczytaj("Kategoria_P", False).ToString.Replace(".", "#")
            __Kategoria_K = JK_Rejestry.Rejestr_Odczytaj("Kategoria_K", False).ToString.Replace(".", "#")
            __Kategoria_P_stala = JK_Rejestry.Rejestr_Odczytaj("Kategoria_P_stala", False).ToString.Replace(".", "#")
            __Kategoria_K_stala = JK_Rejestry.Rejestr_Odczytaj("Kategoria_K_stala", False).ToString.Replace(".", "#")
            __Opis = JK_Rejestry.Rejestr_Odczytaj("Opis", False).ToString.Replace(".", "#")
            __Numer_Kosz = JK_Rejestry.Rejestr_Odczytaj("Numer dok koszty", False).ToString.Replace(".", "#")
            __Numer_Przy = JK_Rejestry.Rejestr_Odczytaj("Numer dok przychody", False).ToString.Replace(".", "#")
            __Rejestr = JK_Rejestry.Rejestr_Odczytaj("Rejestr", False).ToString.Replace(".", "#")
            __Inny_kurs_do_księgowania = JK_Rejestry.Rejestr_Odczytaj("Inny_kurs_do_księgowania", False).ToString.Replace(".", "#")
            __Data_wystawienia = JK_Rejestry.Rejestr_Odczytaj("Data_wystawienia", False).ToString.Replace(".", "#")
            __Data_sprzedazy = JK_Rejestry.Rejestr_Odczytaj("Data_sprzedazy", False).ToString.Replace(".", "#")
            __Data_wplywu = JK_Rejestry.Rejestr_Odczytaj("Data_wpływu", False).ToString.Replace(".", "#")
            __Data_zakupu = JK_Rejestry.Rejestr_Odczytaj("Data_zakupu", False).ToString.Replace(".", "#")
            __Termin = JK_Rejestry.Rejestr_Odczytaj("Termin", False).ToString.Replace(".", "#")
            __Korekta = JK_Rejestry.Rejestr_Odczytaj("Korekta", False).ToString.Replace(".", "#")
            __Korekta_Numer = JK_Rejestry.Rejestr_Odczytaj("Korekta_Numer", False).ToString.Replace(".", "#")

            __STAWKA_VAT = JK_Rejestry.Rejestr_Odczytaj("STAWKA_VAT", False).ToString.Replace(".", "#")
            __UWZ_W_PROPORCJI = JK_Rejestry.Rejestr_Odczytaj("UWZ_W_PROPORCJI", False).ToString.Replace(".", "#")
            __ODLICZENIA_VAT = JK_Rejestry.Rejestr_Odczytaj("ODLICZENIA_VAT", False).ToString.Replace(".", "#")
            __Status_VAT = JK_Rejestry.Rejestr_Odczytaj("Status_VAT", False).ToString.Replace(".", "#")
            __Rodzaj_zakupu = JK_Rejestry.Rejestr_Odczytaj("Rodzaj_zakupu", False).ToString.Replace(".", "#")
            __Rodzaj_zakupu_Mapowanie_Tekst = JK_Rejestry.Rejestr_Odczytaj("Rodzaj_zakupu_Mapowanie", False).ToString
            ' Fresh list first, then the raw text is split into ';' parts and each part into a '#'
            ' array, as on the database path.
            __Rodzaj_zakupu_Mapowanie = New ArrayList
            Try
                __Rodzaj_zakupu_Mapowanie_Wpisy = __Rodzaj_zakupu_Mapowanie_Tekst.Split(";"c)
                For Each m1 In __Rodzaj_zakupu_Mapowanie_Wpisy
                    __Rodzaj_zakupu_Mapowanie.Add(m1.Split("#"c))
                Next
            Catch ex As Exception
                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd w zapisie konfiguracji pola: Rodzaj_zakupu_Mapowanie; " & ex.Message, False, "", False, False)
                Odczytaj_Parametry_Kolumn = False
            End Try
            __NETTOWal = JK_Rejestry.Rejestr_Odczytaj("NETTOWal", False).ToString.Replace(".", "#")
            __NettoSys = JK_Rejestry.Rejestr_Odczytaj("NettoSys", False).ToString.Replace(".", "#")
            __NettoSysDoVAT = JK_Rejestry.Rejestr_Odczytaj("NettoSysDoVAT", False).ToString.Replace(".", "#")
            __VATWal = JK_Rejestry.Rejestr_Odczytaj("VATWal", False).ToString.Replace(".", "#")
            __VATSys = JK_Rejestry.Rejestr_Odczytaj("VATSys", False).ToString.Replace(".", "#")
            __VATSysDoVAT = JK_Rejestry.Rejestr_Odczytaj("VATSysDoVAT", False).ToString.Replace(".", "#")

            __NETTOWal_0 = JK_Rejestry.Rejestr_Odczytaj("NETTOWal_0", False).ToString.Replace(".", "#")
            __NettoSys_0 = JK_Rejestry.Rejestr_Odczytaj("NettoSys_0", False).ToString.Replace(".", "#")
            __NettoSysDoVAT_0 = JK_Rejestry.Rejestr_Odczytaj("NettoSysDoVAT_0", False).ToString.Replace(".", "#")
            __VATWal_0 = JK_Rejestry.Rejestr_Odczytaj("VATWal_0", False).ToString.Replace(".", "#")
            __VATSys_0 = JK_Rejestry.Rejestr_Odczytaj("VATSys_0", False).ToString.Replace(".", "#")
            __VATSysDoVAT_0 = JK_Rejestry.Rejestr_Odczytaj("VATSysDoVAT_0", False).ToString.Replace(".", "#")

            __NETTOWal_8 = JK_Rejestry.Rejestr_Odczytaj("NETTOWal_8", False).ToString.Replace(".", "#")
            __NettoSys_8 = JK_Rejestry.Rejestr_Odczytaj("NettoSys_8", False).ToString.Replace(".", "#")
            __NettoSysDoVAT_8 = JK_Rejestry.Rejestr_Odczytaj("NettoSysDoVAT_8", False).ToString.Replace(".", "#")
            __VATWal_8 = JK_Rejestry.Rejestr_Odczytaj("VATWal_8", False).ToString.Replace(".", "#")
            __VATSys_8 = JK_Rejestry.Rejestr_Odczytaj("VATSys_8", False).ToString.Replace(".", "#")
            __VATSysDoVAT_8 = JK_Rejestry.Rejestr_Odczytaj("VATSysDoVAT_8", False).ToString.Replace(".", "#")

            __NETTOWal_23 = JK_Rejestry.Rejestr_Odczytaj("NETTOWal_23", False).ToString.Replace(".", "#")
            __NettoSys_23 = JK_Rejestry.Rejestr_Odczytaj("NettoSys_23", False).ToString.Replace(".", "#")
            __NettoSysDoVAT_23 = JK_Rejestry.Rejestr_Odczytaj("NettoSysDoVAT_23", False).ToString.Replace(".", "#")
            __VATWal_23 = JK_Rejestry.Rejestr_Odczytaj("VATWal_23", False).ToString.Replace(".", "#")
            __VATSys_23 = JK_Rejestry.Rejestr_Odczytaj("VATSys_23", False).ToString.Replace(".", "#")
            __VATSysDoVAT_23 = JK_Rejestry.Rejestr_Odczytaj("VATSysDoVAT_23", False).ToString.Replace(".", "#")

            __Kategoria_POS = JK_Rejestry.Rejestr_Odczytaj("Kategoria_POS", False).ToString.Replace(".", "#")
            __Kategoria_POS2 = JK_Rejestry.Rejestr_Odczytaj("Kategoria_POS2", False).ToString.Replace(".", "#")
            __Nip = JK_Rejestry.Rejestr_Odczytaj("NIP", False).ToString.Replace(".", "#")
            __Nip_ISO = JK_Rejestry.Rejestr_Odczytaj("NIP kraj ISO", False).ToString.Replace(".", "#")
            ' Same "BRAK" normalising as in Wczytaj_Zmienne_Publiczne, so this path also leaves
            ' only "" for an unused ISO column.
            If __Nip_ISO.Trim.ToUpper = "BRAK" Then __Nip_ISO = ""
            __Forma_Platnosci = JK_Rejestry.Rejestr_Odczytaj("Forma_Platnosci", False).ToString.Replace(".", "#")
            __Sposob_rozliczenia = JK_Rejestry.Rejestr_Odczytaj("Sposob_rozliczenia", False).ToString.Replace(".", "#")
            __Sposob_rozliczenia_Mapowanie_Tekst = JK_Rejestry.Rejestr_Odczytaj("Sposob_rozliczenia_Mapowanie", False).ToString
            __Sposob_rozliczenia_Mapowanie = New ArrayList
            Try
                __Sposob_rozliczenia_Mapowanie_Wpisy = __Sposob_rozliczenia_Mapowanie_Tekst.Split(";"c)
                For Each m1 In __Sposob_rozliczenia_Mapowanie_Wpisy
                    __Sposob_rozliczenia_Mapowanie.Add(m1.Split("#"c))
                Next
            Catch ex As Exception
                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd w zapisie konfiguracji pola: Sposob_rozliczenia_Mapowanie; " & ex.Message, False, "", False, False)
                Odczytaj_Parametry_Kolumn = False
            End Try
            __SprawdzDuplikatVATEx = JK_Rejestry.Rejestr_Odczytaj("Sprawdz_Duplikat_VAT", False).ToString.Replace(".", "#")

            'nowe
            __KursL = JK_Rejestry.Rejestr_Odczytaj("KursL", False).ToString.Replace(".", "#")
            __DataKur = JK_Rejestry.Rejestr_Odczytaj("DataKur", False).ToString.Replace(".", "#")

            ' This branch always reports success; its per-field failures appear only in the status
            ' window.
            Return True
        End If

    End Function

    ''' <summary>
    ''' Creates a counterparty from the row's NIP, name and address and returns it reloaded by
    ''' acronym; if creation is switched off on the form or any step throws, it returns the
    ''' !NIEOKREŚLONY! record filled from the row instead.
    ''' </summary>
    Public Function Dodaj_KNT(_DataTable_Row As DataRow) As CDNHeal.Kontrahent

        Dim kontrahent As CDNHeal.Kontrahent = Nothing '#CDNHeal.Kontrahent

        ' "& """ turns a database null into "", then spaces and dashes are removed and letters
        ' upper-cased; for example "pl 123-456-78-90" becomes "PL1234567890".
        Dim PomNip = (_DataTable_Row(__Nip) & "").ToString.Replace(" ", "").Replace("-", "").Trim.ToUpper

        If Form1.CheckBox_Zakladac_KNT.Checked Then

            Try

                ' A new session per created counterparty; it is kept in sesja_KNT so the Save
                ' below and the reload after it go through the same session.
                sesja_KNT = JK_OPT_Login.CreateSession

                Podmioty = sesja_KNT.CreateObject("CDN.Kontrahenci") '#CDN.Kontrahenci
                kontrahent = Podmioty.addNew()

                ' Two-letter prefixes treated as EU countries; a NIP starting with one of them
                ' gets that code as its country part.
                Dim Kraje_UE() As String = {"AT", "BE", "BG", "HR", "CY", "CZ", "DK", "EE", "FI", "FR", "GR", "ES", "IE", "LT", "LU", "LV", "MT", "NL", "DE", "PL", "PT", "RO", "SK", "SI", "SE", "HU", "GB", "IT"}
                ' Mid(…, 1, 2) takes the first two characters, or fewer when the NIP is shorter,
                ' so an empty NIP gives "" and falls to the Else.
                If Array.IndexOf(Kraje_UE, Mid(PomNip, 1, 2)) > -1 Then
                    ' A PL prefix leaves Export at whatever the new record starts with; any other
                    ' listed code sets it to 3.
                    If Mid(PomNip, 1, 2).ToUpper <> "PL" Then kontrahent.Export = 3
                    kontrahent.NumerNIP.NIPKraj = Mid(PomNip, 1, 2)
                Else
                    Try
                        ' Upper and lower case differ only when the prefix contains a letter, so
                        ' "US12345" lands here with Export 1, while a prefix made of digits goes
                        ' on to the numeric check.
                        If Mid(PomNip, 1, 2).ToUpper <> Mid(PomNip, 1, 2).ToLower Then
                            kontrahent.NumerNIP.NIPKraj = Mid(PomNip, 1, 2)
                            kontrahent.Export = 1
                        Else
                            ' The numeric check runs only when no ISO column is set; with an ISO
                            ' column the digits are kept as they are.
                            If __Nip_ISO = "" Then
                                ' CLng throws on anything that is not a whole number in Long
                                ' range, empty text included, which moves control to the Catch
                                ' that sets Export to 1.
                                Dim j As Long = CLng(PomNip) 'celowo
                                ' A result of 0 from SprawdzNIP is reported as an invalid NIP;
                                ' clearing PomNip makes the record fall back to __Podmiot_Wartosc
                                ' as its acronym.
                                If kontrahent.NumerNIP.SprawdzNIP("", PomNip) = 0 Then
                                    JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#PBłędny NIP: " & PomNip & " !" & "|Akronimem kontrahenta będzie: " & __Podmiot_Wartosc, False, "", False, False)
                                    PomNip = ""
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        kontrahent.Export = 1
                    End Try
                End If

                ' Example: "DE123456789" gives acronym "DE123456789" and NipE "123456789"; Replace
                ' removes every occurrence of the country code, not just the leading one.
                If PomNip <> "" Then
                    kontrahent.Akronim = PomNip
                    kontrahent.NipE = PomNip.Replace(kontrahent.NumerNIP.NIPKraj, "")
                    kontrahent.Finalny = 0
                Else
                    ' Without a usable NIP the counterparty uses the configured acronym and is
                    ' marked with Finalny = 1, against 0 on the NIP branch.
                    kontrahent.Akronim = __Podmiot_Wartosc
                    kontrahent.Finalny = 1
                End If

                ' The name is cut into three 50-character parts; a 120-character name gives
                ' characters 1–50, 51–100 and 101–120, Mid returns "" past the end, and anything
                ' past 150 characters is dropped.
                kontrahent.Nazwa1 = Mid(__Podmiot_Nazwa_Wartosc, 1, 50)
                kontrahent.Nazwa2 = Mid(__Podmiot_Nazwa_Wartosc, 51, 50)
                kontrahent.Nazwa3 = Mid(__Podmiot_Nazwa_Wartosc, 101, 50)

                ' Each address field is filled from the row column named by its setting unless
                ' that setting is "BRAK".
                If __Podmiot_Ulica.Trim.ToUpper <> "BRAK" Then kontrahent.Adres.Ulica = _DataTable_Row(__Podmiot_Ulica) & ""
                If __Podmiot_Kod_Pocztowy.Trim.ToUpper <> "BRAK" Then kontrahent.Adres.KodPocztowyZKreska = _DataTable_Row(__Podmiot_Kod_Pocztowy) & "" ' #Kod
                If __Podmiot_Miasto.Trim.ToUpper <> "BRAK" Then
                    ' The same city column fills both the city and the post office.
                    kontrahent.Adres.Miasto = _DataTable_Row(__Podmiot_Miasto) & ""
                    kontrahent.Adres.Poczta = _DataTable_Row(__Podmiot_Miasto) & ""
                End If
                If __Podmiot_Kraj.Trim.ToUpper <> "BRAK" Then kontrahent.Adres.Kraj = _DataTable_Row(__Podmiot_Kraj) & ""

                ' Saving the session writes the new record; a failure here sends control to the
                ' Catch and the placeholder record.
                sesja_KNT.Save()

                ' The status line quotes __Podmiot_Wartosc even when the record got the NIP as its
                ' acronym.
                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#PDodano kontrahenta: " & __Podmiot_Wartosc & " , NIP: " & PomNip, False, "", False, False)

                ' After the save the counterparty is fetched again by its code (the acronym,
                ' apostrophes doubled), so the caller gets the stored record rather than the
                ' object built by addNew.
                kontrahent = sesja_KNT.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & kontrahent.Akronim.Replace("'", "''") & "'") '#CDN.Kontrahenci

            Catch ex As Exception
                ' Any failure above ends here, including a Save rejection or a failed reload; the
                ' placeholder is then taken from a new session.
                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#PBłąd dodawania kontrahenta: " & __Podmiot_Wartosc & " , NIP: " & PomNip & "|Użyję kontrahenta: !NIEOKREŚLONY!", False, "", False, False)
                kontrahent = Uzyj_KNT_Nieokreslony(kontrahent, _DataTable_Row)
            End Try
        Else
            ' With creation switched off the row is not dropped; it is booked against the
            ' placeholder counterparty.
            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#PBrak kontrahenta: " & __Podmiot_Wartosc & " , NIP: " & PomNip & ",|a nie zaznaczono zakładania kontrahentów!|Użyję kontrahenta: !NIEOKREŚLONY!", False, "", False, False)
            kontrahent = Uzyj_KNT_Nieokreslony(kontrahent, _DataTable_Row)
        End If

        Return kontrahent

    End Function

    ''' <summary>
    ''' Fetches the record with code !NIEOKREŚLONY! in a new session, replacing the object passed
    ''' in, and copies the row's country code, NIP, name and address onto it; nothing is saved here.
    ''' </summary>
    Private Function Uzyj_KNT_Nieokreslony(rKontrahent As CDNHeal.Kontrahent, _DataTable_Row As DataRow) As CDNHeal.Kontrahent

        sesja_KNT = JK_OPT_Login.CreateSession

        ' The placeholder is fetched by its fixed code through sesja_KNT, which this call has just
        ' replaced.
        rKontrahent = sesja_KNT.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & "!NIEOKREŚLONY!" & "'") '#CDN.Kontrahenci

        ' kod ISO Kraju
        If __Nip_ISO <> "BRAK" AndAlso __Nip_ISO <> "" Then rKontrahent.KrajISO = (_DataTable_Row(__Nip_ISO) & "").ToString.Replace(" ", "").Replace("-", "").Trim

        ' NIP
        If (_DataTable_Row(__Nip) & "").ToString.Trim <> "" Then
            ' The NIP is stripped of spaces, dashes and the ISO code set just above; for example
            ' "DE 123-456-789" with KrajISO "DE" gives "123456789".
            rKontrahent.NipE = ((_DataTable_Row(__Nip) & "").ToString.Replace(" ", "").Replace("-", "").Replace(rKontrahent.KrajISO, "").Trim)
        Else
            rKontrahent.NipE = ""
        End If

        ' Same 50-character split of the name as in Dodaj_KNT.
        rKontrahent.Nazwa1 = Mid(__Podmiot_Nazwa_Wartosc, 1, 50)
        rKontrahent.Nazwa2 = Mid(__Podmiot_Nazwa_Wartosc, 51, 50)
        rKontrahent.Nazwa3 = Mid(__Podmiot_Nazwa_Wartosc, 101, 50)

        ' Address fields follow the same "BRAK" rule as in Dodaj_KNT.
        If __Podmiot_Ulica.Trim.ToUpper <> "BRAK" Then rKontrahent.Adres.Ulica = _DataTable_Row(__Podmiot_Ulica) & ""
        If __Podmiot_Kod_Pocztowy.Trim.ToUpper <> "BRAK" Then rKontrahent.Adres.KodPocztowyZKreska = _DataTable_Row(__Podmiot_Kod_Pocztowy) & "" ' #Kod
        If __Podmiot_Miasto.Trim.ToUpper <> "BRAK" Then
            rKontrahent.Adres.Miasto = _DataTable_Row(__Podmiot_Miasto) & ""
            rKontrahent.Adres.Poczta = _DataTable_Row(__Podmiot_Miasto) & ""
        End If
        If __Podmiot_Kraj.Trim.ToUpper <> "BRAK" Then rKontrahent.Adres.Kraj = _DataTable_Row(__Podmiot_Kraj) & ""

        ' The changes exist only on this object; whoever uses it decides whether they are saved.
        Return rKontrahent

    End Function

    ''' <summary>
    ''' Finds the counterparty for a row through JK_OPT_Sesja, taking a failed lookup (an exception)
    ''' as "not found" and then trying the next way, with Dodaj_KNT as the last step; the order
    ''' depends on the form's acronym option and its NIP-only option.
    ''' </summary>
    Public Function Oddaj_KNT(_DataTable_Row As DataRow) As CDNHeal.Kontrahent

        Dim kontrahent As CDNHeal.Kontrahent '#CDNHeal.Kontrahent

        ' Same normalising as in Dodaj_KNT except that letters keep their case, so a lower-case
        ' country prefix is searched as typed.
        Dim PomNip = (_DataTable_Row(__Nip) & "").ToString.Replace(" ", "").Replace("-", "").Trim

        ' Acronym mode: code first, then NIP when one is given, otherwise or on a second failure a
        ' new counterparty.
        If Form1.RadioButton_Po_Akronimie.Checked Then

            Try
                ' The acronym is trimmed and apostrophes are doubled so it can sit inside the
                ' quoted filter.
                kontrahent = JK_OPT_Sesja.createObject("CDN.Kontrahenci").Item("Knt_Kod='" & __Podmiot_Wartosc.Trim.Replace("'", "''") & "'") '#CDN.Kontrahenci
            Catch ex As Exception
                Try
                    If PomNip <> "" Then
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#PNie znalazłem po akronimie, szukam kontrahenta po NIP-ie: " & __Podmiot_Wartosc & " , NIP: " & PomNip, False, "", False, False)
                        kontrahent = JK_OPT_Sesja.createObject("CDN.Kontrahenci").Item("Knt_Nip='" & PomNip.Replace("'", "''") & "'") '#CDN.Kontrahenci
                    Else
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#PNie znalazłem po akronimie, NIP jest pusty, zakładam nowego kontrahenta...", False, "", False, False)
                        kontrahent = Dodaj_KNT(_DataTable_Row)
                    End If
                Catch ex_1 As Exception
                    JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#PNie znalazłem kontrahenta po NIP-ie ani po akronimie, zakładam nowego kontrahenta...", False, "", False, False)
                    kontrahent = Dodaj_KNT(_DataTable_Row)
                End Try
            End Try
        Else
            ' Default mode: NIP first, acronym when the NIP is empty or not found, and a new
            ' counterparty only when both fail.
            If Form1.CheckBox_Tylko_Po_Nipie.Checked = False Then
                Try
                    If PomNip <> "" Then
                        If __Nip_ISO <> "BRAK" AndAlso __Nip_ISO <> "" Then
                            'powiekszony nip = nip kraju + nip
                            PomNip = PomNip.Replace(_DataTable_Row(__Nip_ISO) & "", "")
                        End If

                        ' Lookup by the NIP without its country part, apostrophes doubled for the
                        ' filter.
                        kontrahent = JK_OPT_Sesja.createObject("CDN.Kontrahenci").Item("Knt_Nip='" & PomNip.Replace("'", "''") & "'") '#CDN.Kontrahenci
                    Else
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#PNIP jest pusty, szukam kontrahenta po akronimie: " & __Podmiot_Wartosc & " , NIP: " & PomNip, False, "", False, False)
                        ' An empty NIP goes straight to the acronym lookup; if that throws, the
                        ' Catch below tries the acronym again before creating.
                        kontrahent = JK_OPT_Sesja.createObject("CDN.Kontrahenci").Item("Knt_Kod='" & __Podmiot_Wartosc.Trim.Replace("'", "''") & "'") '#CDN.Kontrahenci
                    End If
                Catch ex As Exception
                    Try
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#PNie znalazłem po NIP-ie, szukam kontrahenta po akronimie: " & __Podmiot_Wartosc & " , NIP: " & PomNip, False, "", False, False)
                        ' Second chance by acronym after the NIP lookup threw.
                        kontrahent = JK_OPT_Sesja.createObject("CDN.Kontrahenci").Item("Knt_Kod='" & __Podmiot_Wartosc.Trim.Replace("'", "''") & "'") '#CDN.Kontrahenci
                    Catch ex_1 As Exception
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#PNie znalazłem kontrahenta po NIP-ie ani po akronimie, zakładam nowego kontrahenta...", False, "", False, False)
                        kontrahent = Dodaj_KNT(_DataTable_Row)
                    End Try
                End Try
            Else
                ' NIP-only mode: the acronym is never searched, so an empty NIP or a failed NIP
                ' lookup leads straight to Dodaj_KNT.
                Try
                    If PomNip <> "" Then
                        If __Nip_ISO <> "BRAK" AndAlso __Nip_ISO <> "" Then
                            'powiekszony nip = nip kraju + nip
                            PomNip = PomNip.Replace(_DataTable_Row(__Nip_ISO) & "", "")
                        End If
                        kontrahent = JK_OPT_Sesja.createObject("CDN.Kontrahenci").Item("Knt_Nip='" & PomNip.Replace("'", "''") & "'") '#CDN.Kontrahenci
                    Else
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#PNie znalazłem kontrahenta po NIP-ie , zakładam nowego kontrahenta...", False, "", False, False)
                        kontrahent = Dodaj_KNT(_DataTable_Row)
                    End If
                Catch ex As Exception
                    JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#PNie znalazłem kontrahenta po NIP-ie , zakładam nowego kontrahenta...", False, "", False, False)
                    kontrahent = Dodaj_KNT(_DataTable_Row)
                End Try
            End If
        End If

        ' The result is a found record, a newly created one, or the placeholder that Dodaj_KNT
        ' falls back to.
        Return kontrahent
    End Function

End Module
