Namespace Allgemein
    ''' <summary>
    ''' Der leere Artikel: steht fuer "kein Artikel gewaehlt" (z.B. kein PV-Speicher).
    ''' </summary>
    Public NotInheritable Class EmptyArtikel

        ''' <summary>
        ''' Artikelnummer des leeren Artikels.
        ''' </summary>
        Public Const Artikelnummer As String = ""

        Private Sub New()
        End Sub

    End Class
End Namespace
