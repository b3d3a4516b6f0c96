' Stand-in for the ACE OLE DB provider (Microsoft.ACE.OLEDB.12.0) off Windows, using ExcelDataReader.
Imports System.IO
Imports System.Text.RegularExpressions
Imports ExcelDataReader

Namespace Global.System.Data.OleDb

    ''' <summary>A workbook: Open reads its sheets into memory and releases the file.</summary>
    Public Class OleDbConnection
        Implements IDisposable

        Public Property ConnectionString As String
        Public ReadOnly Property State As ConnectionState
            Get
                Return If(_Arkusze Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property
        Private _Arkusze As Dictionary(Of String, List(Of Object()))

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        ''' <summary>
        ''' Unlike OleDbConnection, which throws when opened a second time, this reads the workbook
        ''' again. Only Data Source is taken from the connection string, so Provider and Extended
        ''' Properties settings such as HDR or IMEX have no effect.
        ''' </summary>
        Public Sub Open()
            Dim plik As String = Regex.Match(ConnectionString, "Data Source\s*=\s*([^;]+)", RegexOptions.IgnoreCase).Groups(1).Value.Trim
            Dim arkusze As New Dictionary(Of String, List(Of Object()))(StringComparer.OrdinalIgnoreCase)
            ' ReadWrite: the file may be open in another program.
            Using czytnik As IExcelDataReader = ExcelReaderFactory.CreateReader(File.Open(plik, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                Do
                    Dim wiersze As New List(Of Object())
                    While czytnik.Read()
                        Dim wiersz(czytnik.FieldCount - 1) As Object
                        For i As Integer = 0 To wiersz.Length - 1
                            wiersz(i) = czytnik.GetValue(i)
                        Next
                        wiersze.Add(wiersz)
                    End While
                    arkusze(czytnik.Name) = wiersze
                Loop While czytnik.NextResult()
            End Using
            _Arkusze = arkusze
        End Sub

        ''' <summary>TABLE_NAME per sheet, sorted, as the provider gives it: Name$ or 'My Sheet$'.</summary>
        Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
            ' The restrictions argument is ignored, and only TABLE_NAME and TABLE_TYPE are filled.
            ' The provider fills more columns and also accepts other schema GUIDs.
            If State <> ConnectionState.Open OrElse schema <> OleDbSchemaGuid.Tables Then Throw New InvalidOperationException("GetOleDbSchemaTable: Tables of an open connection only.")
            Dim tabela As New DataTable("Tables")
            tabela.Columns.Add("TABLE_NAME")
            tabela.Columns.Add("TABLE_TYPE")
            ' Only sheets are listed here, while the provider also lists named ranges as tables.
            For Each nazwa As String In _Arkusze.Keys
                tabela.Rows.Add(If(Regex.IsMatch(nazwa, "^[^\W\d]\w*$"), nazwa & "$", "'" & nazwa.Replace("'", "''") & "$'"), "TABLE")
            Next
            tabela.DefaultView.Sort = "TABLE_NAME"
            Return tabela.DefaultView.ToTable
        End Function

        ''' <summary>The used range of sheet [Name$] or ['Name$'], first row as column names (HDR=YES).</summary>
        Friend Function Arkusz(nazwa As String) As DataTable
            Dim n As String = Regex.Replace(nazwa.Trim, "^'(.*)'$", "$1").Replace("''", "'")
            Dim wiersze As List(Of Object()) = Nothing
            If Not n.EndsWith("$") OrElse Not _Arkusze.TryGetValue(n.Substring(0, n.Length - 1), wiersze) Then
                ' The provider reports a missing sheet as an OleDbException; this stub throws
                ' InvalidOperationException with the same message.
                Throw New InvalidOperationException("The Microsoft Access database engine could not find the object '" & nazwa & "'. Make sure the object exists and that you spell its name and the path name correctly.")
            End If
            Dim r0 As Integer = -1, r1 As Integer = -1, c0 As Integer = Integer.MaxValue, c1 As Integer = -1
            For r As Integer = 0 To wiersze.Count - 1
                For c As Integer = 0 To wiersze(r).Length - 1
                    If Not Pusta(wiersze(r)(c)) Then
                        If r0 < 0 Then r0 = r
                        r1 = r : c0 = Math.Min(c0, c) : c1 = Math.Max(c1, c)
                    End If
                Next
            Next
            Dim tabela As New DataTable
            If r0 < 0 Then tabela.Columns.Add("F1")
            For c As Integer = c0 To c1
                Dim typ As Type = Nothing
                For r As Integer = r0 + 1 To r1
                    Dim v As Object = wiersze(r)(c)
                    If Not Pusta(v) Then
                        Dim t As Type = If(TypeOf v Is Double OrElse TypeOf v Is DateTime OrElse TypeOf v Is Boolean, v.GetType, GetType(String))
                        typ = If(typ Is Nothing OrElse typ Is t, t, GetType(String))
                    End If
                Next
                ' As the provider: "." in a name becomes "#", an empty name Fn, a column of mixed types String.
                Dim naglowek As String = If(Pusta(wiersze(r0)(c)), "F" & (c - c0 + 1), Convert.ToString(wiersze(r0)(c)).Replace(".", "#"))
                If tabela.Columns.Contains(naglowek) Then naglowek &= (c - c0 + 1)
                tabela.Columns.Add(naglowek, If(typ, GetType(String)))
            Next
            For r As Integer = r0 + 1 To r1
                Dim wiersz As DataRow = tabela.Rows.Add()
                For c As Integer = c0 To c1
                    If Not Pusta(wiersze(r)(c)) Then wiersz(c - c0) = Convert.ChangeType(wiersze(r)(c), tabela.Columns(c - c0).DataType)
                Next
            Next
            Return tabela
        End Function

        Private Shared Function Pusta(v As Object) As Boolean
            Return v Is Nothing OrElse Convert.ToString(v) = ""
        End Function

        Public Sub Close()
            _Arkusze = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

End Namespace
