''' <summary>
''' Empty class whose type and constructor are marked obsolete, pointing callers to year-specific
''' form variants.
''' </summary>
<Obsolete("Bitte die Varianten mit Jaheszahl des Formulars Anmeldung Bundesnetzagentur verwenden!")>
Public Class PrintRangeAnmeldungBundesnetzagentur

    <Obsolete("Bitte die Varianten mit Jaheszahl des Formulars Anmeldung Bundesnetzagentur verwenden!")>
    Public Sub New()

    End Sub

End Class
