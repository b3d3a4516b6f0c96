' Stand-in for the ERP's object API (CDNHeal): contractors and the dictionary objects (currency,
' category, payment form, rate type). Not the ERP itself.
Namespace CDNHeal

    ' A contractor (cdn.kontrahenci). New ones are written by the session's Save.
    Public Class Kontrahent
        Implements CDNBase.IObiekt

        Public Property ID As Integer
        Public Property Akronim As String = ""
        Public Property NipE As String = ""
        Public Property KrajISO As String = "PL"
        Public Property Export As Integer
        Public Property Finalny As Integer
        Public Property Nazwa1 As String = ""
        Public Property Nazwa2 As String = ""
        Public Property Nazwa3 As String = ""
        Public ReadOnly Property Adres As New Adres
        Public ReadOnly Property NumerNIP As New NumerNIP
        Public ReadOnly Property Atrybuty As KntAtrybuty

        Friend Sesja As CDNBase.AdoSession
        Private Podpis As String = ""
        ' Columns knt_... of the properties (a VAT entry keeps a copy in van_knt_...).
        Friend Const Mapa As String = "kod:Akronim nip:NipE nipkraj:NumerNIP.NIPKraj KrajISO Export Finalny Nazwa1 Nazwa2 Nazwa3 " &
            "ulica:Adres.Ulica kodpocztowy:Adres.KodPocztowyZKreska miasto:Adres.Miasto poczta:Adres.Poczta kraj:Adres.Kraj"

        Public Sub New()
            Atrybuty = New KntAtrybuty(Me)
        End Sub

        Friend Sub Wczytaj(r As DataRow, prefiks As String) Implements CDNBase.IObiekt.Wczytaj
            ID = r(prefiks & "knt_kntid")
            CDNBase.Wczytaj(Me, r, prefiks & "knt_", Mapa)
            PoZapisie()
        End Sub

        ' Insert when new, update when changed since loading; then the new attributes.
        Friend Sub Zapisz(conn As NpgsqlConnection, tx As NpgsqlTransaction, nowe As List(Of Object)) Implements CDNBase.IObiekt.Zapisz
            Dim p As CDNBase.Pola = CDNBase.PolaZ(Me, "knt_", Mapa)
            If ID = 0 Then nowe.Add(Me)
            If ID = 0 Or p.Podpis <> Podpis Then ID = CDNBase.Zapisz(conn, tx, "cdn.kontrahenci", "knt_kntid", ID, p)
            For Each a As CDNTwrb1.KntAtrybutClass In Atrybuty.Nowe
                If a.ID = 0 Then
                    Dim pa As CDNBase.Pola = CDNBase.PolaZ(a, "kna_", "DeAID")
                    pa.Dodaj("kna_wartosc", Convert.ToString(a.Wartosc))
                    pa.Dodaj("kna_kntid", ID)
                    a.ID = CDNBase.Zapisz(conn, tx, "cdn.kntatrybuty", "kna_knaid", 0, pa)
                    nowe.Add(a)
                End If
            Next
        End Sub

        Friend Sub PoZapisie() Implements CDNBase.IObiekt.PoZapisie
            Podpis = CDNBase.PolaZ(Me, "knt_", Mapa).Podpis
        End Sub
    End Class

    Public Class KontrahentClass
        Inherits Kontrahent
    End Class

    Public Class Adres
        Public Property Ulica As String = ""
        Public Property KodPocztowyZKreska As String = ""
        Public Property Miasto As String = ""
        Public Property Poczta As String = ""
        Public Property Kraj As String = ""
    End Class

    Public Class NumerNIP
        Public Property NIPKraj As String = "PL"

        ' 1 when nip (country "" or "PL"; "PL" prefix, dashes and spaces ignored) is a
        ' Polish NIP with a correct check digit, else 0.
        Public Function SprawdzNIP(kraj As String, nip As String) As Integer
            kraj = (kraj & "").Trim.ToUpperInvariant
            Dim s As String = (nip & "").Replace("-", "").Replace(" ", "").ToUpperInvariant
            If s.StartsWith("PL") Then s = s.Substring(2)
            If (kraj <> "" And kraj <> "PL") OrElse Not s Like "##########" Then Return 0
            Dim wagi() As Integer = {6, 5, 7, 2, 3, 4, 5, 6, 7}
            Dim suma As Integer = 0
            For i As Integer = 0 To 8
                suma += wagi(i) * (AscW(s(i)) - 48)
            Next
            Return If(suma Mod 11 = AscW(s(9)) - 48, 1, 0)
        End Function
    End Class

    ' A contractor's attributes: Item reads a saved one, AddNew adds one for Save.
    Public Class KntAtrybuty
        Private ReadOnly Knt As Kontrahent
        Friend ReadOnly Nowe As New List(Of CDNTwrb1.KntAtrybutClass)

        Friend Sub New(knt As Kontrahent)
            Me.Knt = knt
        End Sub

        ' The first saved attribute of this contractor matching the filter (WHERE text on
        ' cdn.kntatrybuty); raises when there is none.
        Public Function Item(filter As String) As CDNTwrb1.KntAtrybutClass
            If Knt.ID = 0 Or Knt.Sesja Is Nothing Then Throw New KeyNotFoundException("Kontrahent nie jest zapisany.")
            Dim dt As DataTable = CDNBase.Tabela(Knt.Sesja.Login.ConnectionString, "SELECT * FROM cdn.kntatrybuty WHERE kna_kntid = @p0 AND (" & filter & ") ORDER BY kna_knaid LIMIT 1", Knt.ID)
            If dt.Rows.Count = 0 Then Throw New KeyNotFoundException("Nie znaleziono atrybutu kontrahenta: " & filter)
            Dim a As New CDNTwrb1.KntAtrybutClass
            CDNBase.Wczytaj(a, dt.Rows(0), "kna_", "knaid:ID DeAID Wartosc")
            Return a
        End Function

        Public Function AddNew() As CDNTwrb1.KntAtrybutClass
            Dim a As New CDNTwrb1.KntAtrybutClass
            Nowe.Add(a)
            Return a
        End Function
    End Class

    Public Class Waluta
        Public Property ID As Integer
        Public Property Symbol As String = ""
        Public Property Nazwa As String = ""
    End Class

    Public Class Kategoria
        Public Property ID As Integer
        Public Property KodSzczegol As String = ""
        Public Property Opis As String = ""
    End Class

    Public Class FormaPlatnosci
        Public Property ID As Integer
        Public Property Nazwa As String = ""
        Public Property Termin As Integer
    End Class

    Public Class TypKursuWaluty
        Public Property ID As Integer
        Public Property Symbol As String = ""
        Public Property Nazwa As String = ""
    End Class

End Namespace
