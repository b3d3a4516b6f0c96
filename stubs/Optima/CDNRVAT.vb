' Stand-in for the ERP's object API (CDNRVAT): VAT register entries and their elements. Not the ERP
' itself. Entries are saved to cdn.vatnag, cdn.vatelementy and cdn.vatatrybuty.
Namespace CDNRVAT

    Public Enum FlagaTypeEnum
        VAT_OPODATKOWANA = 0
        VAT_ZWOLNIONA = 1
        VAT_NIEPODLEGAJACA = 2
    End Enum

    Public Enum OdliczeniaTypeEnum
        V_ODLICZENIA = 0
        BEZ_ODLICZEN = 1
        ODLICZENIA_WARUNKOWE = 2
    End Enum

    ' One VAT register entry (cdn.vatnag). Save gives it ID, Lp and NumerPelny.
    Public Class VATClass
        Implements CDNBase.IObiekt

        Public Property ID As Integer
        Public Property NumerPelny As String = ""
        Public Property Dokument As String = ""
        Public Property Typ As Integer
        Public Property Rejestr As String = ""
        Public Property Podmiot As CDNHeal.Kontrahent
        Public Property NipE As String = ""
        Public Property JPK_FA As Integer
        Public Property DataZap As Date = Today
        Public Property DataWys As Date = Today
        Public Property DataOpe As Date = Today
        Public Property Termin As Date = Today
        Public Property DataKur As Date = Today
        Public Property FormaPlatnosci As New CDNHeal.FormaPlatnosci
        Public Property Export As Integer
        Public Property Waluta As New CDNHeal.Waluta With {.Symbol = "PLN"}
        Public Property WalutaDoVAT As New CDNHeal.Waluta With {.Symbol = "PLN"}
        Public Property TypKursuWaluty As New CDNHeal.TypKursuWaluty
        Public Property TypKursuWalutyDoVAT As New CDNHeal.TypKursuWaluty
        Public Property KursDoKsiegowania As Integer
        Public Property KursL As Decimal = 1
        Public Property KursLDoVAT As Decimal = 1
        Public Property Kategoria As New CDNHeal.Kategoria
        Public Property KategoriaOpis As String = ""
        Public Property Korekta As Integer
        Public Property KorektaDo As String = ""
        Public Property ROSaveMode As Integer
        Public ReadOnly Property PlatnoscDokumentu As New OP_KASBOLib.PlatnoscDokumentuClass
        Public ReadOnly Property Elementy As CDNBase.Lista(Of VATElement)
        Public ReadOnly Property Atrybuty As New CDNBase.Lista(Of AtrybutVATClass)(Function() New AtrybutVATClass)

        Private ReadOnly Sesja As CDNBase.AdoSession
        Private ReadOnly KodyJPK As New List(Of String)
        Private Podpis As String = ""
        Private Lp, ZrodloID As Integer
        Private NettoTowarow As Decimal
        ' Columns van_... of the properties; the dictionary objects are kept by name, symbol or code.
        Private Const Mapa As String = "NumerPelny Rejestr Dokument Typ JPK_FA DataZap DataWys DataOpe Termin DataKur Export " &
            "KursDoKsiegowania KursL KursLDoVAT KategoriaOpis Korekta KorektaDo ROSaveMode NipE formaplatnosci:FormaPlatnosci.Nazwa " &
            "waluta:Waluta.Symbol walutadovat:WalutaDoVAT.Symbol typkursu:TypKursuWaluty.Symbol typkursudovat:TypKursuWalutyDoVAT.Symbol " &
            "kategoria:Kategoria.KodSzczegol " &
            "rozliczaniezaliczek:PlatnoscDokumentu.RozliczanieZaliczek rozliczeniaautomatyczne:PlatnoscDokumentu.RozliczeniaAutomatyczne " &
            "blokadaplatnosci:PlatnoscDokumentu.BlokadaGeneracjiPlatnosciPrzyZapisie"

        Friend Sub New(sesja As CDNBase.AdoSession)
            Me.Sesja = sesja
            Elementy = New CDNBase.Lista(Of VATElement)(Function() New VATElement(Me))
        End Sub

        Public ReadOnly Property RazemNettoWal As Decimal
            Get
                Return Elementy.Sum(Function(e) e.Netto)
            End Get
        End Property

        Public ReadOnly Property KwotaCalkowitaNettoSys As Decimal
            Get
                Return Elementy.Sum(Function(e) e.NettoSys)
            End Get
        End Property

        Public Sub DodajKodJPKV7Bezwarunkowo(kod As String)
            kod = (kod & "").Trim
            If kod <> "" And Not KodyJPK.Contains(kod) Then KodyJPK.Add(kod)
        End Sub

        ' Takes the rate of Waluta and TypKursuWaluty on DataKur (the latest one on or
        ' before that day in cdn.kursywalut) into KursL and KursLDoVAT. PLN gives 1; no rate
        ' leaves them as they are.
        Public Sub PrzeliczPoZmianieWaluty(co As String)
            Dim symbol As String = Waluta.Symbol.Trim.ToUpperInvariant
            If symbol = "PLN" Then
                KursL = 1
                KursLDoVAT = 1
            ElseIf TypKursuWaluty.Symbol <> "" Then
                Dim dt As DataTable = CDNBase.Tabela(Sesja.Login.ConnectionString, "SELECT kwa_kurs FROM cdn.kursywalut " &
                    "WHERE kwa_waluta = @p0 AND kwa_typ = @p1 AND kwa_data <= @p2 ORDER BY kwa_data DESC LIMIT 1", symbol, TypKursuWaluty.Symbol, DataKur.Date)
                If dt.Rows.Count > 0 Then
                    KursL = dt.Rows(0)(0)
                    KursLDoVAT = KursL
                End If
            End If
        End Sub

        ' Comma-separated IDs of saved entries with the same document number, contractor
        ' and type; "" when there are none.
        Public Function SprawdzDuplikatVATEx(tryb As Integer) As String
            Dim dt As DataTable = CDNBase.Tabela(Sesja.Login.ConnectionString, "SELECT van_vanid FROM cdn.vatnag WHERE van_dokument = @p0 " &
                "AND van_knt_kntid = @p1 AND van_typ = @p2 AND van_vanid <> @p3 ORDER BY van_vanid", Dokument, If(Podmiot Is Nothing, 0, Podmiot.ID), Typ, ID)
            Return String.Join(",", dt.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
        End Function

        ' Fills this entry as the margin settlement document (a purchase entry) of the sale's
        ' contractor: register and number given, the sale's dates, one element at the rate that
        ' starts the rate symbol ("23.00 2  0.00 0 PL" gives 23) whose gross is the margin.
        Public Sub GenerujFMarza(sprzedaz As VATClass, symbolRejestru As String, numerDokumentu As String, symbolStawki As String, kwotaMarzy As Decimal, wartoscNettoTowarow As Decimal)
            Typ = 1
            Rejestr = symbolRejestru
            Dokument = numerDokumentu
            For Each n As String In "Podmiot NipE DataZap DataWys DataOpe DataKur Termin".Split(" "c)
                CallByName(Me, n, CallType.Set, CallByName(sprzedaz, n, CallType.Get))
            Next
            ZrodloID = sprzedaz.ID
            NettoTowarow = wartoscNettoTowarow
            Dim e As VATElement = Elementy.AddNew
            e.Stawka = Decimal.Parse(symbolStawki.Trim.Split(" "c)(0), Globalization.CultureInfo.InvariantCulture)
            e.Flaga = FlagaTypeEnum.VAT_OPODATKOWANA
            e.Netto = Math.Round(kwotaMarzy / (1 + e.Stawka / 100), 2, MidpointRounding.AwayFromZero)
            e.VAT = kwotaMarzy - e.Netto
        End Sub

        Private Function Pola() As CDNBase.Pola
            Dim p As CDNBase.Pola = CDNBase.PolaZ(Me, "van_", Mapa)
            p.Dodaj("van_lp", Lp)
            p.Dodaj("van_zrodlovanid", ZrodloID)
            p.Dodaj("van_nettotowarow", NettoTowarow)
            p.Dodaj("van_kodyjpk", String.Join(",", KodyJPK))
            ' The contractor as it is now (it may belong to another session and be unsaved).
            Dim k As CDNHeal.Kontrahent = If(Podmiot, New CDNHeal.Kontrahent)
            p.Dodaj("van_knt_kntid", k.ID)
            p.AddRange(CDNBase.PolaZ(k, "van_knt_", CDNHeal.Kontrahent.Mapa))
            p.Dodaj("van_razemnetto", RazemNettoWal)
            p.Dodaj("van_razemnettosys", KwotaCalkowitaNettoSys)
            Return p
        End Function

        Friend Sub Wczytaj(r As DataRow, prefiks As String) Implements CDNBase.IObiekt.Wczytaj
            ID = r("van_vanid")
            CDNBase.Wczytaj(Me, r, "van_", Mapa)
            Lp = r("van_lp")
            ZrodloID = r("van_zrodlovanid")
            NettoTowarow = r("van_nettotowarow")
            KodyJPK.AddRange(r("van_kodyjpk").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries))
            ' The contractor as it was stored with the entry (not held by the session).
            Podmiot = New CDNHeal.KontrahentClass
            Podmiot.Wczytaj(r, "van_")
            Dim cs As String = Sesja.Login.ConnectionString
            For Each w As DataRow In CDNBase.Tabela(cs, "SELECT * FROM cdn.vatelementy WHERE vae_vanid = @p0 ORDER BY vae_lp", ID).Rows
                CDNBase.Wczytaj(Elementy.AddNew, w, "vae_", "vaeid:ID " & VATElement.Mapa)
            Next
            For Each w As DataRow In CDNBase.Tabela(cs, "SELECT * FROM cdn.vatatrybuty WHERE vaa_vanid = @p0 ORDER BY vaa_vaaid", ID).Rows
                CDNBase.Wczytaj(Atrybuty.AddNew, w, "vaa_", "vaaid:ID DeAID wartosc:WartoscTxt")
            Next
            PoZapisie()
        End Sub

        ' Insert when new (with the next Lp of its register), update when changed; then the
        ' new elements and attributes.
        Friend Sub Zapisz(conn As NpgsqlConnection, tx As NpgsqlTransaction, nowe As List(Of Object)) Implements CDNBase.IObiekt.Zapisz
            If ID = 0 Then
                Lp = CDNBase.Wartosc(conn, tx, "SELECT COALESCE(MAX(van_lp), 0) + 1 FROM cdn.vatnag WHERE van_rejestr = @p0", Rejestr)
                NumerPelny = Rejestr & "/" & Lp & "/" & DataZap.Year
                nowe.Add(Me)
            End If
            Dim p As CDNBase.Pola = Pola()
            If ID = 0 Or p.Podpis <> Podpis Then ID = CDNBase.Zapisz(conn, tx, "cdn.vatnag", "van_vanid", ID, p)
            For i As Integer = 0 To Elementy.Count - 1
                Dim e As VATElement = Elementy(i)
                If e.ID = 0 Then
                    Dim pe As CDNBase.Pola = CDNBase.PolaZ(e, "vae_", VATElement.Mapa)
                    pe.Dodaj("vae_vanid", ID)
                    pe.Dodaj("vae_lp", i + 1)
                    e.ID = CDNBase.Zapisz(conn, tx, "cdn.vatelementy", "vae_vaeid", 0, pe)
                    nowe.Add(e)
                End If
            Next
            For Each a As AtrybutVATClass In Atrybuty
                If a.ID = 0 Then
                    Dim pa As CDNBase.Pola = CDNBase.PolaZ(a, "vaa_", "DeAID")
                    pa.Dodaj("vaa_wartosc", Convert.ToString(a.WartoscTxt))
                    pa.Dodaj("vaa_vanid", ID)
                    a.ID = CDNBase.Zapisz(conn, tx, "cdn.vatatrybuty", "vaa_vaaid", 0, pa)
                    nowe.Add(a)
                End If
            Next
        End Sub

        Friend Sub PoZapisie() Implements CDNBase.IObiekt.PoZapisie
            Podpis = Pola.Podpis
        End Sub
    End Class

    ' One element of a VAT entry (cdn.vatelementy). Unless set, the PLN amounts follow
    ' from the entry's rates: Netto and VAT * KursL, and * KursLDoVAT for the ...DoVAT ones.
    Public Class VATElement
        Public Property ID As Integer
        Public Property Stawka As Decimal = 23
        Public Property Flaga As Integer = FlagaTypeEnum.VAT_OPODATKOWANA
        Public Property Odliczenia As Integer = OdliczeniaTypeEnum.V_ODLICZENIA
        Public Property RodzajZakupu As Integer
        Public Property Kategoria As New CDNHeal.Kategoria
        Public Property Kategoria2 As New CDNHeal.Kategoria
        Public Property Netto As Decimal
        Public Property VAT As Decimal

        Private ReadOnly Naglowek As VATClass
        Private _NettoSys, _VATSys, _NettoSysDoVAT, _VATSysDoVAT As Decimal?
        Friend Const Mapa As String = "Stawka Flaga Odliczenia RodzajZakupu kategoria:Kategoria.KodSzczegol kategoria2:Kategoria2.KodSzczegol " &
            "Netto VAT NettoSys VATSys NettoSysDoVAT VATSysDoVAT"

        Friend Sub New(naglowek As VATClass)
            Me.Naglowek = naglowek
        End Sub

        Private Shared Function Przelicz(ustawiona As Decimal?, kwota As Decimal, kurs As Decimal) As Decimal
            Return If(ustawiona, Math.Round(kwota * kurs, 2, MidpointRounding.AwayFromZero))
        End Function

        Public Property NettoSys As Decimal
            Get
                Return Przelicz(_NettoSys, Netto, Naglowek.KursL)
            End Get
            Set(value As Decimal)
                _NettoSys = value
            End Set
        End Property

        Public Property VATSys As Decimal
            Get
                Return Przelicz(_VATSys, VAT, Naglowek.KursL)
            End Get
            Set(value As Decimal)
                _VATSys = value
            End Set
        End Property

        Public Property NettoSysDoVAT As Decimal
            Get
                Return Przelicz(_NettoSysDoVAT, Netto, Naglowek.KursLDoVAT)
            End Get
            Set(value As Decimal)
                _NettoSysDoVAT = value
            End Set
        End Property

        Public Property VATSysDoVAT As Decimal
            Get
                Return Przelicz(_VATSysDoVAT, VAT, Naglowek.KursLDoVAT)
            End Get
            Set(value As Decimal)
                _VATSysDoVAT = value
            End Set
        End Property
    End Class

    ' One attribute of a VAT entry (cdn.vatatrybuty); WartoscTxt takes any value, saved as text.
    Public Class AtrybutVATClass
        Public Property ID As Integer
        Public Property DeAID As Integer
        Public Property WartoscTxt As Object = ""
    End Class

End Namespace
