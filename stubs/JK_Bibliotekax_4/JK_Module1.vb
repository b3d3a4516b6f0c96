' Stands in for the maker's shared library: registered parameters and the ERP login.
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne

Public Module JK_Module1

    ''' <summary>The parameters the program registers (Form1's constructor fills it).</summary>
    Public MyApp_Par_Dodatkowe As New MyApp_Par_Dodatkowe_Class

    ''' <summary>The registered parameters as rows: r(0) name, r(1) default, r(2) group.</summary>
    Public ReadOnly Property DGV_Par_Dodatkowe_Old As List(Of MyApp_Par_Dodatkowe_Class.Par_Dodatkowy)
        Get
            Return MyApp_Par_Dodatkowe.Lista
        End Get
    End Property

    Public JK_OPT_Login As CDNBase.Login
    Public JK_OPT_Sesja As CDNBase.AdoSession

    ''' <summary>
    ''' Logs in to the company named before the first ';' of the combo's text, when it is an active
    ''' company of cdn.bazy. Shows why and returns False otherwise.
    ''' </summary>
    Public Function JK_CDN_LogowanieAutomatyczne(_Moduly As String, _Combo As ComboBox) As Boolean
        Dim firma As String = ""
        Try
            If _Combo IsNot Nothing Then firma = (_Combo.Text & "").Split(";"c)(0).Trim
            If firma = "" Then
                Blad_Logowania("Nie wybrano firmy.")
                Return False
            End If
            Dim dt As DataTable = SQL_Tabela("SELECT baz_nazwa FROM cdn.bazy WHERE baz_nazwa = @firma AND baz_nieaktywna = 0", "@firma", firma)
            If dt.Rows.Count = 0 Then
                Blad_Logowania("Brak aktywnej firmy: " & firma)
                Return False
            End If
            Wylogowanie()
            JK_OPT_Login = New CDNBase.Login(JK_SQL_Polaczenie(), firma)
            Return True
        Catch ex As Exception
            Blad_Logowania("Firma: " & firma & "||" & ex.Message)
            Return False
        End Try
    End Function

    Private Sub Blad_Logowania(_Opis As String)
        JK_Komunikat(_Tlo._Red, _Ikona.Blad, "Błąd logowania", "|Nie zalogowano do firmy.|" & _Opis, "", _Button_Ikona.OK, "", , True)
    End Sub

    Public Sub Wylogowanie()
        Try
            If JK_OPT_Login IsNot Nothing Then JK_OPT_Login.Logout()
        Finally
            JK_OPT_Sesja = Nothing
            JK_OPT_Login = Nothing
        End Try
    End Sub

End Module
