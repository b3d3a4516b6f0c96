Imports System.Reflection
Imports JK_Bibliotekax_4

''' <summary>What the program does, one test for each, from the main window as a user works with it.</summary>
<TestFixture>
Public Class TestyZadan

    ''' <summary>
    ''' Przygotuj runs before each test and resets the registry settings, the tables, the status
    ''' text and the main window. The workbook path is then set so the timer can type it into any
    ''' file dialog that opens.
    ''' </summary>
    <SetUp>
    Public Sub Start()
        Przygotuj()
        PlikDoOtwarcia = IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "data", "sprzedaz.xlsx")
    End Sub

    <Test>
    Public Sub Start_tworzy_tabele_i_wypelnia_listy()
        Dim f = Okno()
        ' OBJECT_ID gives a row in sys.objects only when the table exists, so a count of 1 shows
        ' that opening the window created it.
        Assert.AreEqual(1, Wiersze("*", "sys.objects", "object_id = OBJECT_ID(N'[dbo].[JK_ImportVAT_AUTO1]')", "").Count)
        ' The currency list is bound to a DataTable, and its WKu_Symbol column is read back to
        ' check which symbols were left out.
        Dim kursy = CType(f.ComboBox_Waluta.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("WKu_Symbol"))).ToList
        CollectionAssert.DoesNotContain(kursy, "<-->")
        CollectionAssert.DoesNotContain(kursy, "<NIE>")
        ' The shown text joins the bracketed symbol and the rate's name, while SelectedValue holds
        ' only the symbol.
        Assert.AreEqual("[NBP] Średni kurs NBP", f.ComboBox_Waluta.Text)
        Assert.AreEqual("NBP", f.ComboBox_Waluta.SelectedValue)
        ' Each company item is "name;database", and the items are expected in this order.
        CollectionAssert.AreEqual({"DEMO;CDN_DEMO", "FIRMA2;CDN_FIRMA2"}, f.ComboBox_Bazy_Wielofirmowosc.Items)
    End Sub

    <Test>
    Public Sub Ustawienia_z_edytora_opcji_trafiaja_do_importu()
        ' The timer hands the options editor to this handler once and then clears NaOkno, so a
        ' second modal window would be logged and closed instead.
        NaOkno = Sub(o)
                     Dim edytor = CType(o, Form_Parametry)
                     For Each r As DataGridViewRow In edytor.DGV.Rows
                         ' The first cell holds the setting's name and the second its value; rows
                         ' with other names keep their defaults.
                         Select Case r.Cells(0).Value
                             Case "Podmiot" : r.Cells(1).Value = "merchant_id;merchant_name"
                             ' Pairs are separated by ";", and within each pair "#" separates the
                             ' code from its label.
                             Case "Sposob_rozliczenia_Mapowanie" : r.Cells(1).Value = "EU#Z obszaru UE;KR#krajowa"
                             Case "NIP kraj ISO" : r.Cells(1).Value = "brak"
                         End Select
                     Next
                     edytor.Button_Zapisz.PerformClick()
                 End Sub
        ' The click opens the editor modally and returns only after the handler's save has closed
        ' it.
        Okno()._Form_Opcje.PerformClick()

        ' True asks for the sales columns, which is also what Importuj passes while ComboBox1
        ' shows "Sprzedaż".
        Assert.IsTrue(Odczytaj_Parametry_Kolumn(True))
        CollectionAssert.AreEqual({"merchant_id", "merchant_name"}, __Podmiot_pom)
        CollectionAssert.AreEqual({"EU", "Z obszaru UE"}, __Sposob_rozliczenia_Mapowanie(0))
        CollectionAssert.AreEqual({"KR", "krajowa"}, __Sposob_rozliczenia_Mapowanie(1))
        ' The value "brak" means there is no country column, which leaves __Nip_ISO empty.
        Assert.AreEqual("", __Nip_ISO)
    End Sub

    <Test>
    Public Sub Wczytanie_arkusza_w_kolejnosci_sortowania_i_limicie_demo()
        Dim f = Okno()
        ' The timer answers the file dialog with PlikDoOtwarcia.
        f.Button_Wczytaj.PerformClick()
        ' Sheet names end in "$", as OLE DB lists them, so index 1 below selects "Sprzedaz$".
        CollectionAssert.AreEqual({"Braki$", "Sprzedaz$"}, CType(f.ComboBox_Arkusz.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) r("TABLE_NAME")))
        f.ComboBox_Arkusz.SelectedIndex = 1
        f.Button_WczytajArkusz.PerformClick()

        ' Sorting "2": document number, then contractor; the demo reads 5 of the 6 rows.
        CollectionAssert.AreEqual({"FV/1", "FV/1", "FV/2", "FV/3", "FV/4"}, _DataTable.Rows.Cast(Of DataRow).Select(Function(r) r("document_number")))
        Assert.IsTrue(f.Button_Zapisz.Enabled)
        ' The timer skips windows that are not modal, so this summary box is still open after the
        ' click and the test closes it here.
        Dim info = Application.OpenForms.OfType(Of JK_Komunikat_Form).Last
        StringAssert.Contains("Wczytano rekordów: 5", info.Label_Tekst.Text)
        info.Close()

        ' No number column: sorting "2" orders by the contractor alone.
        Ustaw("Numer dok przychody", "BRAK")
        f.Button_Wczytaj.PerformClick()
        f.ComboBox_Arkusz.SelectedIndex = 1
        f.Button_WczytajArkusz.PerformClick()
        ' With the number column set to "BRAK", the rows come back ordered by merchant_id alone.
        CollectionAssert.AreEqual({"K100", "K100", "K200", "K300", "K400"}, _DataTable.Rows.Cast(Of DataRow).Select(Function(r) r("merchant_id")))
    End Sub

    <Test>
    Public Sub Import_sprzedazy_z_arkusza()
        Ustaw("Kategoria_P_stala", "SPRZEDAŻ", "Opis", "merchant_name")
        Dim f = Okno()
        f.Button_Wczytaj.PerformClick()
        f.ComboBox_Arkusz.SelectedIndex = 1
        f.Button_WczytajArkusz.PerformClick()
        ' Importuj is not used here because reading the sheet has already read the settings; this
        ' click starts the import.
        f.Button_Zapisz.PerformClick()

        Dim z = Zapisy()
        ' Five sheet rows give four entries, because the two FV/1 rows are merged into one.
        CollectionAssert.AreEqual({"FV/1", "FV/2", "FV/3", "FV/4"}, z.Cast(Of DataRow).Select(Function(r) r("van_dokument")))
        Dim fv1 = z(0)
        ' The two adjacent rows of one contractor and number make one entry with two elements.
        CollectionAssert.AreEqual({23D, 8D}, Elementy(fv1).Cast(Of DataRow).Select(Function(r) CDec(r("vae_stawka"))))
        CollectionAssert.AreEqual({100D, 200D}, Elementy(fv1).Cast(Of DataRow).Select(Function(r) CDec(r("vae_netto"))))
        Assert.AreEqual("Sprzedaż", fv1("van_rejestr"))
        ' Type 2 marks a sales entry; the purchase test expects 1.
        Assert.AreEqual(2, fv1("van_typ"))
        Assert.AreEqual(1, fv1("van_jpk_fa"))
        Assert.AreEqual(#3/10/2024#, fv1("van_datazap"))
        Assert.AreEqual(#3/10/2024#, fv1("van_dataope"))
        Assert.AreEqual("SPRZEDAŻ", fv1("van_kategoria"))
        ' The description comes from the merchant_name column, which the "Opis" setting names, and
        ' the category from the fixed "Kategoria_P_stala".
        Assert.AreEqual("Alfa Sp. z o.o.", fv1("van_kategoriaopis"))
        Assert.AreEqual("EUR", fv1("van_waluta"))

        ' A new contractor under its NIP, with the row's name and address.
        Dim k = Wiersze("*", "cdn.kontrahenci", "knt_kod = '5260250216'", "")(0)
        Assert.AreEqual(k("knt_kntid"), fv1("van_knt_kntid"))
        Assert.AreEqual("Alfa Sp. z o.o.", k("knt_nazwa1"))
        Assert.AreEqual("Leśna 1", k("knt_ulica"))
        Assert.AreEqual("Warszawa", k("knt_miasto"))
        ' FV/4's contractor has FV/3's NIP: the NIP-only lookup finds the one just created.
        Assert.AreEqual(z(2)("van_knt_kntid"), z(3)("van_knt_kntid"))
    End Sub

    <Test>
    Public Sub Konfiguracja_firm_zapisuje_kolumny_w_tabeli()
        Dim f = Okno()
        ' The licence check always refuses; the test sets the version itself to get behind it.
        Module_JK_Licencja._Licencja_WersjaNr = 2
        ' Form.OnLoad is protected, so reflection is used to run the window's load steps again
        ' while version 2 is in force.
        GetType(Form).GetMethod("OnLoad", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
        NaOkno = Sub(o)
                     Dim k = CType(o, JK_ImportVAT_AUTO1.Form2)
                     ' Selecting DEMO seeds its rows from the settings.
                     k.DGV.CurrentCell = k.DGV.Rows(0).Cells("DGV_Baza")
                     ' The settings grid has one row per setting, with its name in the first cell.
                     Dim r = k.DGV_Ustawienia.Rows.Cast(Of DataGridViewRow).First(Function(x) CStr(x.Cells(0).Value) = "Podmiot")
                     ' Cell 1 holds the sales column and cell 2 the purchase column, as the two
                     ' reads at the end of the test confirm.
                     r.Cells(1).Value = "kolumna_s"
                     r.Cells(2).Value = "kolumna_z"
                     k.Button_Zapisz.PerformClick()
                     ' DGV_CellClick is private. Calling it for the first cell of row 0 is
                     ' expected to leave DEMO in "Wybrane bazy".
                     GetType(JK_ImportVAT_AUTO1.Form2).GetMethod("DGV_CellClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(k, {k.DGV, New DataGridViewCellEventArgs(0, 0)})
                     k.Button_Zamknij.PerformClick()
                 End Sub
        ' This status-strip item opens the company configuration modally, and the handler above
        ' answers it.
        f.SS_Dolny.Items("Konfig2").PerformClick()

        Assert.AreEqual("DEMO", JK_Rejestry.Rejestr_Odczytaj("Wybrane bazy", False))
        ' The table keeps one row per company and setting name, with separate sales and purchase
        ' columns. This row was filled from the default settings, not typed in.
        Dim numer = Wiersze("*", "JK_ImportVAT_AUTO1", "JK_ImportVAT_AUTO1_KNT = 'DEMO' and JK_ImportVAT_AUTO1_Opis = 'Numer dok przychody'", "")
        Assert.AreEqual("document_number", numer(0)("JK_ImportVAT_AUTO1_Sprzedaz"))
        ' With version 2, the column read that follows takes the selected company's rows from the
        ' table.
        f.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = 0
        Assert.IsTrue(Odczytaj_Parametry_Kolumn(True))
        CollectionAssert.AreEqual({"kolumna_s"}, __Podmiot_pom)
        Assert.IsTrue(Odczytaj_Parametry_Kolumn(False))
        CollectionAssert.AreEqual({"kolumna_z"}, __Podmiot_pom)
    End Sub

End Class
