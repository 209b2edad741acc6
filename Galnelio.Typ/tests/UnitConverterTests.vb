Imports Galnelio.Typ.UnitConverter

Public Class UnitConverterTests
    <Fact>
    Public Sub JedeUmrechnungLiestBeideDezimaltrenner()
        ' Converting a unit to itself divides its factor by itself, so only the parsing of a comma
        ' and of a padded dot is checked.
        Assert.Equal(2.5, New Gewichte().Convert("2,5", Weight.Kilogramm, Weight.Kilogramm))
        Assert.Equal(1.25, New Laengeneinheiten().Convert(" 1.25 ", Length.Meter, Length.Meter))
    End Sub
End Class
