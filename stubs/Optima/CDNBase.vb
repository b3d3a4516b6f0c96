' Stand-in for the ERP's object API (CDNBase): login, session, collections. Not the ERP itself.
' Objects are read from and saved to the stand-in PostgreSQL database.
Namespace CDNBase

    ' A login to one company of the stand-in database; gives sessions.
    Public Class Login
        Public ReadOnly ConnectionString As String
        Public ReadOnly Firma As String

        Public Sub New(connectionString As String, firma As String)
            Me.ConnectionString = connectionString
            Me.Firma = firma
        End Sub

        Public Function CreateSession() As AdoSession
            Return New AdoSession(Me)
        End Function

        Public Sub Logout()
        End Sub
    End Class

    ' A unit of work: objects created or loaded through it are written by Save.
    Public Class AdoSession
        Public ReadOnly Login As Login
        Friend ReadOnly Obiekty As New List(Of Object)

        Public Sub New(login As Login)
            Me.Login = login
        End Sub

        ' The collection of the progId (any letter case); with a filter, its Item(filter).
        Public Function CreateObject(progId As String, Optional filter As Object = Nothing) As Object
            Dim kolekcja As New Kolekcja(Me, progId)
            If filter Is Nothing OrElse CStr(filter).Trim = "" Then Return kolekcja
            Return kolekcja.Item(CStr(filter))
        End Function

        ' A new object of the progId, held by this session.
        Public Function CreateObjectEx(progId As String, opcje As String, id As Object) As Object
            Return New Kolekcja(Me, progId).AddNew()
        End Function

        ' Writes in one transaction the new and changed contractors (with new attributes),
        ' then the new and changed VAT entries (with new elements and attributes).
        Public Sub Save()
            Dim nowe As New List(Of Object)
            Using conn As NpgsqlConnection = Polacz(Login.ConnectionString), tx As NpgsqlTransaction = conn.BeginTransaction()
                Try
                    For Each o As Object In Obiekty
                        If TypeOf o Is CDNHeal.Kontrahent Then CType(o, IObiekt).Zapisz(conn, tx, nowe)
                    Next
                    For Each o As Object In Obiekty
                        If TypeOf o Is CDNRVAT.VATClass Then CType(o, IObiekt).Zapisz(conn, tx, nowe)
                    Next
                    tx.Commit()
                Catch ex As Exception
                    For Each o As Object In nowe
                        o.ID = 0
                    Next
                    Throw
                End Try
            End Using
            For Each o As Object In Obiekty
                CType(o, IObiekt).PoZapisie()
            Next
        End Sub
    End Class

    ' The collection behind a progId: AddNew gives a new object held by the session; Item
    ' runs the filter as the WHERE clause of the table and raises when no row matches.
    Public Class Kolekcja
        Private ReadOnly Sesja As AdoSession
        Private ReadOnly Rodzaj, Tab, KolumnaID, Mapa As String
        Private ReadOnly Nowy As Func(Of Object)

        Friend Sub New(sesja As AdoSession, progId As String)
            Me.Sesja = sesja
            Rodzaj = progId.Trim.ToUpperInvariant
            Select Case Rodzaj
                Case "CDN.KONTRAHENCI" : Tab = "kontrahenci" : KolumnaID = "knt_kntid"
                    Nowy = Function() New CDNHeal.KontrahentClass With {.Sesja = sesja}
                Case "CDN.REJESTRYVAT" : Tab = "vatnag" : KolumnaID = "van_vanid"
                    Nowy = Function() New CDNRVAT.VATClass(sesja)
                Case "CDN.FORMYPLATNOSCI" : Tab = "formyplatnosci" : KolumnaID = "fpl_fplid" : Mapa = "fplid:ID Nazwa Termin"
                    Nowy = Function() New CDNHeal.FormaPlatnosci
                Case "CDN.WALUTY" : Tab = "waluty" : KolumnaID = "wna_wnaid" : Mapa = "wnaid:ID Symbol Nazwa"
                    Nowy = Function() New CDNHeal.Waluta
                Case "CDN.TYPYKURSOWWALUT" : Tab = "walkursy" : KolumnaID = "wku_wkuid" : Mapa = "wkuid:ID Symbol Nazwa"
                    Nowy = Function() New CDNHeal.TypKursuWaluty
                Case "CDN.KATEGORIE" : Tab = "kategorie" : KolumnaID = "kat_katid" : Mapa = "katid:ID KodSzczegol Opis"
                    Nowy = Function() New CDNHeal.Kategoria
                Case Else : Throw New ArgumentException("Nieznany obiekt: " & progId)
            End Select
        End Sub

        Public Function AddNew() As Object
            If Mapa IsNot Nothing Then Throw New NotSupportedException("Nie można dodawać obiektów: " & Rodzaj)
            Dim o As Object = Nowy()
            Sesja.Obiekty.Add(o)
            Return o
        End Function

        ' Takes the object out of the session, so Save does not write it.
        Public Sub Delete(o As Object)
            Sesja.Obiekty.Remove(o)
        End Sub

        Public Function Item(filter As String) As Object
            Dim dt As DataTable = Tabela(Sesja.Login.ConnectionString, "SELECT * FROM cdn." & Tab & " WHERE " & filter & " ORDER BY " & KolumnaID & " LIMIT 1")
            If dt.Rows.Count = 0 Then Throw New KeyNotFoundException("Nie znaleziono obiektu " & Rodzaj & ": " & filter)
            Dim o As Object = Nowy()
            If Mapa Is Nothing Then
                CType(o, IObiekt).Wczytaj(dt.Rows(0), "")
                Sesja.Obiekty.Add(o)
            Else
                Wczytaj(o, dt.Rows(0), KolumnaID.Substring(0, 4), Mapa)
            End If
            Return o
        End Function
    End Class

    ' A list with AddNew, which adds and returns a new item.
    Public Class Lista(Of T)
        Inherits List(Of T)
        Private ReadOnly Nowy As Func(Of T)

        Friend Sub New(nowy As Func(Of T))
            Me.Nowy = nowy
        End Sub

        Public Function AddNew() As T
            Add(Nowy())
            Return Item(Count - 1)
        End Function
    End Class

    ' A contractor or VAT entry: read from a row, written by the session's Save.
    Friend Interface IObiekt
        Sub Wczytaj(r As DataRow, prefiks As String)
        Sub Zapisz(conn As NpgsqlConnection, tx As NpgsqlTransaction, nowe As List(Of Object))
        Sub PoZapisie()
    End Interface

    ' Column name to value, in the order added; Podpis sums them up to see a change.
    Friend Class Pola
        Inherits List(Of KeyValuePair(Of String, Object))

        Public Sub Dodaj(kolumna As String, wartosc As Object)
            Add(New KeyValuePair(Of String, Object)(kolumna, If(wartosc, "")))
        End Sub

        Public Function Podpis() As String
            Return String.Join(vbLf, Me.Select(Function(p) p.Key & "=" & Convert.ToString(p.Value, Globalization.CultureInfo.InvariantCulture)))
        End Function
    End Class

    ' Database helpers. Every value goes in as a parameter (@p0, @p1... or @column).
    ' A mapping such as "kod:Akronim Nazwa1 ulica:Adres.Ulica" pairs columns (prefix + the part
    ' before ':' or the lower-case name) with property paths.
    Friend Module Baza

        Public Function Polacz(connectionString As String) As NpgsqlConnection
            Dim conn As New NpgsqlConnection(connectionString)
            conn.Open()
            Return conn
        End Function

        Private Function Polecenie(conn As NpgsqlConnection, tx As NpgsqlTransaction, sql As String, parametry() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, conn, tx)
            For i As Integer = 0 To parametry.Length - 1
                cmd.Parameters.AddWithValue("p" & i, If(parametry(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Public Function Tabela(connectionString As String, sql As String, ParamArray parametry() As Object) As DataTable
            Dim dt As New DataTable
            Using conn As NpgsqlConnection = Polacz(connectionString), cmd As NpgsqlCommand = Polecenie(conn, Nothing, sql, parametry), rd As NpgsqlDataReader = cmd.ExecuteReader()
                dt.Load(rd)
            End Using
            Return dt
        End Function

        Public Function Wartosc(conn As NpgsqlConnection, tx As NpgsqlTransaction, sql As String, ParamArray parametry() As Object) As Object
            Using cmd As NpgsqlCommand = Polecenie(conn, tx, sql, parametry)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ' INSERT (id = 0, returns the new row's ID) or UPDATE of the row with this ID.
        Public Function Zapisz(conn As NpgsqlConnection, tx As NpgsqlTransaction, tabela As String, kolumnaID As String, id As Integer, pola As Pola) As Integer
            Dim kolumny = pola.Select(Function(p) p.Key)
            Dim sql As String = "UPDATE " & tabela & " SET " & String.Join(", ", kolumny.Select(Function(k) k & " = @" & k)) & " WHERE " & kolumnaID & " = @p0"
            If id = 0 Then sql = "INSERT INTO " & tabela & " (" & String.Join(", ", kolumny) & ") VALUES (@" & String.Join(", @", kolumny) & ")"
            sql &= " RETURNING " & kolumnaID
            Using cmd As NpgsqlCommand = Polecenie(conn, tx, sql, New Object() {id})
                For Each p In pola
                    cmd.Parameters.AddWithValue(p.Key, p.Value)
                Next
                Return CInt(cmd.ExecuteScalar())
            End Using
        End Function

        Private Function Sciezka(o As Object, m As String, ByRef kolumna As String, ByRef nazwa As String) As Object
            Dim czesci() As String = m.Split(":"c)
            kolumna = czesci(0).ToLowerInvariant
            Dim nazwy() As String = czesci(czesci.Length - 1).Split("."c)
            For i As Integer = 0 To nazwy.Length - 2
                o = CallByName(o, nazwy(i), CallType.Get)
            Next
            nazwa = nazwy(nazwy.Length - 1)
            Return o
        End Function

        Public Function PolaZ(o As Object, prefiks As String, mapa As String) As Pola
            Dim p As New Pola, kolumna As String = "", nazwa As String = ""
            For Each m As String In mapa.Split(" "c)
                Dim x As Object = Sciezka(o, m, kolumna, nazwa)
                p.Dodaj(prefiks & kolumna, CallByName(x, nazwa, CallType.Get))
            Next
            Return p
        End Function

        Public Sub Wczytaj(o As Object, r As DataRow, prefiks As String, mapa As String)
            Dim kolumna As String = "", nazwa As String = ""
            For Each m As String In mapa.Split(" "c)
                Dim x As Object = Sciezka(o, m, kolumna, nazwa)
                CallByName(x, nazwa, CallType.Let, r(prefiks & kolumna))
            Next
        End Sub

    End Module

End Namespace
