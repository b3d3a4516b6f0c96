' Stand-in for the ERP's object API (OP_KASBOLib): the payment settings of a VAT entry. Not the ERP itself.
Namespace OP_KASBOLib

    ' Payment settings of one VAT entry; saved with the entry (cdn.vatnag).
    Public Class PlatnoscDokumentuClass
        Public Property RozliczanieZaliczek As Integer
        Public Property RozliczeniaAutomatyczne As Integer
        Public Property BlokadaGeneracjiPlatnosciPrzyZapisie As Integer
    End Class

End Namespace
