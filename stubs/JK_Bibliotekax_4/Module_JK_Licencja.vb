' Stands in for the maker's shared library: the licence. Its licence server always refuses,
' so the program always runs as the demo version.

Public Module Module_JK_Licencja

    ''' <summary>Licence version; 0 here, nothing in this library raises it.</summary>
    Public _Licencja_WersjaNr As Integer = 0
    Public _Wspolpraca_Z_Optima As Boolean = False
    Public _Sprawdzac_Wersje As Boolean = False
    Public _Wymus_Pobranie_Licencji As Boolean = False

    ''' <summary>Reading it is the licence check: True unless the licence server grants a licence.</summary>
    Public Property _Czy_Wersja_Demo As Boolean
        Get
            Return Not Serwer_Licencji_Przyznaje()
        End Get
        Set(value As Boolean)
            ' Nothing is stored: only the licence server decides.
        End Set
    End Property

    ''' <summary>The stand-in licence server: it refuses every request.</summary>
    Private Function Serwer_Licencji_Przyznaje() As Boolean
        Return False
    End Function

End Module
