Namespace Global.Galnelio.Berechnung

    ''' <summary>
    ''' Performance Ratio: Verhältnis des tatsächlichen Ertrags zum Ertrag, den die Module bei ihrem
    ''' STC-Wirkungsgrad aus der eingestrahlten Energie erzeugen würden.
    ''' </summary>
    Public Module Performanceratio

        ''' <summary>
        ''' PR = E / (H · A · eta_STC), mit H = Summe(Einstrahlung · Häufigkeit · Zeitschritt) in Wh/m²
        ''' (Index der Häufigkeitstabelle = Einstrahlung in W/m²) und A = Anzahl Module · Länge · Breite.
        ''' Ohne Einstrahlung oder Fläche 0.
        ''' </summary>
        ''' <param name="p_Ertrag_Wh">Ertrag in Wh.</param>
        ''' <param name="p_Haeufigkeiten">Häufigkeitstabelle der Einstrahlung auf die Modulebene.</param>
        ''' <param name="p_AnzahlModule">Anzahl der Module.</param>
        ''' <param name="p_Wirkungsgrad_STC_absolut">Modulwirkungsgrad bei STC (0..1).</param>
        ''' <param name="p_Laenge_mm">Modullänge in mm.</param>
        ''' <param name="p_Breite_mm">Modulbreite in mm.</param>
        ''' <param name="p_ZeitschrittEinheit_Minuten">Dauer eines gezählten Zeitschritts in Minuten.</param>
        Public Function getPerformanceRatio(p_Ertrag_Wh As Decimal, ByRef p_Haeufigkeiten As Integer(), p_AnzahlModule As Integer,
                                            p_Wirkungsgrad_STC_absolut As Decimal, p_Laenge_mm As Decimal, p_Breite_mm As Decimal,
                                            p_ZeitschrittEinheit_Minuten As Decimal) As Decimal
            If p_Haeufigkeiten Is Nothing Then Return 0
            Dim einstrahlung_WhProQm As Decimal = 0
            For g As Integer = 0 To p_Haeufigkeiten.Length - 1
                einstrahlung_WhProQm += CDec(g) * p_Haeufigkeiten(g) * p_ZeitschrittEinheit_Minuten / 60D
            Next
            Dim flaeche_qm As Decimal = p_AnzahlModule * p_Laenge_mm * p_Breite_mm / 1000000D
            Dim referenz_Wh As Decimal = einstrahlung_WhProQm * flaeche_qm * p_Wirkungsgrad_STC_absolut
            If referenz_Wh <= 0 Then Return 0
            Return p_Ertrag_Wh / referenz_Wh
        End Function

    End Module

End Namespace
