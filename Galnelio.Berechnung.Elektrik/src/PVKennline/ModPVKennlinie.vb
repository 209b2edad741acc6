Imports System.Drawing
Imports Galnelio.Berechnung.Elektrik.Simulation

Namespace Global.Galnelio.PVKennline

    ''' <summary>Datenblattwerte eines Moduls für die Kennlinie (STC).</summary>
    Public Class PVModulDaten
        Public m_Breite_m As Double
        Public m_Laenge_m As Double
        Public m_Impp_A As Double
        Public m_Isc_A As Double
        Public m_Umpp_V As Double
        Public m_Uoc_V As Double
        Public m_TK_Impp_AproK As Double
        Public m_TK_Umpp_VproK As Double
        Public m_Celltechnology As Celltechnology
        Public m_ZellenInReihe As Integer
    End Class

    ''' <summary>Vorgabe der Stromstufen: Anzahl und größter Strom.</summary>
    Public Class I_Steps_Uebergabe
        Public m_StufenAnzahl As Integer
        Public m_I_max As Double
    End Class

    ''' <summary>
    ''' Formparameter der Kennlinie I = Isc·(1 - C1·(exp(U/(C2·Uoc)) - 1)), die durch
    ''' (0, Isc), (Umpp, Impp) und (Uoc, 0) geht.
    ''' </summary>
    Public Class EickerParameter
        Public m_C1 As Double
        Public m_C2 As Double
    End Class

    ''' <summary>
    ''' Strom-Spannungs-Kennlinie eines PV-Moduls bei Einstrahlung und Modultemperatur.
    ''' </summary>
    Public Module ModPVKennlinie

        Private Const c_q As Double = 1.602E-19
        Private Const c_k As Double = 1.381E-23

        ''' <summary>
        ''' Stromstufen von m_I_max absteigend bis 0 (m_StufenAnzahl + 1 Werte), so dass die Punkte
        ''' der Kennlinie nach steigender Spannung geordnet sind.
        ''' </summary>
        Public Function get_I_Steps(p_Uebergabe As I_Steps_Uebergabe) As List(Of Double)
            Dim stufen As New List(Of Double)
            If p_Uebergabe Is Nothing OrElse p_Uebergabe.m_StufenAnzahl <= 0 Then Return stufen
            For i As Integer = 0 To p_Uebergabe.m_StufenAnzahl
                stufen.Add(p_Uebergabe.m_I_max * (p_Uebergabe.m_StufenAnzahl - i) / p_Uebergabe.m_StufenAnzahl)
            Next
            Return stufen
        End Function

        ''' <summary>
        ''' Formparameter aus den STC-Werten: C2 = (Umpp/Uoc - 1) / ln(1 - Impp/Isc),
        ''' C1 = (1 - Impp/Isc)·exp(-Umpp/(C2·Uoc)).
        ''' </summary>
        Public Function getEickerParameter(p_Daten As PVModulDaten) As EickerParameter
            Return getEickerParameter(p_Daten.m_Uoc_V, p_Daten.m_Isc_A, p_Daten.m_Umpp_V, p_Daten.m_Impp_A)
        End Function

        Private Function getEickerParameter(p_Uoc_V As Double, p_Isc_A As Double, p_Umpp_V As Double, p_Impp_A As Double) As EickerParameter
            Dim parameter As New EickerParameter
            If p_Uoc_V <= 0 OrElse p_Isc_A <= 0 OrElse p_Impp_A <= 0 OrElse p_Impp_A >= p_Isc_A OrElse p_Umpp_V <= 0 OrElse p_Umpp_V >= p_Uoc_V Then
                ' Ohne brauchbaren MPP: Form eines typischen kristallinen Moduls.
                parameter.m_C2 = 0.06
                parameter.m_C1 = Math.Exp(-1 / parameter.m_C2)
                Return parameter
            End If
            parameter.m_C2 = (p_Umpp_V / p_Uoc_V - 1) / Math.Log(1 - p_Impp_A / p_Isc_A)
            parameter.m_C1 = (1 - p_Impp_A / p_Isc_A) * Math.Exp(-p_Umpp_V / (parameter.m_C2 * p_Uoc_V))
            Return parameter
        End Function

        ''' <summary>
        ''' Punkte (X = Spannung in V, Y = Strom in A) der Kennlinie zu den Stromstufen bei
        ''' Einstrahlung und Modultemperatur. Ströme werden linear mit der Einstrahlung und mit
        ''' TK_Impp (relativ auch für Isc) verschoben, Spannungen mit TK_Umpp (relativ auch für Uoc)
        ''' und logarithmisch mit der Einstrahlung (Diodenfaktor der Zelltechnologie).
        ''' Ströme ab dem Kurzschlussstrom liefern 0 V.
        ''' </summary>
        Public Function get_U_Von_I(p_I_Steps As List(Of Double), p_Einstrahlung_WproQm As Double, p_Temperatur_C As Double,
                                    p_Parameter As EickerParameter, p_Daten As PVModulDaten) As List(Of PointF)
            Dim punkte As New List(Of PointF)
            If p_I_Steps Is Nothing OrElse p_Daten Is Nothing OrElse p_Einstrahlung_WproQm <= 0 Then Return punkte

            Dim dT As Double = p_Temperatur_C - 25
            Dim g As Double = p_Einstrahlung_WproQm / 1000
            Dim ns As Integer = If(p_Daten.m_ZellenInReihe > 0, p_Daten.m_ZellenInReihe, Math.Max(1, CInt(Math.Ceiling(p_Daten.m_Uoc_V / 0.6))))
            Dim n As Double = Global.Galnelio.Berechnung.Elektrik.PVModul.getTypischerDiodenfaktor(p_Daten.m_Celltechnology)
            Dim uLog As Double = n * ns * c_k * (p_Temperatur_C + 273.15) / c_q * Math.Log(g)

            Dim tkRelU As Double = If(p_Daten.m_Umpp_V > 0, p_Daten.m_TK_Umpp_VproK / p_Daten.m_Umpp_V, 0)
            Dim tkRelI As Double = If(p_Daten.m_Impp_A > 0, p_Daten.m_TK_Impp_AproK / p_Daten.m_Impp_A, 0)
            Dim isc As Double = p_Daten.m_Isc_A * (1 + tkRelI * dT) * g
            Dim uoc As Double = Math.Max(0, p_Daten.m_Uoc_V * (1 + tkRelU * dT) + uLog)

            Dim parameter As EickerParameter = If(p_Parameter, getEickerParameter(p_Daten))
            For Each strom As Double In p_I_Steps
                Dim spannung As Double = 0
                If isc > 0 AndAlso strom < isc Then
                    spannung = parameter.m_C2 * uoc * Math.Log(1 + (1 - strom / isc) / parameter.m_C1)
                    spannung = Math.Max(0, Math.Min(uoc, spannung))
                End If
                punkte.Add(New PointF(CSng(spannung), CSng(strom)))
            Next
            Return punkte
        End Function

    End Module

End Namespace
