Namespace Wechselrichter

    ''' <summary>
    ''' Wirkungsgrad eines Wechselrichters aus seinen Kurven oder, ohne Kurven, aus Maximal- und
    ''' Euro-Wirkungsgrad.
    ''' </summary>
    Public Module ModWechselrichter

        ' Gewichte des europäischen Wirkungsgrads: Auslastung (absolut) und Gewicht.
        Private ReadOnly c_EuroLast As Double() = {0.05, 0.1, 0.2, 0.3, 0.5, 1.0}
        Private ReadOnly c_EuroGewicht As Double() = {0.03, 0.06, 0.13, 0.1, 0.48, 0.2}

        ''' <summary>
        ''' Wirkungsgrad in Prozent.
        ''' </summary>
        ''' <param name="p_Auslastung_prozent">AC-Leistung in Prozent der AC-Nennleistung.</param>
        ''' <param name="p_Eingangsspannung_V">Eingangsspannung; wählt bzw. interpoliert zwischen den Kurven.</param>
        ''' <param name="p_Kurven">Die Kurven; Nothing oder leer: Verlustmodell aus den beiden Wirkungsgraden.</param>
        ''' <param name="p_EtaEuro_absolut">Euro-Wirkungsgrad (0..1).</param>
        ''' <param name="p_EtaMax_absolut">Maximaler Wirkungsgrad (0..1).</param>
        Public Function getWirkungsgrad_prozent(p_Auslastung_prozent As Single,
                                                p_Eingangsspannung_V As Double,
                                                p_Kurven As Global.Galnelio.Data.WechselrichterKurvenListe,
                                                p_EtaEuro_absolut As Double,
                                                p_EtaMax_absolut As Double) As Double
            If p_Auslastung_prozent <= 0 Then Return 0

            If p_Kurven IsNot Nothing AndAlso p_Kurven.Count > 0 Then
                If p_Kurven.Count = 1 OrElse p_Eingangsspannung_V <= p_Kurven(0).UEingang_V Then
                    Return p_Kurven(0).getWirkungsgrad_prozent(p_Auslastung_prozent)
                End If
                For i As Integer = 1 To p_Kurven.Count - 1
                    If p_Eingangsspannung_V <= p_Kurven(i).UEingang_V Then
                        Dim u0 = p_Kurven(i - 1).UEingang_V, u1 = p_Kurven(i).UEingang_V
                        Dim eta0 = p_Kurven(i - 1).getWirkungsgrad_prozent(p_Auslastung_prozent)
                        Dim eta1 = p_Kurven(i).getWirkungsgrad_prozent(p_Auslastung_prozent)
                        If u1 = u0 Then Return eta1
                        Return eta0 + (eta1 - eta0) * (p_Eingangsspannung_V - u0) / (u1 - u0)
                    End If
                Next
                Return p_Kurven(p_Kurven.Count - 1).getWirkungsgrad_prozent(p_Auslastung_prozent)
            End If

            Return getWirkungsgradVerlustmodell_absolut(p_Auslastung_prozent / 100, p_EtaEuro_absolut, p_EtaMax_absolut) * 100
        End Function

        ''' <summary>
        ''' Verlustmodell P_Verlust = p0 + p2·x² (Eigenverbrauch und ohmsche Verluste, bezogen auf die
        ''' Nennleistung): eta(x) = x / (x + p0 + p2·x²). Der Höchstwert 1/(1 + 2·sqrt(p0·p2)) ist
        ''' EtaMax; die Lage des Maximums wird so gewählt, dass der gewichtete Euro-Wirkungsgrad
        ''' dem angegebenen am nächsten kommt.
        ''' </summary>
        Friend Function getWirkungsgradVerlustmodell_absolut(p_Auslastung_absolut As Double, p_EtaEuro_absolut As Double, p_EtaMax_absolut As Double) As Double
            If p_Auslastung_absolut <= 0 Then Return 0
            If p_EtaMax_absolut <= 0 OrElse p_EtaMax_absolut >= 1 Then Return Math.Max(0, Math.Min(1, p_EtaMax_absolut))

            Dim s As Double = (1 / p_EtaMax_absolut - 1) / 2
            Dim besteLage As Double = 0.4
            If p_EtaEuro_absolut > 0 AndAlso p_EtaEuro_absolut < p_EtaMax_absolut Then
                Dim besteAbweichung As Double = Double.MaxValue
                For schritt As Integer = 1 To 200
                    Dim lage As Double = schritt * 0.01
                    Dim abweichung As Double = Math.Abs(EuroWirkungsgrad(s * lage, s / lage) - p_EtaEuro_absolut)
                    If abweichung < besteAbweichung Then
                        besteAbweichung = abweichung
                        besteLage = lage
                    End If
                Next
            End If
            Return Eta(p_Auslastung_absolut, s * besteLage, s / besteLage)
        End Function

        Private Function Eta(p_x As Double, p_p0 As Double, p_p2 As Double) As Double
            Return p_x / (p_x + p_p0 + p_p2 * p_x * p_x)
        End Function

        Private Function EuroWirkungsgrad(p_p0 As Double, p_p2 As Double) As Double
            Dim summe As Double = 0
            For i As Integer = 0 To c_EuroLast.Length - 1
                summe += c_EuroGewicht(i) * Eta(c_EuroLast(i), p_p0, p_p2)
            Next
            Return summe
        End Function

    End Module

End Namespace
