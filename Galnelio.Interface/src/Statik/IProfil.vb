' Rail profile data for static checks. It holds permissible stresses in kN/cm², EModul, weight per
' metre, minimum section values in cm³ and cm⁴, maximum moments, rail type and reinforcement
' level. Sy/ty and Sz/tz give a cm³ value and a cm value for each axis.
Imports Galnelio.Typ.Statik
Namespace Statik
    Public Interface IProfil
        Inherits Xml.Serialization.IXmlSerializable
        Inherits System.ICloneable
        Inherits IEquatable(Of IProfil)

        Property ZulaessigeSpannungLFH_kNProcm2 As Double
        Property ZulaessigeSpannungLFHZ_kNProcm2 As Double

        Property EModul As Double

        Property Gewicht_kgProM As Double
        Property MinWz_cm3 As Double
        Property MinWy_cm3 As Double

        Property MinIz_cm4 As Double
        Property MinIy_cm4 As Double

        Property MxMax As Double
        Property MyMax As Double

        ''' <summary>
        ''' Length and height are Decimal metres, while every section value above is Double.
        ''' </summary>
        Property Laenge_m As Decimal
        Property Hoehe_m As Decimal

        Property SchienenTyp As SchienenTyp
        Property Verstaerkungsgrad As Integer

        Property Sy_cm3 As Double
        Property ty_cm As Double

        Property Sz_cm3 As Double
        Property tz_cm As Double

    End Interface
End Namespace
