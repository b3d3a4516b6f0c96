' Stands in for the maker's shared library: the registered parameters of a program.

Public Module JK_Struktury

    ''' <summary>The parameters registered with AddNew (name, default, group, type, list).</summary>
    Public Class MyApp_Par_Dodatkowe_Class

        Public Class Par_Dodatkowy
            Public Enum MyApp_Par_Dodatkowe_Enum_Typ_Elementow
                Tekst
                Kombo
            End Enum

            Public Nazwa As String
            Public Wartosc_Domyslna As Object
            Public Grupa As String
            Public Typ As MyApp_Par_Dodatkowe_Enum_Typ_Elementow
            Public Elementy As String()

            ''' <summary>Row view: 0 name, 1 default value, 2 group.</summary>
            Default Public ReadOnly Property Item(i As Integer) As Object
                Get
                    Select Case i
                        Case 0 : Return Nazwa
                        Case 1 : Return Wartosc_Domyslna
                        Case 2 : Return Grupa
                    End Select
                    Throw New IndexOutOfRangeException()
                End Get
            End Property
        End Class

        Public ReadOnly Lista As New List(Of Par_Dodatkowy)

        ''' <summary>Registers a parameter; a name registered again replaces the earlier entry.</summary>
        Public Sub AddNew(_Nazwa As String, _Wartosc As Object, Optional _Grupa As String = "",
                          Optional _Typ As Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow = Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Tekst,
                          Optional _Elementy() As String = Nothing)
            Dim p As Par_Dodatkowy = Znajdz(_Nazwa)
            If p Is Nothing Then
                p = New Par_Dodatkowy
                Lista.Add(p)
            End If
            p.Nazwa = _Nazwa
            p.Wartosc_Domyslna = _Wartosc
            p.Grupa = _Grupa
            p.Typ = _Typ
            p.Elementy = _Elementy
        End Sub

        Public Function Znajdz(_Nazwa As String) As Par_Dodatkowy
            Return Lista.Find(Function(p) String.Equals(p.Nazwa, _Nazwa, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

End Module
