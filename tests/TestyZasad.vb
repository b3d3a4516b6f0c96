Imports JK_Bibliotekax_4

''' <summary>The rules, branches and error paths the import rests on, each through "Rozpocznij import".</summary>
<TestFixture>
Public Class TestyZasad

    ''' <summary>
    ''' These are the fourteen sheet columns, in the order Arkusz fills them. The imports below rely
    ''' on the default settings naming these columns.
    ''' </summary>
    Private Const Kolumny As String = "merchant_id, merchant_name, merchant_address, merchant_zipcode, merchant_city, merchant_country, merchant_vat_country, vat_id, document_number, document_date, merchant_payment_date, vat_rate, amount_net, amount_tax"

    <SetUp>
    Public Sub Start()
        Przygotuj()
    End Sub

    ''' <summary>A sheet with the default columns and one row per contractor, NIP, number, rate and net.</summary>
    Private Shared Function Arkusz(ParamArray wiersze()() As Object) As DataTable
        ' Each row array gives, in order, the acronym, NIP, document number, rate and net, and
        ' every other cell is fixed. The tax is always net × 0.23, so a net of 10 gives a tax of
        ' 2.3 whatever the rate.
        Dim t = Dane(Kolumny)
        For Each w In wiersze
            t.Rows.Add(w(0), "Nazwa " & w(0), "Ulica 1", "00-001", "Miasto", "Polska", "PL", w(1), w(2), #1/20/2024#, #2/20/2024#, w(3), w(4), w(4) * 0.23)
        Next
        Return t
    End Function

    ''' <summary>
    ''' Turns an entry's contractor id into that contractor's knt_kod; an entry with no matching
    ''' contractor row throws on the (0) index.
    ''' </summary>
    Private Shared Function Kontrahent(zapis As DataRow) As String
        Return CStr(Wiersze("knt_kod", "cdn.kontrahenci", "knt_kntid = " & zapis("van_knt_kntid"), "")(0)(0))
    End Function

    <Test>
    Public Sub Szukanie_kontrahenta_w_kolejnosci_z_okna()
        ' These two contractors can be found either by code or by NIP in the imports below.
        Sql("insert into cdn.kontrahenci (knt_kod, knt_nip) values ('ALFA', '5260250216'), ('BETA', '7777777702')")
        Dim f = Okno()
        f.RadioButton_Po_Akronimie.Checked = True
        ' By acronym, ALFA is found by its code. NOWY is not a known code, so it is expected to
        ' land on BETA through its NIP.
        Importuj(Arkusz({"ALFA", "", "A/1", 0.23, 10}, {"NOWY", "7777777702", "A/2", 0.23, 10}))
        f.RadioButton_Po_NIPie.Checked = True
        ' By NIP with the NIP-only switch off, ALFA's NIP is unknown, so the entry goes to the
        ' contractor whose code is ALFA.
        f.CheckBox_Tylko_Po_Nipie.Checked = False
        Importuj(Arkusz({"ALFA", "1112223303", "B/1", 0.23, 10}))
        f.CheckBox_Tylko_Po_Nipie.Checked = True
        ' With NIP only, the acronym BETA is ignored and a new contractor is created with the NIP
        ' as its code.
        Importuj(Arkusz({"BETA", "1112223303", "C/1", 0.23, 10}))
        ' Creating switched off and no country column ("brak").
        f.CheckBox_Zakladac_KNT.Checked = False
        Ustaw("NIP kraj ISO", "brak")
        ' GAMMA matches nothing and gets the generic contractor, while DELTA's NIP still finds
        ' BETA.
        Importuj(Arkusz({"GAMMA", "9999999999", "D/1", 0.23, 10}, {"DELTA", "7777777702", "D/2", 0.23, 10}))
        f.CheckBox_Tylko_Po_Nipie.Checked = False
        ' With the NIP-only switch off, EPSILON also ends on BETA through its NIP.
        Importuj(Arkusz({"EPSILON", "7777777702", "D/3", 0.23, 10}))

        Dim z = Zapisy()
        ' There is one code per entry, in the order the seven entries were saved.
        CollectionAssert.AreEqual({"ALFA", "BETA", "ALFA", "1112223303", "!NIEOKREŚLONY!", "BETA", "BETA"}, z.Cast(Of DataRow).Select(AddressOf Kontrahent))
        ' Creating switched off: the generic contractor carries the row's name and address.
        Assert.AreEqual("Nazwa GAMMA", z(4)("van_knt_nazwa1"))
        ' The entry's own snapshot columns carry the row's data.
        Assert.AreEqual("Ulica 1", z(4)("van_knt_ulica"))
        Assert.AreEqual("9999999999", z(4)("van_knt_nip"))
    End Sub

    <Test>
    Public Sub Nowy_kontrahent_z_numeru_NIP()
        ' With no country column, any country code expected below can only come from the NIP cells
        ' themselves.
        Ustaw("NIP kraj ISO", "brak")
        Dim t = Arkusz({"K1", "DE123456789", "A/1", 0.23, 10}, {"K2", "US123", "A/2", 0.23, 10}, {"K3", "1234567890", "A/3", 0.23, 10})
        ' The name has 120 characters: 50 "a", 50 "b" and 20 "c".
        t.Rows(0)("merchant_name") = New String("a"c, 50) & New String("b"c, 50) & New String("c"c, 20)
        Importuj(t)

        Dim de = Wiersze("*", "cdn.kontrahenci", "knt_kod = 'DE123456789'", "")(0)
        ' "DE123456789" is split into its two-letter prefix and its digits, while the contractor's
        ' code keeps the full value.
        Assert.AreEqual(New Object() {3, "DE", "123456789"}, {de("knt_export"), de("knt_nipkraj"), de("knt_nip")})
        ' The name fills the three name columns, 50 characters at a time.
        Assert.AreEqual({New String("a"c, 50), New String("b"c, 50), New String("c"c, 20)}, {de("knt_nazwa1"), de("knt_nazwa2"), de("knt_nazwa3")})
        Dim us = Wiersze("*", "cdn.kontrahenci", "knt_kod = 'US123'", "")(0)
        ' For "US123" only the export value and the country code are checked.
        Assert.AreEqual(New Object() {1, "US"}, {us("knt_export"), us("knt_nipkraj")})
        ' An invalid NIP is reported and the contractor column gives the acronym.
        StringAssert.Contains("Błędny NIP: 1234567890", Status())
        ' The invalid NIP leaves the contractor coded by its acronym K3, and knt_finalny is
        ' expected to be 1.
        Assert.AreEqual(1, Wiersze("*", "cdn.kontrahenci", "knt_kod = 'K3' and knt_finalny = 1", "").Count)
    End Sub

    <Test>
    Public Sub Stawki_flagi_i_odliczenia_sprzedazy()
        ' Two extra columns give each row a VAT status and a proportion setting.
        Ustaw("Status_VAT", "status", "UWZ_W_PROPORCJI", "proporcja")
        ' All six rows share the contractor and the number, so they form one entry with six
        ' elements in row order.
        Dim t = Arkusz({"K1", "", "A/1", 0.23, 10}, {"K1", "", "A/1", "23%", 20}, {"K1", "", "A/1", "NP", 30},
                       {"K1", "", "A/1", "ZW", 40}, {"K1", "", "A/1", "0", 50}, {"K1", "", "A/1", 0.08, 60})
        t.Columns.Add("status") : t.Columns.Add("proporcja")
        ' Row 5 keeps its 8% rate, but its status cell marks it as exempt.
        t.Rows(5)("status") = "zwolniona"
        t.Rows(0)("proporcja") = "Nie uwzględniaj"
        t.Rows(1)("proporcja") = "Tylko w mianowniku"
        Importuj(t)

        Dim e = Elementy(Zapisy()(0))
        ' Both 0.23 and "23%" give 23, while "NP", "ZW" and "0" all give 0.
        CollectionAssert.AreEqual({23D, 23D, 0D, 0D, 0D, 8D}, e.Cast(Of DataRow).Select(Function(r) CDec(r("vae_stawka"))))
        ' Flags: taxed, taxed, not subject, exempt, a taxed zero rate, and the status column's exempt.
        CollectionAssert.AreEqual({0, 0, 2, 1, 0, 1}, e.Cast(Of DataRow).Select(Function(r) r("vae_flaga")))
        ' "Nie uwzględniaj" gives 1 and "Tylko w mianowniku" gives 2; the other rows are not
        ' checked.
        CollectionAssert.AreEqual({1, 2}, e.Cast(Of DataRow).Take(2).Select(Function(r) r("vae_odliczenia")))
    End Sub

    <Test>
    Public Sub Kolumny_kwot_dla_stawek_dodaja_element_na_stawke()
        ' "BRAK" switches off the rate column, so the elements come from the per-rate net and VAT
        ' columns instead of vat_rate and amount_net.
        Ustaw("STAWKA_VAT", "BRAK", "NETTOWal_0", "n0", "NETTOWal_8", "n8", "NETTOWal_23", "n23", "VATWal_23", "v23")
        Dim t = Arkusz({"K1", "", "A/1", 0.23, 10})
        t.Columns.Add("n0") : t.Columns.Add("n8") : t.Columns.Add("n23") : t.Columns.Add("v23")
        ' The text amounts are 50 at 0%, a zero at 8%, and 100 net with 23 VAT at 23%.
        t.Rows(0)("n0") = "50" : t.Rows(0)("n8") = "0" : t.Rows(0)("n23") = "100" : t.Rows(0)("v23") = "23"
        ' Empty cells for the other rates: the row still gives its 23% element.
        t.Rows.Add(Arkusz({"K1", "", "A/1", 0.23, 10}).Rows(0).ItemArray)
        t.Rows(1)("n23") = "200"
        Importuj(t)

        Dim e = Elementy(Zapisy()(0))
        ' The first row gives 0% 50 and 23% 100, and the second gives 23% 200; the zero amount at
        ' 8% makes no element.
        CollectionAssert.AreEqual({0D, 23D, 23D}, e.Cast(Of DataRow).Select(Function(r) CDec(r("vae_stawka"))))
        CollectionAssert.AreEqual({50D, 100D, 200D}, e.Cast(Of DataRow).Select(Function(r) CDec(r("vae_netto"))))
        ' The 23% element takes its VAT from v23, not from amount_tax, which is 10 × 0.23 = 2.3.
        Assert.AreEqual(23D, e(1)("vae_vat"))
    End Sub

    <Test>
    Public Sub Zakup_stala_data_wplywu_rodzaj_i_odliczenia()
        ' The mapping "T#TOWARY;P#PALIWO" turns a code from the sheet into a purchase kind.
        Ustaw("ODLICZENIA_VAT", "odliczenia", "Rodzaj_zakupu", "rodzaj", "Rodzaj_zakupu_Mapowanie", "T#TOWARY;P#PALIWO")
        Dim f = Okno()
        f.ComboBox1.Text = "Zakup"
        ' CheckBox2 makes the entry date come from DateTimePicker1.
        f.CheckBox2.Checked = True
        f.DateTimePicker1.Value = #4/30/2024#
        Dim t = Arkusz({"K1", "", "Z/1", 0.23, 10}, {"K1", "", "Z/1", 0.23, 20})
        t.Columns.Add("odliczenia") : t.Columns.Add("rodzaj")
        ' The lower-case "p" still matches the mapping's "P".
        t.Rows(0)("odliczenia") = "Warunkowo" : t.Rows(0)("rodzaj") = "p"
        t.Rows(1)("odliczenia") = "Nie" : t.Rows(1)("rodzaj") = "Usługi"
        Importuj(t)

        Dim z = Zapisy()(0)
        ' A purchase entry is type 1 and carries the date from the picker.
        Assert.AreEqual(New Object() {"Zakup", 1, #4/30/2024#}, {z("van_rejestr"), z("van_typ"), z("van_datazap")})
        Dim e = Elementy(z)
        ' "Warunkowo" gives 2 and "Nie" gives 1.
        CollectionAssert.AreEqual({2, 1}, e.Cast(Of DataRow).Select(Function(r) r("vae_odliczenia")))
        ' The mapped "p" gives kind 7, and the unmapped "Usługi" gives kind 4.
        CollectionAssert.AreEqual({7, 4}, e.Cast(Of DataRow).Select(Function(r) r("vae_rodzajzakupu")))
    End Sub

    <Test>
    Public Sub Waluta_kurs_i_sposob_rozliczenia_w_naglowku()
        ' The rate date comes from its own column, and the settlement cell is looked up in the
        ' "EU#Z obszaru UE" mapping.
        Ustaw("DataKur", "data_kursu", "Sposob_rozliczenia", "rozliczenie", "Sposob_rozliczenia_Mapowanie", "EU#Z obszaru UE")
        Dim t = Arkusz({"K1", "", "A/1", 0.23, 100})
        t.Columns.Add("data_kursu", GetType(Object)) : t.Columns.Add("rozliczenie")
        t.Rows(0)("data_kursu") = #1/20/2024#
        ' The lower-case "eu" still matches the mapping code "EU".
        t.Rows(0)("rozliczenie") = "eu"
        Importuj(t)
        ' The manual rate: type "<-->", KursL from the sheet, the rate date the earliest of the dates.
        Ustaw("DataKur", "BRAK", "KursL", "kurs", "Data_sprzedazy", "data_sprzedazy", "Sposob_rozliczenia", "BRAK")
        ' The manual-rate switch makes the KursL column the source of the rate.
        Okno().CheckBox_Kurs_Reczny.Checked = True
        t = Arkusz({"K2", "", "A/2", 0.23, 100})
        t.Columns.Add("kurs") : t.Columns.Add("data_sprzedazy", GetType(Object))
        ' Under pl-PL, "4,5" is read as 4.5.
        t.Rows(0)("kurs") = "4,5"
        t.Rows(0)("data_sprzedazy") = #1/18/2024#
        Importuj(t)

        Dim z = Zapisy()
        ' The first entry gets the NBP rate 4.365 for its rate date, and van_export is 3 for the
        ' EU settlement.
        Assert.AreEqual(New Object() {"EUR", "NBP", 4.365D, 3}, {z(0)("van_waluta"), z(0)("van_typkursu"), z(0)("van_kursl"), z(0)("van_export")})
        ' The net in the system currency is 100 × 4.365 = 436.5.
        Assert.AreEqual(436.5D, Elementy(z(0))(0)("vae_nettosys"))
        Assert.AreEqual(New Object() {"<-->", 4.5D, #1/18/2024#}, {z(1)("van_typkursu"), z(1)("van_kursl"), z(1)("van_datakur")})
    End Sub

    <Test>
    Public Sub Korekta_ze_znaku_kwoty_i_z_numeru()
        ' The negative net makes K/1 a correction, while K/2, with a positive net, is not one.
        Importuj(Arkusz({"K1", "", "K/1", 0.23, -100}, {"K1", "", "K/2", 0.23, 100}))
        ' Correction by sign is switched off; instead a cell in the corrected-number column makes
        ' an entry a correction.
        Ustaw("Korekta", "BRAK", "Korekta_Numer", "korygowany")
        Dim t = Arkusz({"K1", "", "K/3", 0.23, 100})
        t.Columns.Add("korygowany")
        ' "fv/1" is stored upper-case as van_korektado and marks the entry as a correction.
        t.Rows(0)("korygowany") = "fv/1"
        Importuj(t)

        Dim z = Zapisy()
        CollectionAssert.AreEqual({1, 0, 1}, z.Cast(Of DataRow).Select(Function(r) r("van_korekta")))
        Assert.AreEqual("FV/1", z(2)("van_korektado"))
    End Sub

    <Test>
    Public Sub Duplikaty_nie_sa_zapisywane_a_licznik_zapisuje_partiami()
        ' Entries are written to the database every two documents, so the batch boundaries fall at
        ' different places in the two runs below.
        Ustaw("Co ile dokumentów zapisywać do bazy", "2")
        ' Contractors are matched by acronym, because the NIP cells are empty.
        Okno().RadioButton_Po_Akronimie.Checked = True
        Dim t = Arkusz({"K1", "", "A/1", 0.23, 10}, {"K2", "", "A/2", 0.23, 10}, {"K3", "", "A/3", 0.23, 10})
        Importuj(t)
        Assert.AreEqual(3, Zapisy().Count)
        ' Refused entries between accepted ones, and as the last one: only the new rows are saved.
        Importuj(Arkusz({"K1", "", "A/1", 0.23, 10}, {"K4", "", "A/4", 0.23, 10}, {"K2", "", "A/2", 0.23, 10},
                        {"K5", "", "A/5", 0.23, 10}, {"K6", "", "A/6", 0.23, 10}, {"K3", "", "A/3", 0.23, 10}))
        CollectionAssert.AreEqual({"A/1", "A/2", "A/3", "A/4", "A/5", "A/6"}, Zapisy().Cast(Of DataRow).Select(Function(r) r("van_dokument")))
        ' The refusal message names the earlier entry by its Lp and its number.
        StringAssert.Contains("(A/1) duplikacja z dokumentem(ami): Lp VAT2: 1 dokument: A/1", Status())
    End Sub

    <Test>
    Public Sub Dokument_VAT_marza_dla_sprzedazy_typu_M()
        ' These settings name the type column and the margin column, the MARZA register for margin
        ' documents, the MR_T procedure code, and saving every two documents.
        Ustaw("Nazwa kolumny z typem dokumentu", "typ", "Nazwa kolumny z wartością marży", "marza",
              "Symbol rejestru dla Dok.rozliczenia marży", "MARZA", "Kod procedury marży", "MR_T", "Co ile dokumentów zapisywać do bazy", "2")
        ' There are two margin sales and one ordinary sale, and the "0" rate cells are text.
        Dim t = Arkusz({"K1", "", "M/1", "0", 500}, {"K3", "", "M/2", "0", 300}, {"K2", "", "FV/9", 0.23, 100})
        t.Columns.Add("typ") : t.Columns.Add("marza")
        ' The lower-case "m" still marks a margin sale, and "123.46" is read with a dot even
        ' though the culture is pl-PL.
        t.Rows(0)("typ") = "m" : t.Rows(0)("marza") = "123.46"
        t.Rows(1)("typ") = "M" : t.Rows(1)("marza") = "50"
        Importuj(t)

        Dim z = Zapisy()
        ' Five entries are expected: each margin sale followed by its margin document, and then
        ' FV/9.
        Assert.AreEqual(5, z.Count)
        ' Each margin entry gets its document, also between saves.
        Assert.AreEqual({"MARZA", z(2)("van_vanid")}, {z(3)("van_rejestr"), z(3)("van_zrodlovanid")})
        ' An ordinary row with empty type and margin cells keeps its element.
        Assert.AreEqual(1, Elementy(z(4)).Count)
        ' The margin sale carries the procedure code, and its element has flag 2.
        Assert.AreEqual("MR_T", z(0)("van_kodyjpk"))
        Assert.AreEqual(2, Elementy(z(0))(0)("vae_flaga"))
        ' The margin document sits in the MARZA register and points back to its sale through
        ' van_zrodlovanid.
        Assert.AreEqual({"MARZA", z(0)("van_vanid")}, {z(1)("van_rejestr"), z(1)("van_zrodlovanid")})
        Dim e = Elementy(z(1))(0)
        ' The margin document's net plus VAT equals the margin cell: 123.46.
        Assert.AreEqual(123.46D, CDec(e("vae_netto")) + CDec(e("vae_vat")))
    End Sub

    <Test>
    Public Sub Bledna_konfiguracja_konczy_sie_komunikatem()
        ' A configured column that the sheet lacks: the program's error box, no rows.
        Dim f = Okno()
        ' This is the same workbook the reading tests use.
        PlikDoOtwarcia = IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "data", "sprzedaz.xlsx")
        f.Button_Wczytaj.PerformClick()
        ' Index 0 is "Braki$", the sheet that lacks a configured column.
        f.ComboBox_Arkusz.SelectedIndex = 0
        f.Button_WczytajArkusz.PerformClick()
        Assert.AreEqual(0, _DataTable.Rows.Count)
        StringAssert.Contains("Prawdopodobnie błędnie określono parametry w konfiguracji!", Komunikaty.Last)
        ' Company configuration without rows for the chosen company.
        Module_JK_Licencja._Licencja_WersjaNr = 2
        ' Version 2 reads the company table, which Przygotuj has emptied.
        Assert.IsFalse(Odczytaj_Parametry_Kolumn(True))
        StringAssert.Contains("konfiguracji bazy klienta", Komunikaty.Last)
        ' The final save fails (an amount beyond the register's columns): reported, then logged out.
        Module_JK_Licencja._Licencja_WersjaNr = 0
        ' A net of 1E15 is expected to be too large for the register's amount columns.
        Importuj(Arkusz({"K1", "", "A/1", 0.23, 1.0E+15}))
        StringAssert.Contains("Błąd generowania zapisu VAT! (Sesja.Save)", Status())
        ' After the failed save, JK_OPT_Login is expected to be Nothing.
        Assert.IsNull(JK_OPT_Login)
    End Sub

End Class
