' Aggregates figures of the individual wirings (Verschaltung) held in m_listVerschaltungen into
' totals for the whole combination. m_listVerschaltungenWieOft is read with the same index, so it
' must have at least as many entries as the wiring list. Module counts and generator area are
' weighted by that multiplicity. PV power, AC powers and yield add each entry once. Most totals
' are cached in fields and rebuilt only when p_Neuberechnen is True or the cached value is <= 0,
' so a true total of zero is recomputed on every call.
Imports Galnelio.Auslegung.Strangverschaltung
Imports Galnelio.Interface.Strangverschaltung.Kombination

Namespace Kombination
	Partial Public Class Data
		Implements IData

#Region "private member"

#End Region

		''' <summary>
		''' Each wiring's module count on internal wiring p_Index is multiplied by how often that
		''' wiring occurs, for example 12 modules occurring 3 times adds 36.
		''' </summary>
		Public Function getAnzahlPVModuleAnInternerVerschaltung(ByVal p_Index As Integer) As Integer

			If m_listVerschaltungen Is Nothing Then
				Return 0
			End If

			Dim result As Integer = 0

			For i As Integer = 0 To m_listVerschaltungen.Count - 1
				result += m_listVerschaltungen(i).getAnzahlModuleAufInternerVerschaltungen(p_Index) * m_listVerschaltungenWieOft(i)
			Next

			Return result

		End Function

		Public Function getMaxAnzahlInternerVerschaltungenInVerschaltungen() As Integer

			' Starting at Integer.MinValue means an existing but empty list returns
			' Integer.MinValue, while only a Nothing list returns 0.
			Dim result As Integer = Integer.MinValue

			If m_listVerschaltungen Is Nothing Then
				Return 0
			End If

			For i As Integer = 0 To m_listVerschaltungen.Count - 1
				If result < m_listVerschaltungen(i).getAnzahlUnterschiedlicherInternerVerschaltungen() Then
					result = m_listVerschaltungen(i).getAnzahlUnterschiedlicherInternerVerschaltungen()
				End If
			Next

			Return result

		End Function

		Public Function getMaxStrangdifferenzInVerschaltungen() As Integer

			' As above, an empty list yields Integer.MinValue. CInt rounds each per-string module
			' difference to the nearest integer, with halves going to the even value.
			Dim result As Integer = Integer.MinValue

			If m_listVerschaltungen Is Nothing Then
				Return 0
			End If

			For i As Integer = 0 To m_listVerschaltungen.Count - 1
				If result < CInt(m_listVerschaltungen(i).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang()) Then
					result = CInt(m_listVerschaltungen(i).ArrAnschlussklemmen.getDifferenzAnzahlModuleProStrang())
				End If
			Next

			Return result

		End Function

		''' <summary>
		''' Gibt die Fläche der gesamten Generatoren, die in dieser Kombination enthalten sind zurück.
		''' </summary>
		''' <returns>Gesamtfläche in qm</returns>
		Public Function getGeneratorFlaeche_qm(Optional p_Neuberechnen As Boolean = False) As Double Implements IData.getGeneratorFlaeche_qm

			If Me.m_listVerschaltungen Is Nothing Then
				Return 0.0
			End If

			' Area is weighted by multiplicity, for example 50 qm occurring twice contributes 100
			' qm. The result is written to the cache field on every rebuild.
			If p_Neuberechnen = True Or m_Generatorflache <= 0.0 Then

				Dim result As Double = 0.0

				If Me.m_listVerschaltungen IsNot Nothing Then
					For i As Integer = 0 To Me.m_listVerschaltungen.Count - 1
						result += (Me.m_listVerschaltungen(i).getGeneratorFlaeche_qm() * m_listVerschaltungenWieOft(i))
					Next
				End If

				m_Generatorflache = result

				Return result

			End If

			Return m_Generatorflache

		End Function

		Public Function getGesamtPVLeistung_W(Optional p_Neuberechnen As Boolean = False) As Double

			If Me.m_listVerschaltungen Is Nothing Then
				Return 0.0
			End If

			' Each wiring is added once, without multiplicity, and is asked for its own cached
			' value (False), so a rebuild here does not force the wirings to recompute.
			If p_Neuberechnen = True Or m_GesamtPVLeistung_W <= 0.0 Then

				Dim result As Double

				For Each feld In Me.m_listVerschaltungen

					result += feld.getGesamtPVLeistung_W(False)

				Next

				m_GesamtPVLeistung_W = result

				Return result

			End If

			Return m_GesamtPVLeistung_W

		End Function

		''' <summary>
		''' Adds the nominal AC power of the one inverter per entry, in VA, as watts. Entries are
		''' not weighted by multiplicity.
		''' </summary>
		Public Function getGesamtACNennLeistung_W(Optional p_Neuberechnen As Boolean = False) As Double

			If Me.m_listVerschaltungen Is Nothing Then
				Return 0.0
			End If

			If p_Neuberechnen = True Or m_GesamtACNennLeistung_W <= 0.0 Then

				Dim result As Double

				For Each feld As Verschaltung In Me.m_listVerschaltungen

					result += feld.Wechselrichter.PacNenn_VA

				Next

				m_GesamtACNennLeistung_W = result

				Return result

			End If

			Return m_GesamtACNennLeistung_W

		End Function

		Public Function getGesamtACMaxLeistung_W(Optional p_Neuberechnen As Boolean = False) As Double

			If Me.m_listVerschaltungen Is Nothing Then
				Return 0.0
			End If

			' Same as the nominal total, but it uses each inverter's maximum AC power.
			If p_Neuberechnen = True Or m_GesamtACMaxLeistung_W <= 0.0 Then

				Dim result As Double

				For Each feld As Verschaltung In Me.m_listVerschaltungen

					result += feld.Wechselrichter.PacMax_VA

				Next

				m_GesamtACMaxLeistung_W = result

				Return result

			End If

			Return m_GesamtACMaxLeistung_W

		End Function

		Public Function getLeistungsverhaeltnis_prozent(p_IstStrangWechsleichterBeachten As Boolean, Optional p_Neuberechnen As Boolean = False, Optional ByVal p_VerschiebungsFaktor As Double = 1.0) As Double Implements IData.getLeistungsverhaeltnis_prozent

			Dim result As Double

			' The arguments only take effect on a rebuild: a positive cached ratio is returned
			' unchanged for any other factor or flag, and even when the list is Nothing.
			If p_Neuberechnen = True Or m_Leistungsverhaeltnis_prozent <= 0.0 Then

				If Me.m_listVerschaltungen Is Nothing Then
					Return 0.0
				End If

				result = 0.0

				For Each feld In Me.m_listVerschaltungen
					result += feld.getACBezugsleistungFuerLV(p_VerschiebungsFaktor, p_IstStrangWechsleichterBeachten)
				Next

				' Rebuilding here also rebuilds the PV total, because p_Neuberechnen is passed on.
				' The ratio is total PV power over the summed AC reference power of the wirings:
				' 10000 W over 8000 W gives 125. A sum of zero gives Infinity or NaN, and neither is <= 0,
				' so that value stays cached.
				m_Leistungsverhaeltnis_prozent = (Me.getGesamtPVLeistung_W(p_Neuberechnen) / result) * 100.0

			End If

			Return m_Leistungsverhaeltnis_prozent

		End Function

		Public Function getLeistungsverhaeltnisDynamisch_prozent(p_IstStrangWechsleichterBeachten As Boolean, Optional p_Neuberechnen As Boolean = False, Optional ByVal p_VerschiebungsFaktor As Double = 1.0) As Double Implements IData.getLeistungsverhaeltnisDynamisch_prozent

			Dim result As Double

			' As with the static ratio, a positive cached value ignores new arguments.
			If p_Neuberechnen = True Or m_LeistungsverhaeltnisDynamisch_prozent <= 0.0 Then

				If Me.m_listVerschaltungen Is Nothing Then
					Return 0.0
				End If

				Dim max As Double = 0.0
				result = 0.0

				' The per-wiring ratios receive p_Neuberechnen, so a rebuild cascades into every
				' wiring. The stored result is the summed AC reference power divided by the summed
				' ratios, times 100.
				For Each feld In Me.m_listVerschaltungen
					max += feld.getLeistungsverhaeltnis_prozent(p_IstStrangWechsleichterBeachten, p_Neuberechnen, p_VerschiebungsFaktor)
					result += feld.getACBezugsleistungFuerLV(p_VerschiebungsFaktor, p_IstStrangWechsleichterBeachten)
				Next

				' The sum of the getP_max_W values is divided by the summed
				' per-wiring ratios.
				m_LeistungsverhaeltnisDynamisch_prozent = (result / max) * 100.0

			End If

			Return m_LeistungsverhaeltnisDynamisch_prozent

		End Function

		''' <summary>
		''' The text is built once and cached in m_Information, so a later call with another
		''' p_VerschiebungsFaktor returns the old text. Null entries are skipped, and the first
		''' multiplicity is appended directly after the module-count text without a line break.
		''' </summary>
		Private Function getInformation(ByVal p_VerschiebungsFaktor As Double) As String

			If String.IsNullOrEmpty(m_Information) = True Then

				m_Information = ""

				m_Information &= " - Gesamt Anzahl PV Module: " & Me.getAnzahlPVModule(False).ToString("0")

				If m_listVerschaltungen Is Nothing Then
					Return m_Information
				End If

				For i As Integer = 0 To m_listVerschaltungen.Count - 1

					If m_listVerschaltungen(i) Is Nothing Then
						Continue For
					End If

					m_Information &= m_listVerschaltungenWieOft(i).ToString & " mal"

					m_Information &= m_listVerschaltungen(i).ToString(True, p_VerschiebungsFaktor)

					m_Information &= vbCrLf

				Next

			End If

			Return m_Information

		End Function

		Public Function getGesamtErtrag_kWh(Optional p_Neuberechnen As Boolean = False) As Double Implements IData.getGesamtErtrag_kWh

			If Me.m_listVerschaltungen Is Nothing Then
				Return 0.0
			End If

			' Adds each wiring's yield once, without multiplicity.
			If p_Neuberechnen = True Or m_GesamtErtrag_kWh <= 0.0 Then

				Dim result As Double = 0.0

				For Each feld In Me.m_listVerschaltungen

					result += feld.EnergieErtrag_kWh

				Next

				m_GesamtErtrag_kWh = result

				Return result

			End If

			Return m_GesamtErtrag_kWh

		End Function

		''' <summary>
		''' Averages the wirings' performance ratios, weighted by PV power. For example, 80 % on
		''' 4000 W and 90 % on 6000 W gives 3200 + 5400 = 8600, and 8600 / 10000 returns 0.86 as a
		''' fraction. A PV total of zero gives NaN or Infinity.
		''' </summary>
		Public Function getPerformanceRatio_Prozent() As Double Implements IData.getPerformanceRatio_Prozent

			Dim result As Double = 0.0

			For Each feld In getVerschaltungen(False)

				result += ((feld.PerformanceRatio_prozent / 100) * feld.getGesamtPVLeistung_W(False))

			Next

			Return result / Me.getGesamtPVLeistung_W(False)

		End Function

	End Class
End Namespace
