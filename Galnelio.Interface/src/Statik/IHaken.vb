' Hook fastening. It adds a permissible load in kg and the istGewichtDynamischBerechnet flag.
Namespace Statik
    Public Interface IHaken
        Inherits IDachbefestigung

        Property istGewichtDynamischBerechnet As Boolean
        Property ZulaessigesGewicht_kg As Double

    End Interface
End Namespace
