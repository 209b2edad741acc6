' Shared helpers read DC limits and terminal counts from an IWechselrichter, either for one MPP
' tracker picked by index or for the whole inverter. Out-of-range indexes and a missing or empty
' tracker list give 0, except in the terminal-count functions, where a missing list gives 1. Where
' a tracker value is missing, zero or cannot be read, the inverter's nominal values are used
' instead.
#Region "Imports"

Imports Galnelio

#End Region

Namespace Controller

	Public Class WechselrichterController

		Public Shared Function getPdcMax_W(ByVal p_IndexMPPTracker As Int32, ByVal p_Wechselrichter As Galnelio.Interface.Elektrik.IWechselrichter) As Double
			If (p_Wechselrichter.ListMPPTracker Is Nothing) Then Return 0.0
			If (p_Wechselrichter.ListMPPTracker.Count <= 0) Then Return 0.0
			' With exactly one tracker, the inverter's nominal DC power is returned before the
			' index is checked, so index 3 still yields PdcNenn_W.
			If (p_Wechselrichter.ListMPPTracker.Count = 1) Then Return CDbl(p_Wechselrichter.PdcNenn_W)
			If (p_IndexMPPTracker < 0) Then Return 0.0
			If (p_IndexMPPTracker >= p_Wechselrichter.ListMPPTracker.Count) Then Return 0.0

			Return CDbl(p_Wechselrichter.ListMPPTracker.Item(p_IndexMPPTracker).PdcMax_W)
		End Function 'getPdcMax_W

		''' <summary>
		''' The whole inverter's limit is its nominal DC power; the tracker values are not summed.
		''' </summary>
		Public Shared Function getPdcMax_W(ByVal p_Wechselrichter As Galnelio.Interface.Elektrik.IWechselrichter) As Double
			Return CDbl(p_Wechselrichter.PdcNenn_W)
		End Function 'getPdcMax_W

		''' <summary>
		''' Maximaler Eingangstrom des Wechselrichters in Ampere
		''' </summary>
		''' <returns>double</returns>
		Public Shared Function getIdcMax_A(ByVal p_IndexMPPTracker As Int32, ByVal p_Wechselrichter As Galnelio.Interface.Elektrik.IWechselrichter) As Double
			If (p_Wechselrichter.ListMPPTracker Is Nothing) Then Return 0.0
			If (p_Wechselrichter.ListMPPTracker.Count <= 0) Then Return 0.0
			If (p_Wechselrichter.ListMPPTracker.Count = 1) Then
				' A single tracker's own limit is used only when index 0 is asked for and the
				' inverter has no nominal current; with any other index and IdcNenn_A = 0, the
				' result is 0.
				If (p_IndexMPPTracker = 0 AndAlso p_Wechselrichter.IdcNenn_A = 0) Then Return CDbl(p_Wechselrichter.ListMPPTracker.Item(p_IndexMPPTracker).IdcMax_A)
				Return CDbl(p_Wechselrichter.IdcNenn_A)
			End If
			If (p_IndexMPPTracker < 0) Then Return 0.0
			If (p_IndexMPPTracker >= p_Wechselrichter.ListMPPTracker.Count) Then Return 0.0

			Return CDbl(p_Wechselrichter.ListMPPTracker.Item(p_IndexMPPTracker).IdcMax_A)
		End Function 'getIdcMax_A

		''' <summary>
		''' Maximaler Eingangstrom des Wechselrichters in Ampere
		''' </summary>
		''' <returns>double</returns>
		Public Shared Function getIdcMax_A(ByVal p_Wechselrichter As Galnelio.Interface.Elektrik.IWechselrichter) As Double
			' Any exception from the inverter's own maximum is swallowed, and a value of 0 or less
			' also falls through, so both cases end at IdcNenn_A.
			Try
				If (p_Wechselrichter.getIdcMax_A() > 0) Then Return CDbl(p_Wechselrichter.getIdcMax_A())
			Catch ex As Exception
			End Try
			Return CDbl(p_Wechselrichter.IdcNenn_A)
		End Function 'getIdcMax_A

		''' <summary>
		''' Maximaler Eingangstrom des Wechselrichters in Ampere
		''' </summary>
		''' <returns>double</returns>
		Public Shared Function getIscMax_A(ByVal p_IndexMPPTracker As Int32, ByVal p_Wechselrichter As Galnelio.Interface.Elektrik.IWechselrichter) As Double
			Try
				' If reading the tracker throws or its short-circuit limit is not positive, the
				' inverter's nominal current is returned.
				If (p_Wechselrichter.ListMPPTracker(p_IndexMPPTracker).IscMax_A > 0) Then Return CDbl(p_Wechselrichter.ListMPPTracker(p_IndexMPPTracker).IscMax_A)
			Catch ex As Exception
			End Try
			Return CDbl(p_Wechselrichter.IdcNenn_A)
		End Function 'getIscMax_A

		Public Shared Function getAnzahlAnschlussklemmen(ByVal p_IndexMPPTracker As Int32, ByVal p_Wechselrichter As Galnelio.Interface.Elektrik.IWechselrichter) As Int32
			If (p_Wechselrichter.ListMPPTracker Is Nothing) Then Return 1
			' A negative or too-large index gives 0 terminals.
			If (p_IndexMPPTracker < 0) Then Return 0
			If (p_IndexMPPTracker >= p_Wechselrichter.ListMPPTracker.Count) Then Return 0

			Return CInt(p_Wechselrichter.ListMPPTracker.Item(p_IndexMPPTracker).AnzahlAnschlussklemmen)
		End Function 'getAnzahlAnschlussklemmen


		Public Shared Function getAnzahlAnschlussklemmen(ByRef p_Wechselrichter As Galnelio.Interface.Elektrik.IWechselrichter) As Int32
			If (p_Wechselrichter.ListMPPTracker Is Nothing) Then Return 1
			' A positive sum from the inverter is taken as it is; otherwise the terminals of the
			' trackers are added up.
			If (p_Wechselrichter.getAnzahlAnschlussklemmen > 0) Then Return CInt(p_Wechselrichter.getAnzahlAnschlussklemmen)

			' An empty tracker list leaves the sum at 0.
			Dim ret As Int32 = 0
			For Each MPPTracker As Galnelio.Interface.Elektrik.IMPPTracker In p_Wechselrichter.ListMPPTracker
				ret += CInt(MPPTracker.AnzahlAnschlussklemmen)
			Next
			Return ret
		End Function 'getAnzahlAnschlussklemmen

	End Class 'WechselrichterController

End Namespace 'Galnelio.Auslegung.Controller
