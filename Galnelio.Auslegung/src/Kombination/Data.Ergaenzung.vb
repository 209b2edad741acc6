Namespace Kombination

    Partial Public Class Data

        ''' <summary>
        ''' Setzt alle Ergebniswerte der Kombination auf ihren Anfangswert zurück.
        ''' </summary>
        Public Sub ResetData()
            m_Information = String.Empty
            m_Leistungsverhaeltnis_prozent = 0
            m_GesamtPVLeistung_W = -1
            ' The -1 here fails the "> 0" cache checks in getAnzahlPVModule,
            ' getAnzahlWechselrichterTypen, getAnzahlModulverteiler and getPhasenschieflast_W, so
            ' each of those recalculates on its next call instead of returning a stale count.
            m_AnzahlModule = -1
            m_AnzahlWechselrichterTypen = -1
            m_AnzahlModulverteiler = -1
            m_Phasenschieflast_W = -1
            m_GesamtErtrag_kWh = -1
            m_StromGestehungskosten = -1
            m_ManuellBearbeitet = False
            m_PVSpeicher = Nothing
            m_EigenverbrauchsQuote_Absolut = -1
            m_AutakieGrad_Absolut = -1
            m_DirektVerbrauch_kWh = -1
            m_BezogenNetz_kWh = -1
            m_EingespeistNetz_kWh = -1
            m_GesamtZyklen = -1
            m_TeilZyklen = -1
            m_DirektVerbrauchOhnePVSpeicher_kWh = -1
            m_BezogenNetzOhnePVSpeicher_kWh = -1
            m_EingespeisstNetzOhnePVSpeicher_kWh = -1
            m_EigenverbrauchsQuoteOhnePVSpeicher_Absolut = -1
            m_AutakieGradOhnePVSpeicher_Absolut = -1
            m_SpeicherVerluste_kWh = -1
            m_ModulVariationDurchgefuert = False
            m_Generatorflache = -1
            m_GesamtACNennLeistung_W = -1
            m_GesamtACMaxLeistung_W = -1
            m_LeistungsverhaeltnisDynamisch_prozent = -1
        End Sub

        ''' <summary>
        ''' Nummer der Kombination in ihrer Liste und ihr Name (Nummer und Wechselrichter) in der Information.
        ''' </summary>
        Friend Sub SetzeNummerUndName(ByVal p_Nummer As Integer)
            ' This replaces the text that ResetData emptied; number 3 gives "3: " followed by the
            ' inverter names of this combination.
            m_Information = p_Nummer.ToString() & ": " & Me.getWechselrichterbezeichnungen()
        End Sub

        ''' <summary>
        ''' Rundet auf p_Stellen Nachkommastellen ab.
        ''' </summary>
        Private Shared Function RoundDown(ByVal p_Wert As Double, ByVal p_Stellen As Integer) As Double
            ' Math.Floor rounds toward negative infinity, so at 2 places 1.239 gives 1.23 but
            ' -1.234 gives -1.24.
            Dim l_Faktor As Double = Math.Pow(10, p_Stellen)
            Return Math.Floor(p_Wert * l_Faktor) / l_Faktor
        End Function

        ''' <summary>
        ''' Text der Kombination: je Verschaltung ihre Anzahl und ihr Text (mit Wechselrichtertyp), eine Zeile pro Verschaltung.
        ''' </summary>
        Private Function ToStringIntern(ByVal p_VerschiebungsFaktor As Double) As String
            Dim l_Text As New System.Text.StringBuilder
            ' A Nothing list gives an empty string, and Nothing entries are skipped without
            ' writing a line.
            If m_listVerschaltungen Is Nothing Then Return String.Empty
            For i As Integer = 0 To m_listVerschaltungen.Count - 1
                If m_listVerschaltungen(i) Is Nothing Then Continue For
                ' The count prefix needs an entry at the same index in m_listVerschaltungenWieOft;
                ' with WieOft(0) = 2 the first line starts "2 x ", and a wiring past the end of
                ' that list gets no prefix.
                If m_listVerschaltungenWieOft IsNot Nothing AndAlso i < m_listVerschaltungenWieOft.Count Then
                    l_Text.Append(m_listVerschaltungenWieOft(i).ToString).Append(" x ")
                End If
                ' AppendLine ends every wiring's text with a line break, the last one included, so
                ' a non-empty result ends in a newline.
                l_Text.AppendLine(m_listVerschaltungen(i).ToString(True, p_VerschiebungsFaktor))
            Next
            Return l_Text.ToString
        End Function

    End Class

End Namespace
