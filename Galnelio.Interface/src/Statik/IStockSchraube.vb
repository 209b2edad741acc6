' Hanger bolt fastening. It adds only a permissible load in kg to IDachbefestigung.
Namespace Statik
    Public Interface IStockSchraube
        Inherits IDachbefestigung
        Property ZulaessigesGewicht_kg As Double
    End Interface
End Namespace
