Imports System.IO
Imports System.Xml.Serialization
Imports Galnelio.Typ

Public Class TypTests

    Public Class Eintrag
        Public Property Material As Kabelmaterial
        Public Property Zelltyp As Zellen
    End Class

    ' Gespeicherte Werte (XML) tragen ihre Regeln weiter: Leitfaehigkeit des Kabels (AC-Plan) und
    ' der Zellentyp, an dem die Duennschicht-Warnung haengt.
    <Fact>
    Public Sub WertNachXmlBehaeltLeitfaehigkeitUndZellentyp()
        Dim l_Ser As New XmlSerializer(GetType(Eintrag))
        Dim l_Text As New StringWriter()
        l_Ser.Serialize(l_Text, New Eintrag With {.Material = Kabelmaterial.ALUMINIUM, .Zelltyp = Zellen.DUENNFILM})
        Dim l_Gelesen = DirectCast(l_Ser.Deserialize(New StringReader(l_Text.ToString())), Eintrag)

        Assert.Equal(35D, l_Gelesen.Material.Kappa_m_pro_ohm_qmm)
        Assert.Equal(56D, Kabelmaterial.KUPFER.Kappa_m_pro_ohm_qmm)
        Assert.Equal(0D, New Kabelmaterial().Kappa_m_pro_ohm_qmm)
        Assert.True(l_Gelesen.Zelltyp = Zellen.DUENNFILM)
        Assert.Equal("ZELLENTYP_DUENNFILM", l_Gelesen.Zelltyp.ToString())
        Assert.Contains(Zellen.TANDEM, Zellen.getZellenTypen())
    End Sub

    ' Typwerte dienen als Dictionary-Schluessel: gleicher TextKey derselben Klasse ist gleich,
    ' derselbe TextKey einer anderen Klasse nicht; Nothing vergleicht ohne Ausnahme.
    <Fact>
    Public Sub GleichheitNachKlasseUndTextKey()
        Dim l_Positionen As New Dictionary(Of Sortierart, Integer)
        l_Positionen(Sortierart.KATALOG) = 3
        Assert.Equal(3, l_Positionen(New Sortierart("SORTIERART_KATALOG")))
        Assert.Equal(3, l_Positionen(Sortierart.KATALOG.Copy()))

        Assert.False(Base.Equals(New Anschluss("X"), New Stecker("X")))
        Assert.True(Anschluss.MC4 <> Anschluss.UNBEKANNT)
        Dim l_Leer As Anschluss = Nothing
        Assert.True(l_Leer <> Anschluss.MC4)
        Assert.True(Base.Equals(Nothing, Nothing))
    End Sub

End Class
