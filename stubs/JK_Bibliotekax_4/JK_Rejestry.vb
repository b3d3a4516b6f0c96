' Stands in for the maker's shared library: settings kept in the registry.
Imports Microsoft.Win32

''' <summary>Settings stored as string values under HKCU (or HKLM) \Software\JK_Bibliotekax_4.</summary>
Public Module JK_Rejestry

    ''' <summary>True: the current user's store; False: the machine's store.</summary>
    Public JK_Rejestry_CurrentUser As Boolean = True

    Public Const JK_Rejestry_Klucz As String = "Software\JK_Bibliotekax_4"

    Private Function Klucz(_Zapis As Boolean) As RegistryKey
        Dim baza As RegistryKey = If(JK_Rejestry_CurrentUser, Registry.CurrentUser, Registry.LocalMachine)
        If _Zapis Then Return baza.CreateSubKey(JK_Rejestry_Klucz)
        Return baza.OpenSubKey(JK_Rejestry_Klucz, False)
    End Function

    ''' <summary>The stored value; else the default registered with MyApp_Par_Dodatkowe.AddNew; else "".</summary>
    Public Function Rejestr_Odczytaj(_Nazwa As String, _Par As Boolean) As Object
        Using k As RegistryKey = Klucz(False)
            If k IsNot Nothing Then
                Dim w As Object = k.GetValue(_Nazwa)
                If w IsNot Nothing Then Return w
            End If
        End Using
        Dim p = MyApp_Par_Dodatkowe.Znajdz(_Nazwa)
        If p IsNot Nothing AndAlso p.Wartosc_Domyslna IsNot Nothing Then Return p.Wartosc_Domyslna
        Return ""
    End Function

    Public Sub Rejestr_Zapisz(_Nazwa As String, _Wartosc As Object, _Par As Boolean)
        Using k As RegistryKey = Klucz(True)
            k.SetValue(_Nazwa, If(_Wartosc Is Nothing, "", _Wartosc.ToString), RegistryValueKind.String)
        End Using
    End Sub

    ''' <summary>True when a value of that name is stored (registered defaults do not count).</summary>
    Public Function Rejestr_Czy_jest(_Nazwa As String, _Par As Boolean) As Boolean
        Using k As RegistryKey = Klucz(False)
            Return k IsNot Nothing AndAlso k.GetValue(_Nazwa) IsNot Nothing
        End Using
    End Function

End Module
