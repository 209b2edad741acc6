' Builds, copies and compares Verschaltung objects, which bundle the inverter, PV module, wiring
' stages, yield figures and status flags of one string layout. The full constructor first resets
' every field to its default and then takes over the arguments, storing copies of the component
' objects it is given. copy() feeds the object's own fields back through that constructor, so all
' duplication logic lives in one place. Equality, the operators and the hash all go through the
' shared Equals, which compares a chosen subset of fields plus the computed total losses.
Imports Galnelio.Helper.Log
Imports Galnelio.Berechnung

Partial Public Class Verschaltung
	Implements Xml.Serialization.IXmlSerializable
	Implements [Interface].Strangverschaltung.IVerschaltung

#Region "Functions"

#Region "New"
	''' <summary>
	''' Übergibt alle Strings mit dieser Verschaltung
	''' </summary>
	''' <param name="p_PVModul">PV-Modul</param>
	''' <param name="p_Wechselrichter">Wechselrichter</param>
	''' <param name="p_EnergieErtrag_kWh">Energieertrag [kWh] ohne Performance-Ratio umgerechnet aber ausgelegte Strings mit dieser Verschaltung</param>
	''' <param name="p_PerformanceRatio_prozent">Performance-Ratio mit Berücksichtigung der Temperatur und der Null bis max. Leistung</param>
	''' <param name="p_SolarLeistung">Leistung in Watt pro Stunde bei Peek (ausgelegte Verschaltung)</param>
	''' <param name="p_arrAnschlussklemmen">Anzahl der angeschlossennen Strings pro Wechselrichter Eingang</param>
	''' <param name="p_Verkabelung">Verkabelung mit Y-Steckern</param>
	''' <param name="p_ACVerkabelung">AC-Kabel nach WR</param>
	''' <param name="p_YSteckerStufe1">Y-Stecker Stufe 1</param>
	''' <param name="p_YSteckerStufe2">Y-Stecker Stufe 2</param>
	''' <param name="p_ModulverteilerStufe1">PV-Modulverteiler Stufe 1</param>
	''' <param name="p_ModulverteilerStufe2">PV-Modulverteiler Stufe 2</param>
	''' <param name="p_AdapterStufe">Adapter Stufe</param>
	''' <param name="p_DCFreischalterStufe">DC-Freischalter Stufe</param>
	''' <param name="p_Reduzierungskasten">Reduzierung des Kabels von der Anlage zum Wechselrichter</param>
	''' <param name="p_ModulverteilerBenoetigt">Ein Modulverteiler wird benötigt, da sonst nicht alle Strings an den Wechselrichter angeschlossen werden können</param>
	''' <param name="p_TechnischOK">Es werden alle Strings an den Wechselrichter angeschlossen und es wurden alle technischen Grenzen eingehalten</param>
	''' <param name="p_Strangkoppelleitung">Leitung zwischen zwei Strängen zwecks größere Kabelquerschitt Berechnung</param>
	''' <param name="p_Warnung">Warnug, die angezeigt wird.</param>
	''' <param name="p_CosPhi_Eingestellt">Vorgegebene Phase zwischen Stromverschiebung und Spannung im Wechselstromkreis</param>
	''' <param name="p_Kabelstrecke">Verkabelung zum Reduzierer</param>
	''' <param name="p_EnergieErtragSpezifisch_Gedaempft_kWhProkWp">p_EnergieErtrag_Gedaempft_kWh = (939,97x-84,4)/x x 0,8 * 100%,  wobei x für die Strang Verschaltung-kWp stehet.</param>
	''' <param name="p_EnergieErtrag_Gedaempft_kWh">p_EnergieErtragSpezifisch_Gedaempft_kWhProkWp * StrangVerschaltung.GesamtPVLeistung_kWp()</param>
	''' <param name="p_PerformanceRatio_Gedaempft_prozent">Faktor 1,081 x (Module String/ Installierte WP) – 0,0968
	''' (1,081x-0,0968)/x * 0,8 * 100% = %(ohne Grad in Meter Umrechnung)</param>
	''' <param name="p_EnergieErtragSpezifisch_kWhProkWp">Energieertrag einer spez. Verschaltung zum Modulbestand</param>
	''' <remarks></remarks>
	Sub New(ByVal p_PVModul As Galnelio.Interface.Elektrik.IPVModul,
			ByVal p_Wechselrichter As Galnelio.Interface.Elektrik.IWechselrichter,
			ByVal p_EnergieErtrag_kWh As Double,
			ByVal p_PerformanceRatio_prozent As Double,
			ByVal p_SolarLeistung As Double,
			ByVal p_arrAnschlussklemmen As Anschlussklemme.DataList,
			ByVal p_Verkabelung As Verkabelung.Data,
			ByVal p_ACVerkabelung As [Interface].Elektrik.IStrecke,
			ByVal p_YSteckerStufe1 As Stufe.YStecker,
			ByVal p_YSteckerStufe2 As Stufe.YStecker,
			ByVal p_ModulverteilerStufe1 As Stufe.Modulverteiler,
			ByVal p_ModulverteilerStufe2 As Stufe.Modulverteiler,
			ByVal p_AdapterStufe As Stufe.Adapter,
			ByVal p_DCFreischalterStufe As Stufe.Freischalter,
			ByVal p_Reduzierungskasten As Stufe.Reduzierer,
			ByVal p_ModulverteilerBenoetigt As Boolean,
			ByVal p_TechnischOK As Boolean,
			ByVal p_Strangkoppelleitung As Stufe.StrangkoppelleitungStufe,
			ByVal p_Warnung As Boolean,
			ByVal p_CosPhi_Eingestellt As Double,
			ByVal p_Kabelstrecke As Galnelio.Interface.Elektrik.IVerkabelungStrecke,
			ByVal p_EnergieErtragSpezifisch_Gedaempft_kWhProkWp As Double,
			ByVal p_EnergieErtrag_Gedaempft_kWh As Double,
			ByVal p_PerformanceRatio_Gedaempft_prozent As Double,
			ByVal p_EnergieErtragSpezifisch_kWhProkWp As Double,
			ByVal p_DCOptimierer As Galnelio.Auslegung.Stufe.DCOptimierer,
			ByVal p_LeistungsPeak_WproQm As Double,
			ByVal p_IsSymetrisch As Boolean,
			ByVal p_FehlerMaxStrom As Boolean,
			ByVal p_FehlerMppSpannungMax As Boolean,
			ByVal ArktikelnummerPvSpeicher As String)

		' Same default block as the parameterless constructor; any component argument passed as
		' Nothing below leaves its field at the value set here, and the three -1 fields are not
		' fed by any parameter.
		m_ArtikelnummerPvSpeicher = String.Empty
		m_arrAnschlussklemmen = Nothing
		m_Verkabelung = Nothing
		m_YSteckerStufe1 = Nothing
		m_YSteckerStufe2 = Nothing
		m_ModulverteilerStufe1 = Nothing
		m_DCOptimierer = Nothing
		m_ModulverteilerStufe2 = Nothing
		m_AdapterStufe = Nothing
		m_DCFreischalterStufe = Nothing
		m_Reduzierungskasten = Nothing
		m_Strangkoppelleitung = Nothing
		m_Warnung = False
		m_IsSymetrisch = True
		m_FehlerMppSpannungMax = False
		m_FehlerMaxStrom = False
		m_Leistungsverhaeltnis_Prozent = -1
		m_LeistungsverhaeltnisDynamisch_Prozent = -1
		m_GesamtPVLeistung_W = -1

		'--------------------------------------------------------------------------------------------------------------
		'Angabe der Eingabewerte
		m_PVModul = p_PVModul
		' Module and inverter are stored as the given references, unlike the stage objects below,
		' which are stored via their copy methods.
		m_Wechselrichter = p_Wechselrichter
		m_EnergieErtrag_kWh = p_EnergieErtrag_kWh
		m_PerformanceRatio_prozent = p_PerformanceRatio_prozent
		m_SolarLeistung = p_SolarLeistung
		' Each Nothing check is required because calling copy on Nothing would raise a
		' NullReferenceException; skipped fields stay Nothing from the reset above.
		If p_arrAnschlussklemmen IsNot Nothing Then
			m_arrAnschlussklemmen = CType(p_arrAnschlussklemmen.copy, Anschlussklemme.DataList)
		End If
		If p_Verkabelung IsNot Nothing Then
			m_Verkabelung = CType(p_Verkabelung.copy, Verkabelung.Data)
		End If
		If p_YSteckerStufe1 IsNot Nothing Then
			m_YSteckerStufe1 = CType(p_YSteckerStufe1.copy, Stufe.YStecker)
		End If
		If p_YSteckerStufe2 IsNot Nothing Then
			m_YSteckerStufe2 = CType(p_YSteckerStufe2.copy, Stufe.YStecker)
		End If
		If p_ModulverteilerStufe1 IsNot Nothing Then
			m_ModulverteilerStufe1 = CType(p_ModulverteilerStufe1.copy, Stufe.Modulverteiler)
		End If
		If p_ModulverteilerStufe2 IsNot Nothing Then
			m_ModulverteilerStufe2 = CType(p_ModulverteilerStufe2.copy, Stufe.Modulverteiler)
		End If
		If p_AdapterStufe IsNot Nothing Then
			m_AdapterStufe = CType(p_AdapterStufe.copy, Stufe.Adapter)
		End If
		If p_DCFreischalterStufe IsNot Nothing Then
			m_DCFreischalterStufe = CType(p_DCFreischalterStufe.copy, Stufe.Freischalter)
		End If
		If p_Reduzierungskasten IsNot Nothing Then
			m_Reduzierungskasten = CType(p_Reduzierungskasten.copy, Stufe.Reduzierer)
		End If

		' Plain value flags and numbers need no copy and are assigned directly.
		m_ModulverteilerBenoetigt = p_ModulverteilerBenoetigt
		m_TechnischOK = p_TechnischOK

		' Assigned through the property, not the field, with no Nothing check or copy here, so
		' whatever the setter does applies on every construction and every copy().
		Me.ACVerkabelung = p_ACVerkabelung

		m_Warnung = p_Warnung
		m_CosPhi_Eingestellt = p_CosPhi_Eingestellt

		' m_Kabelstrecke is not part of the reset block, so when the argument is Nothing the field
		' keeps the default for its type.
		If p_Kabelstrecke IsNot Nothing Then
			m_Kabelstrecke = CType(p_Kabelstrecke.copy, [Interface].Elektrik.IVerkabelungStrecke)
		End If
		If p_Strangkoppelleitung IsNot Nothing Then
			' Goes through the Strangkoppelleitung property rather than m_Strangkoppelleitung, so
			' the setter sees the copied object.
			Me.Strangkoppelleitung = CType(p_Strangkoppelleitung.copy, Stufe.StrangkoppelleitungStufe)
		End If

		m_EnergieErtragSpezifisch_Gedaempft_kWhProkWp = p_EnergieErtragSpezifisch_Gedaempft_kWhProkWp
		m_EnergieErtrag_Gedaempft_kWh = p_EnergieErtrag_Gedaempft_kWh
		m_PerformanceRatio_Gedaempft_prozent = p_PerformanceRatio_Gedaempft_prozent
		m_EnergieErtragSpezifisch_kWhProkWp = p_EnergieErtragSpezifisch_kWhProkWp

		' The DC optimiser is copied like the other stages; a Nothing argument leaves the field
		' Nothing as reset at the top.
		If p_DCOptimierer IsNot Nothing Then
			m_DCOptimierer = CType(p_DCOptimierer.copy, Stufe.DCOptimierer)
		End If
		m_LeistungsPeak_WproQm = p_LeistungsPeak_WproQm

		' Overwrites the True set in the reset block; after construction the field reflects only
		' the argument.
		m_IsSymetrisch = p_IsSymetrisch

		m_FehlerMaxStrom = p_FehlerMaxStrom
		m_FehlerMppSpannungMax = p_FehlerMppSpannungMax
		' The parameter keeps its own spelling, ArktikelnummerPvSpeicher; the value passes through
		' the property setter, whereas the reset at the top wrote String.Empty straight into the
		' field.
		Me.ArtikelnummerPvSpeicher = ArktikelnummerPvSpeicher

	End Sub

	''' <summary>
	''' Alle Werte in diesem Formular auf die standart Werte setzten
	''' das ist nur notwendig,
	''' falls bei der Berechnung etwas schief gegangen ist
	''' </summary>
	''' <remarks></remarks>
	Sub New()
		' Sets the same defaults as the full constructor; every field not listed, such as the
		' module, the inverter and the yield values, keeps the language default for its type.
		m_ArtikelnummerPvSpeicher = String.Empty
		m_arrAnschlussklemmen = Nothing
		m_Verkabelung = Nothing
		m_YSteckerStufe1 = Nothing
		m_YSteckerStufe2 = Nothing
		m_ModulverteilerStufe1 = Nothing
		m_DCOptimierer = Nothing
		m_ModulverteilerStufe2 = Nothing
		m_AdapterStufe = Nothing
		m_DCFreischalterStufe = Nothing
		m_Reduzierungskasten = Nothing
		m_Strangkoppelleitung = Nothing
		m_Warnung = False
		m_IsSymetrisch = True
		m_FehlerMppSpannungMax = False
		m_FehlerMaxStrom = False
		m_Leistungsverhaeltnis_Prozent = -1
		m_LeistungsverhaeltnisDynamisch_Prozent = -1
		m_GesamtPVLeistung_W = -1
	End Sub
#End Region

	''' <summary>
	''' Shadows hides any inherited copy. Passing the current fields into the full constructor means
	''' components get copied there, while module and inverter references are shared with the
	''' original. For example, a layout with two Y-connector stages yields a new object holding
	''' fresh copies of both stages but the same inverter instance.
	''' </summary>
	Public Shadows Function copy() As Verschaltung
		Try
			Return New Verschaltung(m_PVModul,
									m_Wechselrichter,
									m_EnergieErtrag_kWh,
									m_PerformanceRatio_prozent,
									m_SolarLeistung,
									m_arrAnschlussklemmen,
									m_Verkabelung,
									m_ACVerkabelung,
									m_YSteckerStufe1,
									m_YSteckerStufe2,
									m_ModulverteilerStufe1,
									m_ModulverteilerStufe2,
									m_AdapterStufe,
									m_DCFreischalterStufe,
									m_Reduzierungskasten,
									m_ModulverteilerBenoetigt,
									m_TechnischOK,
									m_Strangkoppelleitung,
									m_Warnung,
									m_CosPhi_Eingestellt,
									m_Kabelstrecke,
									m_EnergieErtragSpezifisch_Gedaempft_kWhProkWp,
									m_EnergieErtrag_Gedaempft_kWh,
									m_PerformanceRatio_Gedaempft_prozent,
									m_EnergieErtragSpezifisch_kWhProkWp,
									m_DCOptimierer,
									m_LeistungsPeak_WproQm,
									m_IsSymetrisch,
									m_FehlerMaxStrom,
									m_FehlerMppSpannungMax,
									m_ArtikelnummerPvSpeicher)
		Catch ex As Exception
			' Message and stack trace are concatenated into one log entry; the caller then
			' receives Nothing instead of an exception.
			Log.Add(ex.Message + ex.StackTrace)
			Return Nothing
		End Try
	End Function

	Public Overrides Function GetHashCode() As Integer
		' The hash is taken from the ToString text of a fresh copy, so it depends on whatever
		' ToString reports rather than on the fields compared in Equals.
		Return Me.copy.ToString().GetHashCode()
	End Function
	Public Overrides Function Equals(obj As Object) As Boolean
		' Delegates to the shared overload with Me as the first argument, so instance and shared
		' comparisons behave the same.
		Return Equals(Me, obj)
	End Function
	''' <summary>
	''' Checks run in a fixed order: same reference gives True, then either side Nothing gives
	''' False, then the exact runtime types must match, so a derived instance never equals a base
	''' instance; non-Verschaltung pairs fall back to their own Equals.
	''' </summary>
	Public Overloads Shared Function Equals(x1 As Object, x2 As Object) As Boolean
		If x1 Is x2 Then Return True
		If x1 Is Nothing Then Return False
		If x2 Is Nothing Then Return False
		If x1.GetType.Equals(x2.GetType) = False Then Return False
		If Not TypeOf x1 Is Verschaltung Then Return x1.Equals(x2)

		Dim objA As Verschaltung = CType(x1, Verschaltung)
		Dim objB As Verschaltung = CType(x2, Verschaltung)

		' Stage objects are compared with their own <> operators, the inverter only by its
		' ToString text, and CalcGesamtverluste is computed on both sides. Yields, performance
		' ratios, CosPhi, PV module, cable paths, AC wiring and the two error flags are not
		' compared, so two layouts differing only in energy yield count as equal.
		If objA.m_ModulverteilerBenoetigt <> objB.m_ModulverteilerBenoetigt OrElse objA.m_TechnischOK <> objB.m_TechnischOK OrElse
		   objA.m_arrAnschlussklemmen <> objB.m_arrAnschlussklemmen OrElse objA.m_Verkabelung <> objB.m_Verkabelung OrElse
		   objA.m_YSteckerStufe1 <> objB.m_YSteckerStufe1 OrElse objA.m_YSteckerStufe2 <> objB.m_YSteckerStufe2 OrElse
		   objA.m_ModulverteilerStufe1 <> objB.m_ModulverteilerStufe1 OrElse objA.m_ModulverteilerStufe2 <> objB.m_ModulverteilerStufe2 OrElse
		   objA.m_AdapterStufe <> objB.m_AdapterStufe OrElse objA.m_DCFreischalterStufe <> objB.m_DCFreischalterStufe OrElse
		   objA.m_Reduzierungskasten <> objB.m_Reduzierungskasten OrElse objA.m_Wechselrichter.ToString() <> objB.m_Wechselrichter.ToString() OrElse
		   objA.m_Warnung <> objB.m_Warnung OrElse objA.CalcGesamtverluste <> objB.CalcGesamtverluste OrElse
		   objA.m_LeistungsPeak_WproQm <> objB.m_LeistungsPeak_WproQm OrElse objA.m_IsSymetrisch <> objB.m_IsSymetrisch OrElse
		   objA.m_DCOptimierer <> objB.m_DCOptimierer Then Return False

		Return True
	End Function

	''' <summary>
	''' Compares the same fields as Equals except wiring, warning flag, symmetry flag and DC
	''' optimiser, and skips the runtime type check.
	''' </summary>
	Public Shared Function EqualsOhneVerkabelung(objA As Verschaltung, objB As Verschaltung) As Boolean
		' And is used instead of AndAlso, so both Is Nothing tests always run; with plain
		' reference checks this has no side effect.
		If (objA Is Nothing And objB Is Nothing) Then
			Return True
		End If
		' Exactly one side being Nothing means unequal; past this point both objects exist and
		' their fields can be read.
		If (Not objA Is Nothing And objB Is Nothing) OrElse (objA Is Nothing And Not objB Is Nothing) Then
			Return False
		End If
		' Unlike Equals, a different wiring (m_Verkabelung) does not make two layouts unequal
		' here, so two variants that differ only in cable routing compare as the same layout.
		If objA.m_ModulverteilerBenoetigt <> objB.m_ModulverteilerBenoetigt OrElse objA.m_TechnischOK <> objB.m_TechnischOK OrElse
		   objA.m_arrAnschlussklemmen <> objB.m_arrAnschlussklemmen OrElse
		   objA.m_YSteckerStufe1 <> objB.m_YSteckerStufe1 OrElse objA.m_YSteckerStufe2 <> objB.m_YSteckerStufe2 OrElse
		   objA.m_ModulverteilerStufe1 <> objB.m_ModulverteilerStufe1 OrElse objA.m_ModulverteilerStufe2 <> objB.m_ModulverteilerStufe2 OrElse
		   objA.m_AdapterStufe <> objB.m_AdapterStufe OrElse objA.m_DCFreischalterStufe <> objB.m_DCFreischalterStufe OrElse
		   objA.m_Reduzierungskasten <> objB.m_Reduzierungskasten OrElse objA.m_Wechselrichter.ToString() <> objB.m_Wechselrichter.ToString() OrElse
		   objA.CalcGesamtverluste <> objB.CalcGesamtverluste OrElse objA.m_LeistungsPeak_WproQm <> objB.m_LeistungsPeak_WproQm Then
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' Routes through the shared Equals, which handles Nothing on either side, so comparing a
	''' variable to Nothing with = does not throw.
	''' </summary>
	Public Shared Operator =(objA As Verschaltung, objB As Verschaltung) As Boolean
		Return (Equals(objA, objB))
	End Operator
	''' <summary>
	''' Always the exact negation of the = operator, so the two operators cannot disagree.
	''' </summary>
	Public Shared Operator <>(objA As Verschaltung, objB As Verschaltung) As Boolean
		Return Not (Equals(objA, objB))
	End Operator

#End Region

End Class
