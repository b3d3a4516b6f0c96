' Imports rows of VAT documents from an Excel sheet and writes them as VAT register entries
' through the CDN COM session objects. The user opens a workbook (Button_Wczytaj), reads one sheet
' into the shared _DataTable sorted by contractor, document number or date (Button_WczytajArkusz),
' then logs in and runs Dodaj_Vat (Button_Zapisz). Dodaj_Vat walks the rows in order. It opens a
' new entry whenever the contractor value or document number differs from the previous row, and
' adds the row's amounts as items through Dodaj_Element, so rows of one document must be adjacent.
' Which sheet columns feed which fields comes from the settings registered in New; the code checks
' most settings against BRAK to skip that field, and for some an @ prefix marks a fixed value
' instead of a column name. Entries are duplicate-checked when they close and saved in batches,
' and a saved sales entry of type M can be followed by a margin document.
Imports System.Data.OleDb
Imports System.IO
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class
Imports JK_Bibliotekax_4.JK_Module1
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.JK_Wielofirmowosc_Module
Imports JK_Bibliotekax_4.JK_Reduktor_Pamieci
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.Module_JK_Licencja
Imports JK_Bibliotekax_4.Module_LOG
Imports JK_Bibliotekax_4.Module_Form_Status
Imports JK_Bibliotekax_4.Module_Komunikat
Imports JK_Bibliotekax_4.module_jk_progres
Imports JK_ImportVAT_AUTO1.Module_KNT

''' <summary>
''' Runs the whole import from one form: ComboBox1's exact text "Sprzedaż" selects the sales
''' columns, register and date rules everywhere in this class, and any other text takes the purchase
''' path. The working data (_DataTable, excelConnection, JK_OPT_Sesja) and the column settings are
''' shared variables rather than fields of this class.
''' </summary>
Public Class Form1
    Public GenerujDokumenty_BLAD As Boolean = False

    Public Form_Status As JK_Form_Status = Nothing
    ''' <summary>
    ''' Progress indicator that Wczytaj_XLS shows centred on the form while the workbook connection
    ''' opens; it is hidden again on both the success and the error path.
    ''' </summary>
    Public JK_Progres As New JK_Progress

    ''' <summary>
    ''' True - ustawiane, gdy nie chcemy wykonywać czynności po właczeniu formatki (Form1_Load).
    ''' </summary>
    ''' <remarks></remarks>
    Public _load As Boolean = True 'True - ustawiane, gdy nie chcemy wykonywać czynności po właczeniu formatki (Form1_Load).

    ''' <summary>
    ''' Prepares the form once the designer controls exist: status strips, the optional
    ''' configuration button, the exchange-rate type list and the default sales mode. It runs after
    ''' New, which has already registered the settings, called Ustal_Connection and run
    ''' sprawdz_tabele.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        SS_Dolny.Visible = True
        SS_Gorny.Visible = True

        TSL_Status.TextAlign = ContentAlignment.MiddleLeft
        TSL_Status.Font = New Font("Arial", 8)


        _Czy_Wersja_Demo = _Czy_Wersja_Demo 'sprawdzenie licencji
        Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(DateAndTime.Now.ToString + CStr(12345), True, ""), True, ""), False)

        ' Cleared before the calls below, so CheckBox_Excel_CheckedChanged, which returns at once
        ' while _load is True, does its work from here on.
        _load = False
        JK_OPT_Wielofirmowosc(Me, False)

        ' The configuration button is added only for licence version numbers above 1; clicking it
        ' calls Konfiguracja_Call2 through the AddressOf delegate.
        If _Licencja_WersjaNr > 1 Then

            Dim Konfig_Pozycja As Object = SS_Dolny.Items.Add("", My.Resources.KONFIGURACJA_16x16, AddressOf Konfiguracja_Call2)
            Konfig_Pozycja.ToolTipText = "Wybór baz oraz konfiguracja kolumn."
            Konfig_Pozycja.Name = "Konfig2"

        End If

        Wczytaj_Zmienne_Publiczne()
        ' Fills the exchange-rate type list from cdn.WalKursy with active types only, leaving out
        ' the '<-->' and '<NIE>' symbols; '<-->' is instead used directly at import time when
        ' CheckBox_Kurs_Reczny is ticked. Each item shows as '[symbol] name', while the symbol
        ' itself is the value passed on to the VAT entry.
        ComboBox_Waluta.DataSource = Tabela_Select("WKu_Symbol, '[' + WKu_Symbol + '] ' + WKu_Nazwa as WKu_Nazwa", "cdn.WalKursy", "WKu_NieAktywny=0 and WKu_Symbol<>'<-->' and WKu_Symbol <> '<NIE>'", "'[' + WKu_Symbol + '] ' + WKu_Nazwa", True, 0)
        ComboBox_Waluta.DisplayMember = "WKu_Nazwa"
        ComboBox_Waluta.ValueMember = "WKu_Symbol"
        ' Setting Text selects the list item whose display text matches, so the NBP average rate
        ' type is preselected when the database holds it under that exact name.
        ComboBox_Waluta.Text = "[NBP] Średni kurs NBP"

        TSL_Status.Visible = True
        TSL_Status.Text = ""

        ' Sales is the starting mode; every later branch compares ComboBox1.Text with this exact
        ' string.
        ComboBox1.Text = "Sprzedaż"

    End Sub


    ''' <summary>
    ''' Opens Form2 modally, then selects the first entry in ComboBox_Bazy_Wielofirmowosc, so a
    ''' database is chosen before the next login in Zapisz_XLS.
    ''' </summary>
    Sub Konfiguracja_Call2()
        Dim f_konfiguracja As New Form2()

        f_konfiguracja.ShowDialog(Me)
        f_konfiguracja.SS_Dolny.Visible = False
        ' Guarded by the item count because setting SelectedIndex to 0 on an empty list would
        ' throw.
        If Me.ComboBox_Bazy_Wielofirmowosc.Items.Count > 0 Then Me.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = 0

    End Sub


    ''' <summary>
    ''' Turns the sorted rows of _DataTable into VAT register entries within CDN sessions. Each run
    ''' of adjacent rows with the same contractor value and document number becomes one entry. The
    ''' first row of a run creates and fills the header. Each row whose contractor Oddaj_KNT finds
    ''' adds items through Dodaj_Element. The entry is closed (duplicate check, then save or delete)
    ''' when the next run begins or, for the last run, after the loop. Errors are reported per row
    ''' and do not stop the loop.
    ''' </summary>
    Sub Dodaj_Vat()

        If _DataTable.Rows.Count > 0 Then 'Zrobiłeś podgląd danych...

            ' Only reports the count; the demo limit of five documents is applied when the sheet
            ' is read, through TOP 5 in Button_WczytajArkusz.
            Form_Status_Dodaj_Opis(IIf(_Czy_Wersja_Demo, "#C", "") & "Liczba dokumentów do przeniesienia: " & _DataTable.Rows.Count & IIf(_Czy_Wersja_Demo, " - wersja DEMO przenosi max 5 dokumentów.", ""), False, "", False, False)

            ' Keys of the previous run; the starred start value makes the first row open a new
            ' entry unless its contractor value is exactly this string.
            Dim __Podmiot_Akronim_old As String = "**********"
            Dim __Numer_Przychod_old As String = ""
            ' The entry currently being built; it stays in use across the rows of a run and is
            ' still read after the loop for the final check, save and margin document.
            Dim __Registry As CDNRVAT.VATClass

            ' True while __Registry holds an entry that has not yet been checked and then saved or
            ' deleted; set when a run opens and cleared when it closes.
            Dim __NotPodmiot As Boolean = False
            ' A fresh session for the first batch; later batches get a new one each time the save
            ' branch is taken.
            JK_OPT_Sesja = JK_OPT_Login.CreateSession
            Dim __Licznik_A As Integer = 0 'Zeby zapisywać nie cały dzień tylko co każe konfiguracja

            ' Document type and margin amount belong to the open entry: they are overwritten only
            ' when a new entry is filled. So when a run closes they still describe the entry being
            ' closed, which is what the margin tests below rely on.
            Dim __Typ_Dokumentu As String = "" '"M" - marża
            Dim __KwotaMarzy As String = ""

            ' The three margin settings are read once before the loop; only the answer TAK (any
            ' case, trimmed) enables margin documents.
            Dim Generuj_Dokument_Marzy As Boolean = (Rejestr_Odczytaj("Generować dokument VAT Marża <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK")
            Dim Generuj_Dokument_Marzy_Rejestr As String = Rejestr_Odczytaj("Symbol rejestru dla Dok.rozliczenia marży", False).ToString.Trim.ToUpper
            Dim Generuj_Dokument_Marzy_Procedura As String = Rejestr_Odczytaj("Kod procedury marży", False).ToString.Trim.ToUpper

            ' Rows are processed strictly in table order; the order clause built in
            ' Button_WczytajArkusz is what makes the rows of one document adjacent here.
            For Each _DataTable_Row As DataRow In _DataTable.Rows
                Try

                    'Formatowanie Podmiotu & Numeru_Przychodu------------------------------------------------------------------------------------------------------------------
                    'Formatowanie Podmiotu-------------------------------------------------------------------------------------------------------------------------------------
                    Try
                        ' The contractor key is the configured columns joined with single spaces:
                        ' values AB and CD give ' AB CD', which becomes 'AB CD' after the cut and
                        ' trim. Mid keeps the first 20 characters including the leading space, so
                        ' at most 19 characters of content survive; a 25-character id keeps only
                        ' its first 19.
                        __Podmiot_Wartosc = ""
                        For Each __Podmiot_pom_n As String In __Podmiot_pom
                            __Podmiot_Wartosc = __Podmiot_Wartosc & " " & (_DataTable_Row(__Podmiot_pom_n) & "").ToString.Trim
                        Next
                        __Podmiot_Wartosc = Mid(__Podmiot_Wartosc, 1, 20).Trim ' LIMIT 20 znaków
                        oo()
                    Catch ex As Exception
                        Form_Status_Dodaj_Opis("#CBłąd w zapisie konfiguracji pola: Podmiot; " & ex.Message, False, "", False, False)
                        ' A broken contractor setting only disables the workbook button; the row
                        ' goes on with whatever key was built before the error.
                        Button_Wczytaj.Enabled = False
                    End Try

                    'Formatowanie Podmiotu_Nazwa-------------------------------------------------------------------------------------------------------------------------------
                    Try
                        ' The name key is built the same way but has no length limit; it is only
                        ' trimmed.
                        __Podmiot_Nazwa_Wartosc = ""
                        For Each __Podmiot_Nazwa_pom_n As String In __Podmiot_Nazwa_pom
                            __Podmiot_Nazwa_Wartosc = __Podmiot_Nazwa_Wartosc & " " & (_DataTable_Row(__Podmiot_Nazwa_pom_n) & "").ToString.Trim
                        Next
                        __Podmiot_Nazwa_Wartosc = __Podmiot_Nazwa_Wartosc.Trim
                        oo()
                    Catch ex As Exception
                        Form_Status_Dodaj_Opis("#CBłąd w zapisie konfiguracji pola: Podmiot_Nazwa; " & ex.Message, False, "", False, False)
                        Button_Wczytaj.Enabled = False
                    End Try

                    Dim pom_Podmiot As CDNHeal.Kontrahent
                    Dim __Numer_Przychod As String = ""
                    ' Sales rows take their number from the income-document column and purchase
                    ' rows from the cost-document column; with BRAK the number stays empty, so
                    ' runs split on the contractor alone.
                    If ComboBox1.Text = "Sprzedaż" Then
                        If __Numer_Przy.Trim.ToUpper <> "BRAK" Then __Numer_Przychod = _DataTable_Row(__Numer_Przy) & ""
                    Else
                        If __Numer_Kosz.Trim.ToUpper <> "BRAK" Then __Numer_Przychod = _DataTable_Row(__Numer_Kosz) & ""
                    End If

                    Form_Status_Dodaj_Opis("Generuję zapisy vat dla: " & __Podmiot_Wartosc & " Nr dokumentu: " & __Numer_Przychod, False, "", False, False)
                    TSL_Status.Text = "Generuję zapisy vat dla: " & __Podmiot_Wartosc & vbCrLf & " Nr dokumentu: " & __Numer_Przychod
                    ' Lets the form repaint the status text between rows, since the loop runs on
                    ' the UI thread.
                    My.Application.DoEvents()

                    ' Oddaj_KNT supplies the contractor object for the row; when it returns
                    ' Nothing the row adds no entry and no items, and no message is written for it
                    ' here.
                    pom_Podmiot = Oddaj_KNT(_DataTable_Row)
                    If Not IsNothing(pom_Podmiot) Then

                        ' A change in either key closes the open entry and starts a new one; rows
                        ' repeating both keys skip the header part and only add items to the
                        ' current __Registry.
                        If __Podmiot_Akronim_old <> __Podmiot_Wartosc Or __Numer_Przychod_old <> __Numer_Przychod Then
                            'dojechałem do nowej linii kontrahent+numer przychodu
                            If __NotPodmiot Then

                                'Dla danego kontrahenta
                                Dim Blad As String = ""

                                ' The duplicate check runs only when that setting reads TAK. An
                                ' empty result means no duplicate. A non-empty one, including the
                                ' quoted text built when the check itself throws, is treated as a
                                ' duplicate and the entry is deleted below.
                                If __SprawdzDuplikatVATEx.Trim.ToUpper = "TAK" Then
                                    Try
                                        Blad = __Registry.SprawdzDuplikatVATEx(0)
                                    Catch exB As Exception
                                        Blad = "'Błąd kontroli duplikatów! " & exB.Message & "'"
                                        LOG_Zapisz_do_LOGu("Błąd kontroli duplikatów! " & exB.Message, "", "Ścieżka do plików LOG")

                                    End Try
                                End If

                                ' Only an entry that passed the check counts toward the save
                                ' batch; a duplicate goes to the Else branch and never increments
                                ' __Licznik_A.
                                If Blad = "" Then

                                    'Dla danego kontrahenta LUB wspólny dokument VAT
                                    Try
                                        ' Counts finished entries since the last save. The session
                                        ' is saved only when the count reaches the "Co ile
                                        ' dokumentów zapisywać do bazy" setting (default 1), so
                                        ' with a setting of 10, ten entries stay pending in one
                                        ' session and are written by a single Save. A margin
                                        ' entry is saved at once, so that it gets its margin
                                        ' document.
                                        __Licznik_A += 1

                                        ' The batch size is re-read and parsed with CDbl for every
                                        ' closed entry, so a non-numeric setting makes CDbl throw,
                                        ' and the Catch below reports it as a save error.
                                        If __Licznik_A >= CDbl(Rejestr_Odczytaj("Co ile dokumentów zapisywać do bazy", False).ToString.Trim) Or (Generuj_Dokument_Marzy And ComboBox1.Text = "Sprzedaż" And __Typ_Dokumentu.Trim.ToUpper = "M") Then

                                            Form_Status_Dodaj_Opis("Zapis danych do SQL-a (Sesja.Save) ...", False, "", False, False)
                                            TSL_Status.Text = "Zapis danych do SQL-a (Sesja.Save) ..."
                                            ' Writes every entry still pending in this session,
                                            ' including the one just closed; earlier entries of
                                            ' the batch are written here, not when they closed.
                                            JK_OPT_Sesja.Save()

                                            'Generacja dok marzy

                                            If Generuj_Dokument_Marzy Then
                                                ' The margin document needs the entry's database ID,
                                                ' which exists only after the Save above, so this
                                                ' block sits inside the save branch.
                                                If ComboBox1.Text = "Sprzedaż" Then
                                                    If __Typ_Dokumentu.Trim.ToUpper = "M" Then
                                                        Try
                                                            Form_Status_Dodaj_Opis("#SGeneruję dokument VAT Marża...", False, "", False, False)
                                                            ' The margin text has its dots turned into commas
                                                            ' before CDbl, which follows the current culture:
                                                            ' with a comma decimal separator '12.50' is read as
                                                            ' 12.5. It is then rounded to two places away from
                                                            ' zero, so 0.125 gives 0.13 rather than the 0.12 of
                                                            ' banker's rounding.
                                                            Dim Generuj_Dokument_Marzy_KwotaMarzy As Double = Math.Round(CDbl(__KwotaMarzy.Replace(".", ",")), 2, MidpointRounding.AwayFromZero)

                                                            Dim Generuj_Dokument_Marzy_Marza As CDNRVAT.VATClass
                                                            Dim Generuj_Dokument_Marzy_FMarza As CDNRVAT.VATClass

                                                            ' Two objects for the same saved entry: one loaded
                                                            ' through its VaN_VaNID filter, passed to
                                                            ' GenerujFMarza as the sales reference, and one from
                                                            ' CreateObjectEx, on which GenerujFMarza is called.
                                                            Generuj_Dokument_Marzy_Marza = JK_OPT_Sesja.CreateObject("CDN.RejestryVAT", "VaN_VaNID=" & __Registry.ID)
                                                            Generuj_Dokument_Marzy_FMarza = JK_OPT_Sesja.CreateObjectEx("CDN.REJESTRYVAT", "0", __Registry.ID)

                                                            ' Before generation, the reference entry's save mode
                                                            ' and payment settings change: no settlement of
                                                            ' advances, no automatic settlements, and payment
                                                            ' generation blocked on save.
                                                            Generuj_Dokument_Marzy_Marza.ROSaveMode = 1
                                                            Dim PlatnoscDokumentu As OP_KASBOLib.PlatnoscDokumentuClass = Generuj_Dokument_Marzy_Marza.PlatnoscDokumentu
                                                            PlatnoscDokumentu.RozliczanieZaliczek = 0
                                                            PlatnoscDokumentu.RozliczeniaAutomatyczne = 0
                                                            PlatnoscDokumentu.BlokadaGeneracjiPlatnosciPrzyZapisie = 1

                                                            ' Metoda generowania marży (FMarza.GenerujFMarza)
                                                            ' 1. wskazuje referencję do VAT-a ze sprzedażą;
                                                            ' 2. symbol rejestru VAT kupno, który ma być utworzony;
                                                            ' 3. numer VAT-a ze sprzedażą. Jeżeli wpisana jest tutaj pusta wartość, to tworzony jest dokument rozliczenia marży;
                                                            ' 4. symbol stawki uproszczonej (‘23.00 2  0.00 0 PL’ - dla podstawowej stawki VAT PL w 2009);
                                                            ' 5. wartość marży w PLN brutto;
                                                            ' 6. wartość netto towarów, na podstawie której liczona jest marża.

                                                            'Dokument VAT Marza:  http://swww.comarch.pl/ERP/Helpy/win64/RR2015.1/Content/69_Nowoci_w_Programie/Ksigowo/Dokument_Vat_marza.htm

                                                            Generuj_Dokument_Marzy_FMarza.GenerujFMarza(Generuj_Dokument_Marzy_Marza, Generuj_Dokument_Marzy_Rejestr, __Registry.NumerPelny, "23.00 2  0.00 0 PL", Generuj_Dokument_Marzy_KwotaMarzy, __Registry.KwotaCalkowitaNettoSys)
                                                            ' A second save in the same session writes the
                                                            ' margin document; a failure here is reported as a
                                                            ' margin error, and the sales entry saved above
                                                            ' remains.
                                                            JK_OPT_Sesja.Save()

                                                            Form_Status_Dodaj_Opis("#SZapisano dokument VAT Marża (" & Generuj_Dokument_Marzy_FMarza.NumerPelny & ").", False, "", False, False)
                                                            oo()

                                                        Catch ex As Exception
                                                            ' Adds the inner exception's message to the report
                                                            ' when there is one.
                                                            If Not IsNothing(ex.InnerException) Then
                                                                Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT Marża! (Sesja.Save) " & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message, False, "", False, False)
                                                            Else
                                                                Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT Marża! (Sesja.Save) " & vbCrLf & ex.Message, False, "", False, False)
                                                            End If
                                                        End Try
                                                        oo()
                                                    End If
                                                End If
                                            End If


                                        End If
                                    Catch ex As Exception
                                        If Not IsNothing(ex.InnerException) Then
                                            Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! (Sesja.Save) " & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message, False, "", False, False)
                                        Else
                                            Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! (Sesja.Save) " & vbCrLf & ex.Message, False, "", False, False)
                                        End If
                                    End Try

                                    ' Same test as above, evaluated again outside the Try.
                                    ' Whenever the save branch was taken, even if Save threw, the
                                    ' session is replaced and the counter reset, so the following
                                    ' entries go to a new session.
                                    If __Licznik_A >= CDbl(Rejestr_Odczytaj("Co ile dokumentów zapisywać do bazy", False).ToString.Trim) Or (Generuj_Dokument_Marzy And ComboBox1.Text = "Sprzedaż" And __Typ_Dokumentu.Trim.ToUpper = "M") Then
                                        JK_OPT_Sesja = JK_OPT_Login.CreateSession
                                        __Licznik_A = 0
                                    End If
                                Else

                                    ' When the check returns a number, it is used as a VaN_VaNID
                                    ' list to fetch the register position and document number of
                                    ' the clashing entries for the message; any other text is
                                    ' shown as it is.
                                    Dim nr_VAT As String = ""
                                    If IsNumeric(Blad) Then
                                        Dim __VAT_Par_nagl As DataTable = Tabela_Select("VaN_Lp, VaN_Dokument", "cdn.VatNag", "VaN_VaNID in (" & Blad & ")", "", False, 0)
                                        For Each __VAT_Par_nagl_row As DataRow In __VAT_Par_nagl.Rows
                                            nr_VAT &= "Lp VAT2: " & __VAT_Par_nagl_row("VaN_Lp").ToString.Trim & " dokument: " & __VAT_Par_nagl_row("VaN_Dokument").Trim & " , "
                                        Next
                                    Else
                                        nr_VAT = Blad
                                    End If

                                    Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - (" & __Registry.Dokument & ") duplikacja z dokumentem(ami): " & nr_VAT, False, "", False, False)
                                    ' Removes the rejected entry from the session so that a later
                                    ' Save of the batch does not write it.
                                    JK_OPT_Sesja.CreateObject("CDN.RejestryVat").Delete(__Registry)

                                End If

                                'Dla danego kontrahenta LUB wspólny dokument VAT
                                __NotPodmiot = False
                            End If

                            'Nowy kontrahent+numer przychodu------------------------------------------------
                            __Podmiot_Akronim_old = __Podmiot_Wartosc
                            ' Remembers the keys of the new run and marks an entry as open, then
                            ' AddNew creates the entry in the current session; the header fields
                            ' below are set only on this first row of the run.
                            __Numer_Przychod_old = __Numer_Przychod

                            'Jeżeli kontrahent różny to buduj nowy vat
                            __NotPodmiot = True

                            'Stworzenie nowego obiektu: __Registry
                            __Registry = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").AddNew

                            ' musi byc przed Dokument i Rejest Typ
                            __Registry.JPK_FA = IIf(__JPK_FA.Trim.ToUpper = "TAK", 1, 0)

                            ' Document number and entry type are set only when a number column is
                            ' configured; with BRAK neither is assigned here.
                            If ComboBox1.Text = "Sprzedaż" Then
                                If __Numer_Przy.Trim.ToUpper <> "BRAK" Then
                                    __Registry.Dokument = _DataTable_Row(__Numer_Przy) & ""
                                    __Registry.Typ = 2 '"s" - sprzedaż, "z" - zakup
                                End If
                            Else
                                If __Numer_Kosz.Trim.ToUpper <> "BRAK" Then
                                    __Registry.Dokument = _DataTable_Row(__Numer_Kosz) & ""
                                    __Registry.Typ = 1 '"s" - sprzedaż, "z" - zakup
                                End If
                            End If
                            'Rejestr
                            If __Rejestr.Trim.ToUpper <> "BRAK" Then
                                __Registry.Rejestr = _DataTable_Row(__Rejestr) & ""
                            Else
                                If ComboBox1.Text = "Sprzedaż" Then
                                    __Registry.Rejestr = "Sprzedaż"
                                Else
                                    __Registry.Rejestr = "Zakup"
                                End If
                            End If

                            Form_Status_Dodaj_Opis("#S    Ustawiono rejestr: " & __Registry.Rejestr, False, "", False, False)
                            ' The contractor object from Oddaj_KNT is attached, and its NipE value
                            ' is copied to the entry.
                            __Registry.Podmiot = pom_Podmiot
                            __Registry.NipE = pom_Podmiot.NipE
                            'Atrybut KNT Przy tym, że nie załadowałem NIEZNANEGO (szczególnie po NIP-ie) kontrahenta
                            If __Atrybut_KNT.Trim.ToUpper <> "BRAK" And __Atrybut_KNT_ID <> 0 And pom_Podmiot.ID > 1 Then
                                'Jeżeli istnieje Kolumna AtrybutKNT (w arkuszu) to go uzupełniaj

                                Dim __Atrybuty As Object = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_KntID = " & pom_Podmiot.ID & " ")
                                ' The contractor attribute is looked up by its definition ID. Only
                                ' when that lookup throws is a new attribute added with the row's
                                ' value, so an attribute already present on the contractor keeps
                                ' its value.
                                Try
                                    Dim __Atrybuty_KNT As Object = __Atrybuty.Atrybuty
                                    Dim __Atrybuty_KNT_Akronim As CDNTwrb1.KntAtrybutClass = __Atrybuty_KNT.Item(" KnA_DeAId = " & __Atrybut_KNT_ID)
                                Catch ex As Exception

                                    Dim __Atrybuty_KNT_Akronim As CDNTwrb1.KntAtrybutClass = __Atrybuty.Atrybuty.AddNew
                                    __Atrybuty_KNT_Akronim.DeAID = CInt(__Atrybut_KNT_ID)
                                    __Atrybuty_KNT_Akronim.Wartosc = _DataTable_Row(__Atrybut_KNT)

                                End Try

                            End If


                            ' The payment form is looked up by name: a setting starting with @
                            ' gives the name itself, so '@Przelew' looks up FPl_Nazwa='Przelew',
                            ' while any other setting names the sheet column holding it. Single
                            ' quotes are doubled so the filter stays valid.
                            If __Forma_Platnosci.Trim.ToUpper <> "BRAK" Then

                                If Mid(__Forma_Platnosci.Trim.ToUpper, 1, 1) = "@" Then
                                    __Registry.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='" & Mid(__Forma_Platnosci, 2).Replace("'", "''") & "'")
                                Else
                                    __Registry.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='" & CStr(_DataTable_Row(__Forma_Platnosci) & "").Replace("'", "''") & "'")
                                End If

                                ' The due date is read only inside this block, so with
                                ' Forma_Platnosci set to BRAK the Termin column is ignored.
                                If __Termin.Trim.ToUpper <> "BRAK" Then __Registry.Termin = JK_Data_Parse(_DataTable_Row(__Termin) & "", "").Value

                            End If

                            ' The contractor attribute column is also written as an entry
                            ' attribute when its entry-level definition ID is non-zero.
                            If __Atrybut_KNT.Trim.ToUpper <> "BRAK" And __Atrybut_VAT_KNT_ID <> 0 Then

                                Dim AV As CDNRVAT.AtrybutVATClass 'RegistryAtrybut
                                AV = __Registry.Atrybuty.AddNew
                                AV.DeAID = CInt(__Atrybut_VAT_KNT_ID)  'ID atrybutu K+R jaki ma być zapisany
                                AV.WartoscTxt = _DataTable_Row(__Atrybut_KNT)
                            End If

                            ' The document attribute column adds its own entry attribute,
                            ' independent of the one above; each block calls AddNew.
                            If __Atrybut_DOK.Trim.ToUpper <> "BRAK" And __Atrybut_DOK_ID <> 0 Then

                                Dim AV As CDNRVAT.AtrybutVATClass 'RegistryAtrybut
                                AV = __Registry.Atrybuty.AddNew
                                AV.DeAID = CInt(__Atrybut_DOK_ID)  'ID atrybutu K+R jaki ma być zapisany
                                AV.WartoscTxt = _DataTable_Row(__Atrybut_DOK)
                            End If

                            ' Upper-cased and trimmed here, so later tests can compare with 'M'
                            ' directly; without the column the type stays empty.
                            If __Kolumna_z_typem_dokumentu.Trim.ToUpper <> "BRAK" Then
                                __Typ_Dokumentu = _DataTable_Row(__Kolumna_z_typem_dokumentu).ToString.Trim.ToUpper
                            End If

                            ' The margin amount is kept as text and parsed only when the margin
                            ' document is generated.
                            If Generuj_Dokument_Marzy Then
                                If __Kolumna_z_wartoscia_Marzy.Trim.ToUpper <> "BRAK" Then
                                    __KwotaMarzy = _DataTable_Row(__Kolumna_z_wartoscia_Marzy) & ""
                                End If
                            End If

                            ' The procedure code goes only on sales entries of type M, and only
                            ' when a code is configured.
                            If Generuj_Dokument_Marzy_Procedura.ToUpper.Trim <> "BRAK" Then


                                If ComboBox1.Text = "Sprzedaż" Then
                                    If __Typ_Dokumentu = "M" Then
                                        __Registry.DodajKodJPKV7Bezwarunkowo(Generuj_Dokument_Marzy_Procedura)
                                    End If
                                End If

                            End If


                            ' Sales dates: the issue-date column feeds both the record date
                            ' (DataZap) and the issue date (DataWys), and the sale-date column the
                            ' operation date; an empty cell leaves that field untouched.
                            If ComboBox1.Text = "Sprzedaż" Then
                                If __Data_wystawienia.Trim.ToUpper <> "BRAK" Then
                                    If ("" & _DataTable_Row(__Data_wystawienia)) <> "" Then
                                        __Registry.DataZap = JK_Data_Parse(_DataTable_Row(__Data_wystawienia) & "", "").Value
                                    End If


                                End If
                                If __Data_sprzedazy.Trim.ToUpper <> "BRAK" Then
                                    If ("" & _DataTable_Row(__Data_sprzedazy)) <> "" Then
                                        __Registry.DataOpe = JK_Data_Parse(_DataTable_Row(__Data_sprzedazy) & "", "").Value
                                    End If
                                End If
                                If __Data_wystawienia.Trim.ToUpper <> "BRAK" Then
                                    If ("" & _DataTable_Row(__Data_wystawienia)) <> "" Then
                                        __Registry.DataWys = JK_Data_Parse(_DataTable_Row(__Data_wystawienia) & "", "").Value
                                    End If
                                End If
                            Else
                                ' Purchase dates: with CheckBox2 ticked, the record date of every
                                ' entry is the date in DateTimePicker1, passed as yyyy-MM-dd text;
                                ' otherwise it comes from the receipt-date column. The operation
                                ' date comes from the purchase-date column and the issue date from
                                ' the issue-date column.
                                If CheckBox2.Checked = True Then
                                    __Registry.DataZap = Format(DateTimePicker1.Value, "yyyy-MM-dd") 'w tym wypadku staje się Data_wystawienia
                                Else
                                    If __Data_wplywu.Trim.ToUpper <> "BRAK" Then
                                        If ("" & _DataTable_Row(__Data_wplywu)) <> "" Then
                                            __Registry.DataZap = JK_Data_Parse(_DataTable_Row(__Data_wplywu) & "", "").Value 'w tym wypadku staje się Data_wystawienia
                                        End If
                                    End If
                                End If
                                If __Data_zakupu.Trim.ToUpper <> "BRAK" Then
                                    If ("" & _DataTable_Row(__Data_zakupu)) <> "" Then
                                        __Registry.DataOpe = JK_Data_Parse(_DataTable_Row(__Data_zakupu) & "", "").Value
                                    End If
                                End If
                                If __Data_wystawienia.Trim.ToUpper <> "BRAK" Then
                                    If ("" & _DataTable_Row(__Data_wystawienia)) <> "" Then
                                        __Registry.DataWys = JK_Data_Parse(_DataTable_Row(__Data_wystawienia) & "", "").Value
                                    End If
                                End If
                            End If

                            'Sposob rozliczenia
                            If __Sposob_rozliczenia.Trim.ToUpper <> "BRAK" Then

                                ' The sheet value is upper-cased but not trimmed. Each mapping
                                ' pair with a non-blank source and target then replaces the source
                                ' text with the target as a substring replace. For example a pair
                                ' (DOMESTIC, KRAJOWA) turns 'domestic' into 'KRAJOWA', which the
                                ' Select below maps to Export = 0. A value that matches no case,
                                ' such as one with trailing spaces, leaves Export unchanged.
                                Dim pom_Sposob_rozliczenia As String = _DataTable_Row(__Sposob_rozliczenia).ToString.ToUpper & ""

                                For Each __Sposob_rozliczenia_Mapowanie_n As Object In __Sposob_rozliczenia_Mapowanie
                                    If __Sposob_rozliczenia_Mapowanie_n(0).ToString.Trim.ToUpper <> "" And __Sposob_rozliczenia_Mapowanie_n(1).ToString.Trim.ToUpper <> "" Then
                                        pom_Sposob_rozliczenia = pom_Sposob_rozliczenia.Replace(__Sposob_rozliczenia_Mapowanie_n(0).ToString.Trim.ToUpper, __Sposob_rozliczenia_Mapowanie_n(1).ToString.Trim.ToUpper)
                                    End If
                                Next

                                ' Each case label is upper-cased, so matching ignores case in the
                                ' labels; codes 0 to 7 go to Export, with two labels sharing 1 and
                                ' two sharing 3.
                                Select Case pom_Sposob_rozliczenia
                                    Case "krajowa".Trim.ToUpper : __Registry.Export = 0
                                    Case "eksport/import".Trim.ToUpper, "Spoza obszaru UE".Trim.ToUpper : __Registry.Export = 1
                                    Case "eksport - zwrot VAT".Trim.ToUpper : __Registry.Export = 2
                                    Case "dostawa/nabycie wewnątrzwspólnotowa".Trim.ToUpper, "Z obszaru UE".Trim.ToUpper : __Registry.Export = 3
                                    Case "dostawa/nabycie wewnątrzunijna trójstrona".Trim.ToUpper : __Registry.Export = 4
                                    Case "krajowa - podatnikiem jest nabywca".Trim.ToUpper : __Registry.Export = 5
                                    Case "dostawa poza terytorium kraju".Trim.ToUpper : __Registry.Export = 6
                                    Case "poza terytorium kraju (stawka NP)".Trim.ToUpper : __Registry.Export = 7
                                End Select

                            End If

                            '________________________________________________________________________________________________________________________________
                            'Waluta do VAT


                            If __Waluta.Trim.ToUpper <> "BRAK" Then
                                ' An @ prefix gives one fixed currency for all rows, so the
                                ' default '@EUR' yields EUR; otherwise the setting names the
                                ' column holding the symbol. PLN skips the whole currency setup.
                                Dim waluta As String = "PLN"

                                If Mid(__Waluta, 1, 1) = "@" Then
                                    waluta = Mid(__Waluta, 2)
                                Else
                                    waluta = _DataTable_Row(__Waluta) & ""
                                End If

                                'Kontrole obsługi kursu waluty

                                If waluta <> "PLN" Then

                                    'Ustawianie waluty do RejestryVAT
                                    Dim pom_RejestryVAT_Waluta_VAT As CDNHeal.Waluta = JK_OPT_Sesja.CreateObject("CDN.Waluty").Item("WNa_Symbol='" & waluta.Replace("'", "''") & "'")
                                    ' The currency found by symbol becomes both the document
                                    ' currency and the VAT currency. The rate type is the one
                                    ' picked in ComboBox_Waluta, or '<-->' when
                                    ' CheckBox_Kurs_Reczny is ticked.
                                    __Registry.Waluta = pom_RejestryVAT_Waluta_VAT
                                    __Registry.WalutaDoVAT = pom_RejestryVAT_Waluta_VAT
                                    Dim pom_Kurs As Object = JK_OPT_Sesja.CreateObject("CDN.TypyKursowWalut").Item("WKu_Symbol='" & IIf(CheckBox_Kurs_Reczny.Checked, "<-->", ComboBox_Waluta.SelectedValue.ToString.Trim) & "'")
                                    __Registry.KursDoKsiegowania = 1
                                    __Registry.TypKursuWaluty = pom_Kurs
                                    __Registry.TypKursuWalutyDoVAT = pom_Kurs

                                    ' With a PLATNOSC_VAT_W_PLN column whose cell reads TAK, the
                                    ' VAT currency is switched back to PLN while the document
                                    ' currency stays foreign.
                                    If __PLATNOSC_VAT_W_PLN.Trim.ToUpper <> "BRAK" And __Waluta.Trim.ToUpper <> "BRAK" Then
                                        Dim pom_kolumna_PlatnoscVAT_PLN As String = _DataTable_Row(__PLATNOSC_VAT_W_PLN).ToString.ToUpper & ""
                                        If pom_kolumna_PlatnoscVAT_PLN = "TAK" And waluta <> "PLN" Then
                                            Dim pom_RejestryVAT_Waluta_VAT_PLN As CDNHeal.Waluta = JK_OPT_Sesja.CreateObject("CDN.Waluty").Item("WNa_Symbol='PLN'")
                                            __Registry.WalutaDoVAT = pom_RejestryVAT_Waluta_VAT_PLN
                                        End If
                                    End If

                                    ' Recalculates the entry after the currency change; it is
                                    ' called again after each change of the rate date below, so
                                    ' the amounts follow the final rate settings.
                                    __Registry.PrzeliczPoZmianieWaluty("Waluta")


                                    'NA VAT-REJESTRY
                                    If CheckBox_Kurs_Reczny.Checked = False Then    'Nie jest to kurs reczny
                                        ' Automatic rate: the rate date comes from the DataKur
                                        ' column when its cell is not empty, and the entry is
                                        ' recalculated; with no such column or an empty cell the
                                        ' rate date is not set here.
                                        If __DataKur.Trim.ToUpper <> "BRAK" Then
                                            If JK_Null(_DataTable_Row(__DataKur), "").ToString.Trim <> "" Then

                                                __Registry.DataKur = JK_Data_Parse(_DataTable_Row(__DataKur) & "", "").Value
                                                __Registry.PrzeliczPoZmianieWaluty("Waluta")

                                            End If
                                        End If
                                    Else
                                        ' Manual rate: the rate date comes from the DataKur column
                                        ' if one is configured, and an empty cell leaves it unset;
                                        ' without that column it is derived from the document
                                        ' dates below.
                                        If __DataKur.Trim.ToUpper <> "BRAK" Then
                                            If JK_Null(_DataTable_Row(__DataKur), "").ToString.Trim <> "" Then
                                                __Registry.DataKur = JK_Data_Parse(_DataTable_Row(__DataKur) & "", "").Value
                                            End If
                                        Else 'Kurs obliczony na podstawie: data wystawienia + data sprzedaży/data wpływu/data wystawienia - prawdopodobnie nie bylo kolumny

                                            ' Each candidate date starts at Now, so a date whose
                                            ' column is BRAK, or whose purchase, sale or receipt
                                            ' cell is empty, contributes Now; the three are
                                            ' combined with JK_MIN.
                                            Dim pom_date1 As Date = Now
                                            Dim pom_date2 As Date = Now
                                            Dim pom_date3 As Date = Now
                                            If __Data_wystawienia.Trim.ToUpper <> "BRAK" Then pom_date1 = JK_Data_Parse(_DataTable_Row(__Data_wystawienia) & "", "").Value

                                            If ComboBox1.Text = "Sprzedaż" Then
                                                If __Data_sprzedazy.Trim.ToUpper <> "BRAK" Then
                                                    If ("" & _DataTable_Row(__Data_sprzedazy)) <> "" Then
                                                        pom_date2 = JK_Data_Parse(_DataTable_Row(__Data_sprzedazy) & "", "").Value
                                                    End If
                                                End If
                                            Else
                                                If __Data_zakupu.Trim.ToUpper <> "BRAK" Then
                                                    If ("" & _DataTable_Row(__Data_zakupu)) <> "" Then
                                                        pom_date2 = JK_Data_Parse(_DataTable_Row(__Data_zakupu) & "", "").Value
                                                    End If
                                                End If
                                            End If

                                            If __Data_wplywu.Trim.ToUpper <> "BRAK" Then
                                                If ("" & _DataTable_Row(__Data_wplywu)) <> "" Then
                                                    pom_date3 = JK_Data_Parse(_DataTable_Row(__Data_wplywu) & "", "").Value
                                                End If
                                            End If

                                            __Registry.DataKur = JK_MIN(pom_date1, JK_MIN(pom_date2, pom_date3))

                                        End If
                                        ' Recalculated once after either manual branch has settled
                                        ' the rate date; the manual rate values are written after
                                        ' this.
                                        __Registry.PrzeliczPoZmianieWaluty("Waluta")


                                        ' KursL is written to the document rate and the VAT rate
                                        ' only under a manual rate; with an automatic rate the
                                        ' KursL column is not read.
                                        If __KursL.Trim.ToUpper <> "BRAK" Then
                                            __Registry.KursL = _DataTable_Row(__KursL) & ""
                                            __Registry.KursLDoVAT = _DataTable_Row(__KursL) & ""
                                        End If
                                    End If

                                End If

                            End If

                            ' Category lookup by detail code: a per-row column (Kategoria_P for
                            ' sales, Kategoria_K for purchases) takes priority over the fixed code
                            ' in the matching _stala setting; with both set to BRAK no category is
                            ' set.
                            If ComboBox1.Text = "Sprzedaż" Then
                                If __Kategoria_P.Trim.ToUpper <> "BRAK" Then
                                    Dim Kategoria As CDNHeal.Kategoria = JK_OPT_Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodSzczegol='" & CStr(_DataTable_Row(__Kategoria_P) & "").Replace("'", "''") & "'")
                                    __Registry.Kategoria = Kategoria
                                Else
                                    If __Kategoria_P_stala.Trim.ToUpper <> "BRAK" Then
                                        Dim Kategoria As CDNHeal.Kategoria = JK_OPT_Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodSzczegol='" & __Kategoria_P_stala.Replace("'", "''") & "'")
                                        __Registry.Kategoria = Kategoria
                                    End If
                                End If
                            Else
                                If __Kategoria_K.Trim.ToUpper <> "BRAK" Then
                                    Dim Kategoria As CDNHeal.Kategoria = JK_OPT_Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodSzczegol='" & CStr(_DataTable_Row(__Kategoria_K) & "").Replace("'", "''") & "'")
                                    __Registry.Kategoria = Kategoria
                                Else
                                    If __Kategoria_K_stala.Trim.ToUpper <> "BRAK" Then
                                        Dim Kategoria As CDNHeal.Kategoria = JK_OPT_Sesja.CreateObject("CDN.Kategorie").Item("Kat_KodSzczegol='" & __Kategoria_K_stala.Replace("'", "''") & "'")
                                        __Registry.Kategoria = Kategoria
                                    End If
                                End If
                            End If

                            ' The description column goes into the entry's category description
                            ' field.
                            If __Opis.Trim.ToUpper <> "BRAK" Then
                                __Registry.KategoriaOpis = _DataTable_Row(__Opis) & ""
                            End If
                            ' Runs for every new entry after the currency block, so its result
                            ' replaces the KursDoKsiegowania = 1 set there: only a sheet value TAK
                            ' gives 1, and a missing column or any other value gives 0.
                            If __Inny_kurs_do_księgowania.Trim.ToUpper <> "BRAK" Then
                                If _DataTable_Row(__Inny_kurs_do_księgowania).ToString.ToUpper & "" = "TAK" Then
                                    __Registry.KursDoKsiegowania = 1
                                Else
                                    __Registry.KursDoKsiegowania = 0
                                End If
                            Else
                                __Registry.KursDoKsiegowania = 0
                            End If

                            ' '@-' defers the correction flag until the row's items exist;
                            ' otherwise TAK or 1 in the column marks a correction and anything
                            ' else clears it.
                            If __Korekta.Trim.ToUpper <> "BRAK" Then
                                If __Korekta = "@-" Then
                                    'Korekta ustalana po dodaniu pozycji
                                Else
                                    __Registry.Korekta = IIf(_DataTable_Row(__Korekta).ToString.ToUpper & "" = "TAK", 1, IIf(_DataTable_Row(__Korekta).ToString.ToUpper & "" = "1", 1, 0))
                                End If

                            End If

                            ' A correction-number column overrides the flag set above: a non-empty
                            ' cell marks a correction and records the corrected document's number
                            ' upper-cased, and an empty cell clears the flag.
                            If __Korekta_Numer.Trim.ToUpper <> "BRAK" Then
                                __Registry.Korekta = IIf(_DataTable_Row(__Korekta_Numer).ToString.ToUpper & "" <> "", 1, 0)
                                __Registry.KorektaDo = _DataTable_Row(__Korekta_Numer).ToString.ToUpper & ""
                            End If

                        End If

                        'Dodawanie pozycji dla vat-a
                        If __NETTOWal_0.Trim.ToUpper <> "BRAK" Or __NETTOWal_8.Trim.ToUpper <> "BRAK" Or __NETTOWal_23.Trim.ToUpper <> "BRAK" Then

                            ' When any per-rate net column is configured, each of the 0, 8 and 23
                            ' columns adds its own item if its cell is non-empty and not zero. The
                            ' comparison with 0 converts the text to a number, so '0' is skipped
                            ' and a non-numeric cell throws into the row's Catch. Otherwise a
                            ' single item is built from the general NETTOWal column with rate code
                            ' -1.
                            If __NETTOWal_0.Trim.ToUpper <> "BRAK" Then
                                If _DataTable_Row(__NETTOWal_0) & "" <> "" AndAlso _DataTable_Row(__NETTOWal_0) & "" <> 0 Then
                                    Dodaj_Element(0, __Registry, _DataTable_Row, __Typ_Dokumentu = "M")
                                End If
                            End If
                            If __NETTOWal_8.Trim.ToUpper <> "BRAK" Then
                                If _DataTable_Row(__NETTOWal_8) & "" <> "" AndAlso _DataTable_Row(__NETTOWal_8) & "" <> 0 Then
                                    Dodaj_Element(8, __Registry, _DataTable_Row, __Typ_Dokumentu = "M")
                                End If
                            End If
                            If __NETTOWal_23.Trim.ToUpper <> "BRAK" Then
                                If _DataTable_Row(__NETTOWal_23) & "" <> "" AndAlso _DataTable_Row(__NETTOWal_23) & "" <> 0 Then
                                    Dodaj_Element(23, __Registry, _DataTable_Row, __Typ_Dokumentu = "M")
                                End If
                            End If

                        Else
                            ' NETTOWal must name an existing column here, since this branch reads
                            ' it without a BRAK test.
                            If _DataTable_Row(__NETTOWal) & "" <> "" AndAlso _DataTable_Row(__NETTOWal) & "" <> 0 Then
                                Dodaj_Element(-1, __Registry, _DataTable_Row, __Typ_Dokumentu = "M")
                            End If
                        End If

                        ' With '@-' the flag is recomputed after every row of the run from the
                        ' entry's running net total, so the last row decides: a run whose items
                        ' sum to -10 ends as a correction, and one summing to 0 or more does not.
                        If __Korekta.Trim.ToUpper <> "BRAK" Then
                            If __Korekta = "@-" Then
                                'Jeżeli wartość netto jest ujemna to korekta
                                __Registry.Korekta = IIf(__Registry.RazemNettoWal < 0, 1, 0)
                            End If

                        End If

                    End If

                Catch ex As Exception
                    ' A row error is logged and the loop moves on; an entry opened earlier stays
                    ' open and keeps collecting items from later rows of its run.
                    If Not IsNothing(ex.InnerException) Then
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message, False, "", False, False)
                    Else
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & ex.Message, False, "", False, False)
                    End If

                End Try

            Next

            ' After the loop the last run is still open; it gets the same duplicate check as the
            ' others, but the Save below runs regardless of the batch counter.
            If __NotPodmiot Then
                Dim Blad As String = ""

                If __SprawdzDuplikatVATEx.Trim.ToUpper = "TAK" Then
                    Try
                        Blad = __Registry.SprawdzDuplikatVATEx(0)
                    Catch exB As Exception
                        Blad = "'Błąd kontroli duplikatów! " & exB.Message & "'"
                        LOG_Zapisz_do_LOGu("Błąd kontroli duplikatów! " & exB.Message, "", "Ścieżka do plików LOG")
                    End Try
                End If

                ' A refused entry leaves the session. The save writes the last entry, or when it
                ' was refused, the entries accepted since the last save.
                If Blad <> "" Then JK_OPT_Sesja.CreateObject("CDN.RejestryVat").Delete(__Registry)
                'Dla ostatniego kontrahenta
                Try
                    JK_OPT_Sesja.Save()
                Catch ex As Exception
                    If Not IsNothing(ex.InnerException) Then
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! (Sesja.Save) " & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message, False, "", False, False)
                    Else
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! (Sesja.Save) " & vbCrLf & ex.Message, False, "", False, False)
                    End If
                    ' The entry was not saved, so it gets no margin document.
                    Generuj_Dokument_Marzy = False
                End Try

                ' Sprawdzanie kontroli duplikatów
                If Blad = "" Then

                    ' JK_Redukuj_Pamiec runs only when the last entry passed the duplicate check.
                    JK_Redukuj_Pamiec()

                    ' Mirrors the in-loop margin block for the final entry, using the type and
                    ' amount still held from when that entry was filled.
                    If Generuj_Dokument_Marzy Then
                        If ComboBox1.Text = "Sprzedaż" Then
                            If __Typ_Dokumentu.Trim.ToUpper = "M" Then
                                Try
                                    Form_Status_Dodaj_Opis("#SGeneruję dokument VAT Marża...", False, "", False, False)
                                    Dim Generuj_Dokument_Marzy_KwotaMarzy As Double = Math.Round(CDbl(__KwotaMarzy.Replace(".", ",")), 2, MidpointRounding.AwayFromZero)

                                    Dim Generuj_Dokument_Marzy_Marza As CDNRVAT.VATClass
                                    Dim Generuj_Dokument_Marzy_FMarza As CDNRVAT.VATClass

                                    Generuj_Dokument_Marzy_Marza = JK_OPT_Sesja.CreateObject("CDN.RejestryVAT", "VaN_VaNID=" & __Registry.ID)
                                    Generuj_Dokument_Marzy_FMarza = JK_OPT_Sesja.CreateObjectEx("CDN.REJESTRYVAT", "0", __Registry.ID)

                                    Generuj_Dokument_Marzy_Marza.ROSaveMode = 1
                                    Dim PlatnoscDokumentu As OP_KASBOLib.PlatnoscDokumentuClass = Generuj_Dokument_Marzy_Marza.PlatnoscDokumentu
                                    PlatnoscDokumentu.RozliczanieZaliczek = 0
                                    PlatnoscDokumentu.RozliczeniaAutomatyczne = 0
                                    PlatnoscDokumentu.BlokadaGeneracjiPlatnosciPrzyZapisie = 1

                                    'Dokument VAT Marza:  http://swww.comarch.pl/ERP/Helpy/win64/RR2015.1/Content/69_Nowoci_w_Programie/Ksigowo/Dokument_Vat_marza.htm

                                    Generuj_Dokument_Marzy_FMarza.GenerujFMarza(Generuj_Dokument_Marzy_Marza, Generuj_Dokument_Marzy_Rejestr, __Registry.NumerPelny, "23.00 2  0.00 0 PL", Generuj_Dokument_Marzy_KwotaMarzy, __Registry.KwotaCalkowitaNettoSys)
                                    JK_OPT_Sesja.Save()

                                    Form_Status_Dodaj_Opis("#SZapisano dokument VAT Marża (" & Generuj_Dokument_Marzy_FMarza.NumerPelny & ").", False, "", False, False)
                                    oo()

                                Catch ex As Exception
                                    If Not IsNothing(ex.InnerException) Then
                                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT Marża! (Sesja.Save) " & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message, False, "", False, False)
                                    Else
                                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT Marża! (Sesja.Save) " & vbCrLf & ex.Message, False, "", False, False)
                                    End If
                                End Try
                                oo()
                            End If
                        End If
                    End If

                Else

                    ' Reports the duplicates of the last entry; the entry itself was deleted
                    ' before the Save above.
                    Dim nr_VAT As String = ""
                    If IsNumeric(Blad) Then
                        Dim __VAT_Par_nagl As DataTable = Tabela_Select("VaN_Lp, VaN_Dokument", "cdn.VatNag", "VaN_VaNID in (" & Blad & ")", "", False, 0)
                        For Each __VAT_Par_nagl_row As DataRow In __VAT_Par_nagl.Rows
                            nr_VAT &= "Lp VAT2: " & __VAT_Par_nagl_row("VaN_Lp").ToString.Trim & " dokument: " & __VAT_Par_nagl_row("VaN_Dokument").Trim & " , "
                        Next
                    Else
                        nr_VAT = Blad
                    End If

                    Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - (" & __Registry.Dokument & ") duplikacja z dokumentem(ami): " & nr_VAT, False, "", False, False)

                End If
            End If

            ' Wylogowanie is called once, after the last entry, and only when the table had rows.
            Wylogowanie()
            My.Application.DoEvents()

        End If

        ' The status label is cleared whether or not any rows were processed.
        TSL_Status.Visible = True
        TSL_Status.Text = ""

    End Sub


    ''' <summary>
    ''' Adds one item to rVat from a sheet row. stVAT picks the column set: 0, 8 or 23 read the
    ''' per-rate net, VAT and system-currency columns, and -1 reads the general ones. The rate comes
    ''' from the STAWKA_VAT column when one is configured, otherwise from stVAT unless it is -1.
    ''' _Typ_Marza tells whether the entry's type is M.
    ''' </summary>
    Private Sub Dodaj_Element(ByVal stVAT As Integer, ByRef rVat As CDNRVAT.VATClass, ByVal _DataTable_Row As DataRow, ByVal _Typ_Marza As Boolean)


        Dim Vat_ElementNTW As CDNRVAT.VATElement = rVat.Elementy.AddNew

        ' Two independent category slots per item, each looked up by detail code from its own
        ' column.
        If __Kategoria_POS.Trim.ToUpper <> "BRAK" Then
            Dim Kategoria As CDNHeal.Kategoria = JK_OPT_Sesja.createObject("CDN.Kategorie").Item("Kat_KodSzczegol='" & CStr(_DataTable_Row(__Kategoria_POS) & "").Replace("'", "''") & "'")
            Vat_ElementNTW.Kategoria = Kategoria
        End If
        If __Kategoria_POS2.Trim.ToUpper <> "BRAK" Then
            Dim Kategoria As CDNHeal.Kategoria = JK_OPT_Sesja.createObject("CDN.Kategorie").Item("Kat_KodSzczegol='" & CStr(_DataTable_Row(__Kategoria_POS2) & "").Replace("'", "''") & "'")
            Vat_ElementNTW.Kategoria2 = Kategoria
        End If

        If __STAWKA_VAT.Trim.ToUpper <> "BRAK" Then
            ' And binds tighter than Or, so this reads (margin And '0') Or 'NP' Or 'ZW'. NP, and 0
            ' on a margin entry, give a not-subject flag at rate 0, while ZW gives an exempt flag
            ' at rate 0. A 0 on a non-margin entry goes to the numeric branch instead.
            If _Typ_Marza And _DataTable_Row(__STAWKA_VAT).ToString.Trim = "0" Or _DataTable_Row(__STAWKA_VAT).ToString.Trim = "NP" Or _DataTable_Row(__STAWKA_VAT).ToString.Trim = "ZW" Then
                If _Typ_Marza And _DataTable_Row(__STAWKA_VAT).ToString.Trim = "0" Or _DataTable_Row(__STAWKA_VAT).ToString.Trim = "NP" Then
                    Vat_ElementNTW.Stawka = 0 '(wybieraj bez "%")
                    Vat_ElementNTW.Flaga = CDNRVAT.FlagaTypeEnum.VAT_NIEPODLEGAJACA
                Else
                    Vat_ElementNTW.Stawka = 0 '(wybieraj bez "%")
                    Vat_ElementNTW.Flaga = CDNRVAT.FlagaTypeEnum.VAT_ZWOLNIONA
                End If

            Else
                Try
                    ' Numeric rates below 1 are fractions and are scaled, so 0.23 becomes 23;
                    ' values of 1 or more are used as they are, with any % removed. Text such as
                    ' '23%' cannot be compared with 1, so it throws and the Catch strips the % to
                    ' give 23.
                    If _DataTable_Row(__STAWKA_VAT) < 1 Then
                        Vat_ElementNTW.Stawka = (_DataTable_Row(__STAWKA_VAT) & "") * 100
                    Else
                        Vat_ElementNTW.Stawka = (_DataTable_Row(__STAWKA_VAT) & "").ToString.Replace("%", "")
                    End If
                Catch ex As Exception
                    Vat_ElementNTW.Stawka = (_DataTable_Row(__STAWKA_VAT) & "").ToString.Replace("%", "")
                End Try
            End If
        Else
            ' Without a rate column, -1 leaves the item's rate untouched.
            If stVAT <> -1 Then
                Vat_ElementNTW.Stawka = stVAT
            End If
        End If

        ' A status column overrides any flag set by the rate logic above; values other than the
        ' three listed leave the flag as it was.
        If __Status_VAT.Trim.ToUpper <> "BRAK" Then

            Select Case _DataTable_Row(__Status_VAT).ToString.ToUpper & ""
                Case "ZWOLNIONA" : Vat_ElementNTW.Flaga = CDNRVAT.FlagaTypeEnum.VAT_ZWOLNIONA
                Case "OPODATKOWANA" : Vat_ElementNTW.Flaga = CDNRVAT.FlagaTypeEnum.VAT_OPODATKOWANA
                Case "NIE PODLEGA" : Vat_ElementNTW.Flaga = CDNRVAT.FlagaTypeEnum.VAT_NIEPODLEGAJACA
            End Select

        End If

        ' Sales read the proportion column and purchases the deduction column, both into
        ' Odliczenia with the same three enum values; only purchases get a purchase kind.
        If ComboBox1.Text = "Sprzedaż" Then
            If __UWZ_W_PROPORCJI.Trim.ToUpper <> "BRAK" Then
                Select Case _DataTable_Row(__UWZ_W_PROPORCJI).ToString.ToUpper & ""
                    Case "UWZGLĘDNIAJ" : Vat_ElementNTW.Odliczenia = CDNRVAT.OdliczeniaTypeEnum.V_ODLICZENIA
                    Case "NIE UWZGLĘDNIAJ" : Vat_ElementNTW.Odliczenia = CDNRVAT.OdliczeniaTypeEnum.BEZ_ODLICZEN
                    Case "TYLKO W MIANOWNIKU" : Vat_ElementNTW.Odliczenia = CDNRVAT.OdliczeniaTypeEnum.ODLICZENIA_WARUNKOWE
                End Select
            End If
        Else
            'Zakup
            If __ODLICZENIA_VAT.Trim.ToUpper <> "BRAK" Then
                Select Case _DataTable_Row(__ODLICZENIA_VAT).ToString.ToUpper & ""
                    Case "TAK" : Vat_ElementNTW.Odliczenia = CDNRVAT.OdliczeniaTypeEnum.V_ODLICZENIA
                    Case "NIE" : Vat_ElementNTW.Odliczenia = CDNRVAT.OdliczeniaTypeEnum.BEZ_ODLICZEN
                    Case "WARUNKOWO" : Vat_ElementNTW.Odliczenia = CDNRVAT.OdliczeniaTypeEnum.ODLICZENIA_WARUNKOWE
                End Select
            End If

            If __Rodzaj_zakupu.Trim.ToUpper <> "BRAK" Then

                ' The same upper-case and substring mapping as for the settlement method; the
                ' mapped text then selects purchase kinds 1 to 7, and unmatched text leaves
                ' RodzajZakupu untouched.
                Dim pom_Rodzaj_zakupu As String = _DataTable_Row(__Rodzaj_zakupu).ToString.ToUpper & ""

                For Each __Rodzaj_zakupu_Mapowanie_n As Object In __Rodzaj_zakupu_Mapowanie
                    If __Rodzaj_zakupu_Mapowanie_n(0).ToString.Trim.ToUpper <> "" And __Rodzaj_zakupu_Mapowanie_n(1).ToString.Trim.ToUpper <> "" Then
                        pom_Rodzaj_zakupu = pom_Rodzaj_zakupu.Replace(__Rodzaj_zakupu_Mapowanie_n(0).ToString.Trim.ToUpper, __Rodzaj_zakupu_Mapowanie_n(1).ToString.Trim.ToUpper)
                    End If
                Next

                Select Case pom_Rodzaj_zakupu
                    Case "TOWARY" : Vat_ElementNTW.RodzajZakupu = 1
                    Case "INNE" : Vat_ElementNTW.RodzajZakupu = 2
                    Case "ŚRODKI TRWAŁE" : Vat_ElementNTW.RodzajZakupu = 3
                    Case "USŁUGI" : Vat_ElementNTW.RodzajZakupu = 4
                    Case "ŚRODKI TRANSPORTU" : Vat_ElementNTW.RodzajZakupu = 5
                    Case "NIERUCHOMOŚCI" : Vat_ElementNTW.RodzajZakupu = 6
                    Case "PALIWO" : Vat_ElementNTW.RodzajZakupu = 7
                End Select
            End If

        End If

        ' Amounts are assigned as text and converted by the item's properties. System-currency
        ' amounts are written only for non-PLN documents, with the currency found the same way as
        ' in the header, so each item agrees with its entry.
        Select Case stVAT
            Case -1 ' "Razem - netto waluta podstawowa" --- "Razem - kwota VAT waluta podstawowa"
                If __NETTOWal.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.Netto = _DataTable_Row(__NETTOWal) & ""
                If __VATWal.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.VAT = _DataTable_Row(__VATWal) & ""
                If __Waluta.Trim.ToUpper <> "BRAK" Then
                    Dim waluta As String = "PLN"
                    If Mid(__Waluta, 1, 1) = "@" Then
                        waluta = Mid(__Waluta, 2)
                    Else
                        waluta = _DataTable_Row(__Waluta) & ""
                    End If
                    If waluta <> "PLN" Then
                        If __NettoSys.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.NettoSys = _DataTable_Row(__NettoSys) & ""
                        If __NettoSysDoVAT.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.NettoSysDoVAT = _DataTable_Row(__NettoSysDoVAT) & ""
                        If __VATSys.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.VATSys = _DataTable_Row(__VATSys) & ""
                        If __VATSysDoVAT.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.VATSysDoVAT = _DataTable_Row(__VATSysDoVAT) & ""
                    End If
                End If
            ' Cases 0, 8 and 23 repeat the -1 pattern, each with the column set of its own rate.
            Case 0
                If __NETTOWal_0.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.Netto = _DataTable_Row(__NETTOWal_0) & ""
                If __VATWal_0.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.VAT = _DataTable_Row(__VATWal_0) & ""
                If __Waluta.Trim.ToUpper <> "BRAK" Then
                    Dim waluta As String = "PLN"
                    If Mid(__Waluta, 1, 1) = "@" Then
                        waluta = Mid(__Waluta, 2)
                    Else
                        waluta = _DataTable_Row(__Waluta) & ""
                    End If
                    If waluta <> "PLN" Then
                        If __NettoSys_0.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.NettoSys = _DataTable_Row(__NettoSys_0) & ""
                        If __NettoSysDoVAT_0.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.NettoSysDoVAT = _DataTable_Row(__NettoSysDoVAT_0) & ""
                        If __VATSys_0.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.VATSys = _DataTable_Row(__VATSys_0) & ""
                        If __VATSysDoVAT_0.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.VATSysDoVAT = _DataTable_Row(__VATSysDoVAT_0) & ""
                    End If
                End If
            Case 8
                If __NETTOWal_8.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.Netto = _DataTable_Row(__NETTOWal_8) & ""
                If __VATWal_8.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.VAT = _DataTable_Row(__VATWal_8) & ""
                If __Waluta.Trim.ToUpper <> "BRAK" Then
                    Dim waluta As String = "PLN"
                    If Mid(__Waluta, 1, 1) = "@" Then
                        waluta = Mid(__Waluta, 2)
                    Else
                        waluta = _DataTable_Row(__Waluta) & ""
                    End If
                    If waluta <> "PLN" Then
                        If __NettoSys_8.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.NettoSys = _DataTable_Row(__NettoSys_8) & ""
                        If __NettoSysDoVAT_8.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.NettoSysDoVAT = _DataTable_Row(__NettoSysDoVAT_8) & ""
                        If __VATSys_8.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.VATSys = _DataTable_Row(__VATSys_8) & ""
                        If __VATSysDoVAT_8.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.VATSysDoVAT = _DataTable_Row(__VATSysDoVAT_8) & ""
                    End If
                End If
            Case 23
                If __NETTOWal_23.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.Netto = _DataTable_Row(__NETTOWal_23) & ""
                If __VATWal_23.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.VAT = _DataTable_Row(__VATWal_23) & ""
                If __Waluta.Trim.ToUpper <> "BRAK" Then
                    Dim waluta As String = "PLN"
                    If Mid(__Waluta, 1, 1) = "@" Then
                        waluta = Mid(__Waluta, 2)
                    Else
                        waluta = _DataTable_Row(__Waluta) & ""
                    End If
                    If waluta <> "PLN" Then
                        If __NettoSys_23.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.NettoSys = _DataTable_Row(__NettoSys_23) & ""
                        If __NettoSysDoVAT_23.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.NettoSysDoVAT = _DataTable_Row(__NettoSysDoVAT_23) & ""
                        If __VATSys_23.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.VATSys = _DataTable_Row(__VATSys_23) & ""
                        If __VATSysDoVAT_23.Trim.ToUpper <> "BRAK" Then Vat_ElementNTW.VATSysDoVAT = _DataTable_Row(__VATSysDoVAT_23) & ""
                    End If
                End If

        End Select

    End Sub

    'Wczytaj_XLS()---------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub Wczytaj_XLS()

        ' Lets the user pick a workbook and opens an OLE DB connection to it with the first row
        ' read as headers; Button_WczytajArkusz reads the data later. _DataTable is replaced here,
        ' so each newly opened file starts with an empty table, and saving stays disabled until a
        ' sheet is read.
        _DataTable = New DataTable

        Button_Zapisz.Enabled = False
        OpenFileDialog1.Filter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
        OpenFileDialog1.FileName = "*.xlsx"

        Me.OpenFileDialog1.ShowDialog()
        Me.Refresh()

        ' Cancelling leaves FileName at its preset pattern, which this test treats as no choice,
        ' so no connection is attempted.
        If OpenFileDialog1.FileName <> "*.xls" And OpenFileDialog1.FileName <> "*.xlsx" Then

            JK_Progres_Pokaz_Center_Form(Me, JK_Progres)
            Try

                connectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & OpenFileDialog1.FileName & ";Extended Properties='Excel 12.0;HDR=YES';"

                excelConnection = New OleDbConnection(connectionString)
                ' On failure the progress is hidden and the error shown;
                ' CheckBox_Excel_CheckedChanged checks the connection state before listing sheets,
                ' so an unopened connection lists nothing.
                excelConnection.Open()

            Catch ex As Exception
                JK_Progres_Ukryj(JK_Progres)
                JK_Komunikat(_Tlo._Red, _Ikona.Komunikat, "Błąd", ex.Message, "", _Button_Ikona.OK, "", , True, -1, DialogResult.OK, -1, "", , Nothing)
            End Try
            JK_Progres_Ukryj(JK_Progres)

        End If

    End Sub


    ''' <summary>
    ''' Unchecking and rechecking CheckBox_Excel forces its CheckedChanged handler to run, since
    ''' setting Checked to the value it already has raises no event; the handler then lists the
    ''' sheets of the newly opened workbook.
    ''' </summary>
    Private Sub Button_Wczytaj_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj.Click

        Wczytaj_XLS()
        CheckBox_Excel.Checked = False
        CheckBox_Excel.Checked = True

        Button_WczytajArkusz.Enabled = True

    End Sub

    ''' <summary>
    ''' After an import the sheet controls are reset, so the same data cannot be read into the table
    ''' again without opening a workbook anew.
    ''' </summary>
    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click

        Zapisz_XLS()

        CheckBox_Excel.Checked = False
        Button_WczytajArkusz.Enabled = False
        CheckBox_Excel.Enabled = False


    End Sub

    ''' <summary>
    ''' Creates the program's own table on first use: sql.txt from the program folder is wrapped in
    ''' an IF NOT EXISTS test on dbo.JK_ImportVAT_AUTO1, so the script runs only while that table is
    ''' missing. The file must therefore hold statements that are valid inside a BEGIN ... END
    ''' block, and a missing file makes the StreamReader constructor throw.
    ''' </summary>
    Private Sub sprawdz_tabele()
        Dim cSpr As StreamReader
        cSpr = New StreamReader(JK_LastChar(My.Application.Info.DirectoryPath, "\") & "sql.txt")
        Dim fileReader As String = ""

        fileReader = cSpr.ReadToEnd()
        cSpr.Close()


        Dim strSQL As String = ""
        strSQL &= "IF not EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_ImportVAT_AUTO1]') AND type in (N'U'))" & vbCrLf
        strSQL &= "begin" & vbCrLf
        strSQL &= (fileReader) & vbCrLf
        strSQL &= "end" & vbCrLf
        Tabela_WykonajPolecenie(strSQL, False, 0)
    End Sub


    ''' <summary>
    ''' Dodaj_Vat runs only after a successful automatic login to the database chosen in
    ''' ComboBox_Bazy_Wielofirmowosc; after a failed login nothing is imported and Button_Zapisz
    ''' stays enabled.
    ''' </summary>
    Private Sub Zapisz_XLS()
        If JK_CDN_LogowanieAutomatyczne("KB;KP", ComboBox_Bazy_Wielofirmowosc) = True Then
            Dodaj_Vat()
            Button_Zapisz.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Switching between sales and purchases changes which columns and sheet apply, so the data
    ''' must be read again before it can be saved.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged

        Button_Zapisz.Enabled = False

    End Sub

    ''' <summary>
    ''' The date picker matters only for purchases, where it replaces the receipt date as the record
    ''' date.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged

        DateTimePicker1.Enabled = CheckBox2.Checked

    End Sub

    ''' <summary>
    ''' With a manual rate the type list is disabled, because the import then uses the '&lt;--&gt;'
    ''' rate type instead of the selected one.
    ''' </summary>
    Private Sub CheckBox_Kurs_Reczny_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Kurs_Reczny.CheckedChanged
        If CheckBox_Kurs_Reczny.Checked = True Then
            ComboBox_Waluta.Enabled = False
        Else
            ComboBox_Waluta.Enabled = True
        End If


    End Sub

    ''' <summary>
    ''' Checked means the sheet is chosen from ComboBox_Arkusz, filled from the workbook's table
    ''' schema; unchecked means Button_WczytajArkusz uses the sheet name configured for the mode.
    ''' </summary>
    Private Sub CheckBox_Excel_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Excel.CheckedChanged

        If _load Then Exit Sub 'Nie chcimy wykonywać podczas ładowania

        If CheckBox_Excel.Checked Then

            ' Nothing to list until Wczytaj_XLS has opened a connection.
            If excelConnection Is Nothing OrElse excelConnection.State <> ConnectionState.Open Then Exit Sub

            Dim Tabela_Arkuszy As DataTable
            Tabela_Arkuszy = excelConnection.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

            ComboBox_Arkusz.DataSource = Tabela_Arkuszy
            ComboBox_Arkusz.DisplayMember = "TABLE_NAME"

            ' Sheet names in this schema end with $, so the query uses the selected name as it is.
            ComboBox_Arkusz.SelectedIndex = 0

            ComboBox_Arkusz.Enabled = True
        Else
            ComboBox_Arkusz.Enabled = False
            ComboBox_Arkusz.DataSource = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Builds and runs the SELECT that loads the sheet into _DataTable. Odczytaj_Parametry_Kolumn
    ''' must return True first. Then the contractor and number columns, both in brackets, form the
    ''' order clause chosen by __Sortowanie, and that order decides how rows group into entries in
    ''' Dodaj_Vat.
    ''' </summary>
    Private Sub Button_WczytajArkusz_Click(sender As Object, e As EventArgs) Handles Button_WczytajArkusz.Click

        'Dla sprawdzenia parametrów
        If Odczytaj_Parametry_Kolumn(ComboBox1.Text = "Sprzedaż") Then

            Dim pom_Numer_Przychod As String = ""
            If ComboBox1.Text = "Sprzedaż" Then
                If __Numer_Przy.Trim.ToUpper <> "BRAK" Then pom_Numer_Przychod = "[" & __Numer_Przy & "]"
            Else
                If __Numer_Kosz.Trim.ToUpper <> "BRAK" Then pom_Numer_Przychod = "[" & __Numer_Kosz & "]"
            End If


            Dim pom_Podmiot As String = ""
            Dim Zapytanie_SQL As String
            Try
                ' Contractor columns are joined with commas, each in brackets, giving
                ' [merchant_id] for one column or [a],[b] for two.
                For Each __Podmiot_pom_n As String In __Podmiot_pom
                    pom_Podmiot = pom_Podmiot & IIf(pom_Podmiot.Trim <> "", ",", "") & "[" & __Podmiot_pom_n.Trim & "]"
                Next
            Catch ex As Exception
                Form_Status_Dodaj_Opis("#CBłąd w zapisie konfiguracji pola: Podmiot; " & ex.Message, False, "", False, False)
                Button_Wczytaj.Enabled = False
            End Try

            Zapytanie_SQL = ""
            Try
                Dim pom_Sortowanie As String = pom_Podmiot.Trim & IIf(pom_Podmiot.Trim <> "" And pom_Numer_Przychod.Trim <> "", ",", "") & pom_Numer_Przychod.Trim

                'Sortuj po Podmiot
                'Sortuj po numerze
                'Sortuj po dacie
                Dim __Data_sprzedazy_pom As String = ""
                If ComboBox1.Text = "Sprzedaż" Then
                    __Data_sprzedazy_pom = __Data_sprzedazy
                Else
                    __Data_sprzedazy_pom = __Data_zakupu
                End If

                Dim ImportSQLCmd As OleDbCommand
                Dim ImportSQLAdapter As OleDbDataAdapter

                ' With contractor [merchant_id], number [document_number] and setting 2, the
                ' clause is 'order by [document_number],[merchant_id]'; settings 3 and 4 put the
                ' unbracketed date column first. Any value other than 1 to 4 keeps the
                ' contractor-then-number order built above.
                Select Case __Sortowanie
                    Case "1"
                        pom_Sortowanie = pom_Podmiot.Trim & IIf(pom_Podmiot.Trim <> "" And pom_Numer_Przychod.Trim <> "", ",", "") & pom_Numer_Przychod.Trim
                    Case "2"
                        pom_Sortowanie = pom_Numer_Przychod.Trim & IIf(pom_Podmiot.Trim <> "" And pom_Numer_Przychod.Trim <> "", ",", "") & pom_Podmiot.Trim
                    Case "3"
                        pom_Sortowanie = __Data_sprzedazy_pom & IIf(pom_Numer_Przychod.Trim <> "", "," & pom_Numer_Przychod.Trim, "") & IIf(pom_Podmiot.Trim <> "", "," & pom_Podmiot.Trim, "")
                    Case "4"
                        pom_Sortowanie = __Data_sprzedazy_pom & "," & pom_Podmiot.Trim & IIf(pom_Podmiot.Trim <> "" And pom_Numer_Przychod.Trim <> "", ",", "") & pom_Numer_Przychod.Trim
                End Select
                pom_Sortowanie = "order by " & pom_Sortowanie

                ' Demo mode reads only the first five rows. The sheet comes from ComboBox_Arkusz
                ' when CheckBox_Excel is ticked, otherwise from the income or cost sheet setting
                ' with $ added. The order clause is appended only when at least one contractor or
                ' number column exists.
                Zapytanie_SQL = "SELECT " & IIf(_Czy_Wersja_Demo, " TOP  5 ", "") & " * FROM [" & IIf(CheckBox_Excel.Checked, ComboBox_Arkusz.Text.Trim, IIf(ComboBox1.Text = "Sprzedaż", __Arkusz_przychodowy, __Arkusz_kosztowy) & "$") & "] " & IIf(pom_Podmiot.Trim & IIf(pom_Podmiot.Trim <> "", ",", "") & pom_Numer_Przychod.Trim <> "", pom_Sortowanie, "")

                ImportSQLCmd = New OleDbCommand(Zapytanie_SQL, excelConnection)
                ImportSQLAdapter = New OleDbDataAdapter(ImportSQLCmd)
                ' Fill appends to _DataTable, which only Wczytaj_XLS replaces.
                ImportSQLAdapter.Fill(_DataTable)

                JK_Komunikat(_Tlo._Gray, _Ikona.Information, "Informacja", "Wczytano rekordów: " & _DataTable.Rows.Count, "", _Button_Ikona.OK, "", , False, -1, DialogResult.OK, -1, "", , Nothing)

                ImportSQLAdapter.Dispose()
                ImportSQLCmd.Dispose()
                ' The workbook connection is closed and disposed after one read, so reading again
                ' requires opening the file through Button_Wczytaj.
                excelConnection.Close()
                excelConnection.Dispose()

                Button_Zapisz.Enabled = True

            Catch ex As Exception
                ' The message includes the SQL text, so a wrong column or sheet name in the
                ' settings shows up in it.
                JK_Komunikat(_Tlo._Red, _Ikona.Komunikat, "Błąd", "Zapytanie SQL:|" & Zapytanie_SQL & "||" & ex.Message & "|||Prawdopodobnie błędnie określono parametry w konfiguracji!", "", _Button_Ikona.OK, "", , True, -1, DialogResult.OK, -1, "", , Nothing)
            End Try

        Else
            JK_Komunikat(_Tlo._Red, _Ikona.Komunikat, "Błąd", "|||Prawdopodobnie błędnie określono parametry w konfiguracji!", "", _Button_Ikona.OK, "", , True, -1, DialogResult.OK, -1, "", , Nothing)

        End If

    End Sub

    ''' <summary>
    ''' CheckBox_Tylko_Po_Nipie is available only while matching by NIP is selected, and it is
    ''' unticked when that option is left.
    ''' </summary>
    Private Sub RadioButton_Po_NIPie_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_Po_NIPie.CheckedChanged
        If RadioButton_Po_NIPie.Checked Then
            CheckBox_Tylko_Po_Nipie.Enabled = True
        Else
            CheckBox_Tylko_Po_Nipie.Enabled = False
            CheckBox_Tylko_Po_Nipie.Checked = False
        End If
    End Sub

    Public Sub New()
        MyBase.New()

        ' Set first, before the designer code and the setting registrations below run.
        JK_Rejestry.JK_Rejestry_CurrentUser = True
        'This call is required by the Windows Form Designer.
        InitializeComponent()


        ' The default 2 orders rows by document and then contractor, following the options listed
        ' in the setting's own name.
        MyApp_Par_Dodatkowe.AddNew("Sortowanie dokumentów <1 - KNT+DOK, 2 - DOK+KNT, 3 - D.OPER+DOK+KNT, 4 - D.OPER+KNT+DOK", "2")

        MyApp_Par_Dodatkowe.AddNew("Podmiot", "merchant_id")
        MyApp_Par_Dodatkowe.AddNew("Podmiot_Nazwa", "merchant_name")
        MyApp_Par_Dodatkowe.AddNew("Podmiot_Ulica", "merchant_address")
        MyApp_Par_Dodatkowe.AddNew("Podmiot_Kod_Pocztowy", "merchant_zipcode")
        MyApp_Par_Dodatkowe.AddNew("Podmiot_Miasto", "merchant_city")
        MyApp_Par_Dodatkowe.AddNew("Podmiot_Kraj", "merchant_country")

        MyApp_Par_Dodatkowe.AddNew("Atrybut_KNT", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("Atrybut_KNT_ID", "0")
        MyApp_Par_Dodatkowe.AddNew("Atrybut_VAT_KNT_ID", "0")
        MyApp_Par_Dodatkowe.AddNew("Atrybut_DOK", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("Atrybut_DOK_ID", "0")

        ' The margin settings carry a group name, and the Tak/Nie choice also carries the combo
        ' list of allowed answers.
        MyApp_Par_Dodatkowe.AddNew("Generować dokument VAT Marża <Tak/Nie>", "Tak", "VAT Marża", Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Kombo, New String() {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny z typem dokumentu", "BRAK", "VAT Marża")
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny z wartością marży", "BRAK", "VAT Marża")

        MyApp_Par_Dodatkowe.AddNew("Symbol rejestru dla Dok.rozliczenia marży", "BRAK", "VAT Marża")
        MyApp_Par_Dodatkowe.AddNew("Kod procedury marży", "BRAK", "VAT Marża")
        MyApp_Par_Dodatkowe.AddNew("PLATNOSC_VAT_W_PLN", "BRAK")


        MyApp_Par_Dodatkowe.AddNew("Waluta", "@EUR")


        MyApp_Par_Dodatkowe.AddNew("Kategoria_P", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("Kategoria_K", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("Kategoria_P_stala", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("Kategoria_K_stala", "BRAK")


        MyApp_Par_Dodatkowe.AddNew("Opis", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("Numer dok koszty", "document_number")
        MyApp_Par_Dodatkowe.AddNew("Numer dok przychody", "document_number")
        MyApp_Par_Dodatkowe.AddNew("Rejestr", "BRAK")

        MyApp_Par_Dodatkowe.AddNew("Inny_kurs_do_księgowania", "BRAK")

        MyApp_Par_Dodatkowe.AddNew("Data_wystawienia", "document_date")
        MyApp_Par_Dodatkowe.AddNew("Data_sprzedazy", "document_date")
        MyApp_Par_Dodatkowe.AddNew("Data_wpływu", "document_date")
        MyApp_Par_Dodatkowe.AddNew("Data_zakupu", "document_date")

        MyApp_Par_Dodatkowe.AddNew("Termin", "merchant_payment_date")


        ' The default @- makes the correction flag follow the sign of the entry's net total.
        MyApp_Par_Dodatkowe.AddNew("Korekta", "@-")
        MyApp_Par_Dodatkowe.AddNew("Korekta_Numer", "BRAK")



        MyApp_Par_Dodatkowe.AddNew("STAWKA_VAT", "vat_rate")
        MyApp_Par_Dodatkowe.AddNew("UWZ_W_PROPORCJI", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("ODLICZENIA_VAT", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("Status_VAT", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("Rodzaj_zakupu", "BRAK")
        ' The labels after each # match the purchase kinds recognised in Dodaj_Element.
        MyApp_Par_Dodatkowe.AddNew("Rodzaj_zakupu_Mapowanie", "...#TOWARY;...#INNE;...#ŚRODKI TRWAŁE;...#USŁUGI;...#ŚRODKI TRANSPORTU;...#NIERUCHOMOŚCI;...#PALIWO")

        MyApp_Par_Dodatkowe.AddNew("NETTOWal", "amount_net")
        MyApp_Par_Dodatkowe.AddNew("NettoSys", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("NettoSysDoVAT", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("VATWal", "amount_tax")
        MyApp_Par_Dodatkowe.AddNew("VATSys", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("VATSysDoVAT", "BRAK")

        MyApp_Par_Dodatkowe.AddNew("NETTOWal_0", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("NettoSys_0", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("NettoSysDoVAT_0", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("VATWal_0", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("VATSys_0", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("VATSysDoVAT_0", "BRAK")

        MyApp_Par_Dodatkowe.AddNew("NETTOWal_8", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("NettoSys_8", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("NettoSysDoVAT_8", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("VATWal_8", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("VATSys_8", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("VATSysDoVAT_8", "BRAK")

        MyApp_Par_Dodatkowe.AddNew("NETTOWal_23", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("NettoSys_23", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("NettoSysDoVAT_23", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("VATWal_23", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("VATSys_23", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("VATSysDoVAT_23", "BRAK")


        MyApp_Par_Dodatkowe.AddNew("Kategoria_POS", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("Kategoria_POS2", "BRAK")


        MyApp_Par_Dodatkowe.AddNew("NIP", "vat_id")
        MyApp_Par_Dodatkowe.AddNew("NIP kraj ISO", "merchant_vat_country")
        MyApp_Par_Dodatkowe.AddNew("Forma_Platnosci", "BRAK")

        MyApp_Par_Dodatkowe.AddNew("KursL", "BRAK") 'U nas kursem podstawowy jest: KursL
        MyApp_Par_Dodatkowe.AddNew("DataKur", "BRAK")
        MyApp_Par_Dodatkowe.AddNew("Sposob_rozliczenia", "BRAK")
        ' The labels after each # match the settlement methods recognised in Dodaj_Vat.
        MyApp_Par_Dodatkowe.AddNew("Sposob_rozliczenia_Mapowanie", "...#krajowa;...#eksport/import;...#Spoza obszaru UE;...#eksport - zwrot VAT;...#dostawa/nabycie wewnątrzwspólnotowa;...#Z obszaru UE;...#dostawa/nabycie wewnątrzunijna trójstrona;...#krajowa - podatnikiem jest nabywca;...#dostawa poza terytorium kraju;...#poza terytorium kraju (stawka NP)")

        MyApp_Par_Dodatkowe.AddNew("JPK_FA <Tak/Nie>", "Tak")
        MyApp_Par_Dodatkowe.AddNew("Sprawdz_Duplikat_VAT", "Tak")

        ' Batch size for saving entries; the default 1 saves each entry as soon as it closes.
        MyApp_Par_Dodatkowe.AddNew("Co ile dokumentów zapisywać do bazy", "1")


        JK_Dodaj_Handler_MouseEnter_Leave(Me)

        _Wspolpraca_Z_Optima = True
        _Sprawdzac_Wersje = True
        _Wymus_Pobranie_Licencji = True

        Ustal_Connection(Me, True, "KB;KP", True)

        ' Ends the process at once when Tag is False after the connection setup, so the form is
        ' never shown.
        If Me.Tag = False Then
            End
        End If

        ' Runs only when the process was not ended above.
        sprawdz_tabele()

    End Sub

End Class
