' Stand-in for the ERP's object API (CDNTwrb1): a contractor's attribute. Not the ERP itself.
Namespace CDNTwrb1

    ' One attribute of a contractor (cdn.kntatrybuty); Wartosc takes any value, saved as text.
    Public Class KntAtrybutClass
        Public Property ID As Integer
        Public Property DeAID As Integer
        Public Property Wartosc As Object = ""
    End Class

End Namespace
