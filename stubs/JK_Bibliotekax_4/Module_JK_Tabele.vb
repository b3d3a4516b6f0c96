' Stands in for the maker's shared library: SQL on the ERP database (PostgreSQL through Npgsql).
Imports System.Text.RegularExpressions
Imports Npgsql
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne

Public Module Module_JK_Tabele

    Public Const JK_SQL_Zmienna As String = "JK_OPTIMA_DB"
    Public Const JK_SQL_Domyslne As String = "Host=localhost;Port=5432;Database=jk_optima;Username=jk_optima;Password=jk_optima"

    Private _Polaczenie As String = Nothing

    ''' <summary>The connection Ustal_Connection set up, else the setting JK_OPTIMA_DB, else the default.</summary>
    Public Function JK_SQL_Polaczenie() As String
        If _Polaczenie IsNot Nothing Then Return _Polaczenie
        Dim s As String = Environment.GetEnvironmentVariable(JK_SQL_Zmienna)
        Return If(String.IsNullOrWhiteSpace(s), JK_SQL_Domyslne, s)
    End Function

    ''' <summary>Opens and tests the SQL connection: form.Tag = True, or shows why and form.Tag = False.</summary>
    Public Sub Ustal_Connection(_Forma As Form, _Par As Boolean, _Moduly As String, _Par2 As Boolean)
        _Polaczenie = Nothing
        Dim s As String = JK_SQL_Polaczenie()
        Try
            SQL_Tabela("SELECT 1")
            _Polaczenie = s
            If _Forma IsNot Nothing Then _Forma.Tag = True
        Catch ex As Exception
            If _Forma IsNot Nothing Then _Forma.Tag = False
            Dim b As New NpgsqlConnectionStringBuilder
            Try
                b.ConnectionString = s
            Catch
            End Try
            JK_Komunikat(_Tlo._Red, _Ikona.Blad, "Błąd połączenia", "|Brak połączenia z bazą SQL (" & JK_SQL_Zmienna & "):|" &
                         b.Host & ":" & b.Port & " / " & b.Database & " / " & b.Username & "||" & ex.Message, "", _Button_Ikona.OK, "", , True)
        End Try
    End Sub

    ''' <summary>Runs a query with parameters (name, value, name, value...); errors are thrown.</summary>
    Friend Function SQL_Tabela(_SQL As String, ParamArray _Parametry() As Object) As DataTable
        Dim dt As New DataTable
        Using c As New NpgsqlConnection(JK_SQL_Polaczenie()), cmd As New NpgsqlCommand(_SQL, c), a As New NpgsqlDataAdapter(cmd)
            For i As Integer = 0 To _Parametry.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(_Parametry(i)), _Parametry(i + 1))
            Next
            a.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' SELECT columns FROM table [WHERE where] [ORDER BY orderBy]. A result column gets the spelling
    ''' its name has in the columns text. On an error: the error is shown, an empty table returned.
    ''' </summary>
    Public Function Tabela_Select(_Kolumny As String, _Tabela As String, _Where As String, _OrderBy As String, _Par As Boolean, _Par2 As Integer) As DataTable
        Dim sql As String = "SELECT " & _Kolumny & " FROM " & _Tabela
        If (_Where & "").Trim <> "" Then sql &= " WHERE " & _Where
        If (_OrderBy & "").Trim <> "" Then sql &= " ORDER BY " & _OrderBy
        Try
            Dim dt As DataTable = SQL_Tabela(sql)
            For Each col As DataColumn In dt.Columns
                Dim m As Match = Regex.Match(_Kolumny & "", "(?<![\w$])" & Regex.Escape(col.ColumnName) & "(?![\w$])", RegexOptions.IgnoreCase)
                If m.Success Then col.ColumnName = m.Value
            Next
            Return dt
        Catch ex As Exception
            Blad_SQL(sql, ex)
            Return New DataTable
        End Try
    End Function

    ''' <summary>
    ''' Runs a command; the T-SQL form "IF condition / begin / statements / end" becomes a PostgreSQL
    ''' DO block. On an error: the error is shown, False returned.
    ''' </summary>
    Public Function Tabela_WykonajPolecenie(_SQL As String, _Par As Boolean, _Par2 As Integer) As Boolean
        Dim sql As String = _SQL
        Dim m As Match = Regex.Match(sql, "^\s*IF\s+(?<w>[^\r\n]+)\r?\n\s*begin\s*\r?\n(?<p>.*)\r?\n\s*end\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If m.Success Then
            Dim p As String = m.Groups("p").Value.Trim
            If Not p.EndsWith(";") Then p &= ";"
            Dim z As String = If(p.Contains("$$"), "$jk$", "$$")
            sql = "DO " & z & " BEGIN IF " & m.Groups("w").Value.Trim & " THEN" & vbLf & p & vbLf & "END IF; END " & z
        End If
        Try
            Using c As New NpgsqlConnection(JK_SQL_Polaczenie()), cmd As New NpgsqlCommand(sql, c)
                c.Open()
                cmd.ExecuteNonQuery()
            End Using
            Return True
        Catch ex As Exception
            Blad_SQL(sql, ex)
            Return False
        End Try
    End Function

    Private Sub Blad_SQL(_SQL As String, ex As Exception)
        JK_Komunikat(_Tlo._Red, _Ikona.Blad, "Błąd SQL", "Zapytanie SQL:|" & _SQL & "||" & ex.Message, "", _Button_Ikona.OK, "", , False)
    End Sub

End Module
