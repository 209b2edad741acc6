Namespace Ertragsberechnung.[Interface].Zeitschritte

    ''' <summary>
    ''' Ergebnis einer Ertragsberechnung über Zeitschritte oder Einstrahlungsklassen.
    ''' </summary>
    Public Interface IErtragRueckgabe
        ''' <summary>Gesamtertrag des Wechselrichters in kWh.</summary>
        Property Ertrag_kWh As Double
        ''' <summary>Ein Ergebnis je String/MPP-Tracker, Index wie in der Verschaltung.</summary>
        ReadOnly Property MppTErgebnis As List(Of Global.Galnelio.Ertragsberechnung.Zeitschritte.MppTErgebnis)
    End Interface

End Namespace

Namespace Ertragsberechnung.Zeitschritte.Data

    ''' <summary>
    ''' Ein Stützpunkt einer Wertetabelle (z. B. der Lambert-W-Tabelle: X = Argument, Y = W(X)).
    ''' </summary>
    Public Class Punkt
        Public Property X As Double
        Public Property Y As Double

        Public Sub New()
        End Sub

        Public Sub New(p_X As Double, p_Y As Double)
            X = p_X
            Y = p_Y
        End Sub
    End Class

End Namespace

Namespace Global.Galnelio.Ertragsberechnung.Zeitschritte

    ''' <summary>
    ''' Rückgabe der Ertragsberechnung: Gesamtertrag und die Ergebnisse je String.
    ''' </summary>
    Public Class Rueckgabe
        Implements Global.Galnelio.Berechnung.Elektrik.Ertragsberechnung.[Interface].Zeitschritte.IErtragRueckgabe

        Private ReadOnly m_MppTErgebnis As New List(Of MppTErgebnis)

        Public Property Ertrag_kWh As Double Implements Global.Galnelio.Berechnung.Elektrik.Ertragsberechnung.[Interface].Zeitschritte.IErtragRueckgabe.Ertrag_kWh

        Public ReadOnly Property MppTErgebnis As List(Of MppTErgebnis) Implements Global.Galnelio.Berechnung.Elektrik.Ertragsberechnung.[Interface].Zeitschritte.IErtragRueckgabe.MppTErgebnis
            Get
                Return m_MppTErgebnis
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Werte eines Strings/MPP-Trackers je Zeitschritt und sein Ertrag in kWh.
    ''' </summary>
    Public Class MppTErgebnis
        Public Umpp_V As Double()
        Public Impp_A As Double()
        Public Pmpp_W As Double()
        Public Property Ertrag_kWh As Double

        ''' <param name="p_AnzahlZeitschritte">Anzahl der Zeitschritte bzw. Einstrahlungsklassen.</param>
        Public Sub New(p_AnzahlZeitschritte As Integer)
            ReDim Umpp_V(p_AnzahlZeitschritte - 1)
            ReDim Impp_A(p_AnzahlZeitschritte - 1)
            ReDim Pmpp_W(p_AnzahlZeitschritte - 1)
        End Sub
    End Class

End Namespace
