' Stands in for the maker's shared library: small helper functions, the log and memory release.
Imports System.Globalization

Public Module Module_JK_Funkcje

    ''' <summary>Scrambles a text (only the scrambling direction exists here).</summary>
    Public Function JK_Kr(_Tekst As String, _Szyfruj As Boolean, _Klucz As String) As String
        If Not _Szyfruj Then Throw New NotSupportedException("JK_Kr: only scrambling is available.")
        Dim k() As Byte = Text.Encoding.UTF8.GetBytes("JK_Bibliotekax_4" & _Klucz)
        Dim b() As Byte = Text.Encoding.UTF8.GetBytes(_Tekst & "")
        For i As Integer = 0 To b.Length - 1
            b(i) = CByte(b(i) Xor k(i Mod k.Length) Xor ((i * 7) And 255))
        Next
        Return Convert.ToBase64String(b)
    End Function

    Public Function JK_LastChar(_Tekst As String, _Znak As String) As String
        _Tekst = _Tekst & ""
        If _Tekst.EndsWith(_Znak) Then Return _Tekst
        Return _Tekst & _Znak
    End Function

    Private ReadOnly Formaty() As String = {"yyyy-M-d", "yyyy-M-d H:mm", "yyyy-M-d H:mm:ss", "yyyy-M-d H:mm:ss.FFFFFFF",
                                            "yyyy-M-dTH:mm:ss.FFFFFFF", "d.M.yyyy", "d.M.yyyy H:mm", "d.M.yyyy H:mm:ss"}

    ''' <summary>The date in a cell's text (yyyy-MM-dd, dd.MM.yyyy, with or without time, or the current culture's form); Nothing when none.</summary>
    Public Function JK_Data_Parse(_Tekst As String, _Format As String) As Date?
        Dim s As String = (_Tekst & "").Trim
        If s = "" Then Return Nothing
        Dim d As Date
        Dim st As DateTimeStyles = DateTimeStyles.AllowWhiteSpaces
        If (_Format & "") <> "" AndAlso Date.TryParseExact(s, _Format, CultureInfo.CurrentCulture, st, d) Then Return d
        If Date.TryParseExact(s, Formaty, CultureInfo.InvariantCulture, st, d) Then Return d
        If Date.TryParse(s, CultureInfo.CurrentCulture, st, d) Then Return d
        Return Nothing
    End Function

    Public Function JK_MIN(Of T As IComparable)(a As T, b As T) As T
        Return If(b.CompareTo(a) < 0, b, a)
    End Function

    Public Function JK_Null(_Wartosc As Object, _Domyslna As Object) As Object
        If TypeOf _Wartosc Is DBNull Then Return _Domyslna
        Return _Wartosc
    End Function

    Public Function JK_Nothing(_Wartosc As Object, _Domyslna As Object) As Object
        If _Wartosc Is Nothing Then Return _Domyslna
        Return _Wartosc
    End Function

    Public Sub oo()
        Application.DoEvents()
    End Sub

End Module

Public Module Module_LOG

    Public Const LOG_Plik As String = "JK_LOG.txt"

    ''' <summary>
    ''' Appends a dated line to JK_LOG.txt in the folder held by the named setting (the program's
    ''' folder when it is empty). A failure to write is ignored.
    ''' </summary>
    Public Sub LOG_Zapisz_do_LOGu(_Tekst As String, _Par As String, _Ustawienie As String)
        Try
            Dim folder As String = Rejestr_Odczytaj(_Ustawienie, False).ToString.Trim
            If folder = "" Then folder = AppDomain.CurrentDomain.BaseDirectory
            Directory.CreateDirectory(folder)
            File.AppendAllText(Path.Combine(folder, LOG_Plik), Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & _Tekst & Environment.NewLine)
        Catch
        End Try
    End Sub

End Module

Public Module JK_Reduktor_Pamieci

    Public Sub JK_Redukuj_Pamiec()
        GC.Collect()
    End Sub

End Module
