' Stand-in for the ACE OLE DB provider (Microsoft.ACE.OLEDB.12.0) off Windows: runs SELECT on a sheet.
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Fill reads a sheet's rows into a DataTable but accepts only SELECT [TOP n] * FROM [sheet]
    ''' with an optional ascending ORDER BY of column names, and throws on anything else, whereas
    ''' the real provider also takes column lists, WHERE and DESC.
    ''' </summary>
    Public Class OleDbDataAdapter
        Implements IDisposable

        Public Property SelectCommand As OleDbCommand

        Public Sub New(selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        ''' <summary>Appends the rows to dataTable, adding the columns it lacks.</summary>
        Public Function Fill(dataTable As DataTable) As Integer
            Dim m As Match = Regex.Match(SelectCommand.CommandText, "^\s*SELECT\s+(?:TOP\s+(\d+)\s+)?\*\s+FROM\s+\[([^\]]+)\]\s*(?:ORDER\s+BY\s+(.*?))?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not m.Success Then Throw New NotSupportedException("Not a SELECT [TOP n] * FROM [sheet$] [ORDER BY columns]: " & SelectCommand.CommandText)
            Dim tabela As DataTable = SelectCommand.Connection.Arkusz(m.Groups(2).Value)
            If m.Groups(3).Success Then
                Dim sortowanie As String = ""
                For Each czesc As String In Regex.Split(m.Groups(3).Value, ",(?![^\[]*\])")
                    Dim nazwa As Match = Regex.Match(czesc, "^\s*(?:\[([^\]]*)\]|([^\s\[\]]+))\s*$")
                    If Not nazwa.Success Then Throw New InvalidOperationException("Syntax error (missing operator) in query expression '" & czesc.Trim & "'.")
                    Dim kolumna As String = nazwa.Groups(1).Value & nazwa.Groups(2).Value
                    If Not tabela.Columns.Contains(kolumna) Then Throw New InvalidOperationException("No value given for one or more required parameters.")
                    sortowanie &= If(sortowanie = "", "[", ",[") & kolumna & "]"
                Next
                ' DataView order: ascending, stable, empty cells first, text regardless of case.
                tabela.DefaultView.Sort = sortowanie
                tabela = tabela.DefaultView.ToTable
            End If
            Dim ile As Integer = tabela.Rows.Count
            If m.Groups(1).Success Then ile = Math.Min(ile, CInt(m.Groups(1).Value))
            For Each kolumna As DataColumn In tabela.Columns
                If Not dataTable.Columns.Contains(kolumna.ColumnName) Then dataTable.Columns.Add(kolumna.ColumnName, kolumna.DataType)
            Next
            For r As Integer = 0 To ile - 1
                Dim nowy As DataRow = dataTable.NewRow
                For Each kolumna As DataColumn In tabela.Columns
                    nowy(kolumna.ColumnName) = tabela.Rows(r)(kolumna)
                Next
                dataTable.Rows.Add(nowy)
                nowy.AcceptChanges()
            Next
            Return ile
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
