Imports Galnelio.Auslegung.[Module].Filter
Imports Galnelio.Auslegung.[Module].Suche
Imports System.Text
Imports Galnelio.Auslegung.MehrereDaecher.UebergabeParameter
Imports Galnelio.[Interface].Elektrik

Namespace UebergabeParameter
	''' <summary>
	''' Settings for working out inverter combinations. String-wiring settings are forwarded to a
	''' nested UebergabeParameter_getVerschaltungen. Filtering, phase-symmetry, result-limit and
	''' debug settings are kept here.
	''' </summary>
	Public Class UebergabeParameter_getKombinationen

		''' <summary>Die VorfilterOption für die Wechselrichterfilterung.</summary>
		Public m_VorFilterOption As VerschaltungsVorfilter

		Private m_Uebergabe_getVerschaltungen As UebergabeParameter_getVerschaltungen
		''' <summary>
		''' Returns the nested settings object itself. Callers that change it also change what the
		''' forwarding properties of this class return.
		''' </summary>
		Public ReadOnly Property Uebergabe_getVerschaltungen As UebergabeParameter_getVerschaltungen
			Get
				Return m_Uebergabe_getVerschaltungen
			End Get
		End Property


#Region "Uebergabe an InitialWenn(); kann bei Vorberechnungen genutzt werden"
		''' <summary>Nur zur Initialisierung
		''' </summary>
		Public Property m_PVModul As IPVModul
			Get
				' This and every property down to m_VerschiebungsFaktor hold no state here. Each
				' one reads and writes the matching member of Uebergabe_getVerschaltungen, so a
				' value set through this class and one set on the nested object are the same
				' setting.
				Return Uebergabe_getVerschaltungen.m_PVModul
			End Get
			Set(ByVal value As IPVModul)
				Uebergabe_getVerschaltungen.m_PVModul = value
			End Set
		End Property
		Public Property m_Wechselrichter As List(Of IWechselrichter)
			Get
				Return Uebergabe_getVerschaltungen.m_Wechselrichter
			End Get
			Set(ByVal value As List(Of IWechselrichter))
				Uebergabe_getVerschaltungen.m_Wechselrichter = value
			End Set
		End Property
		Public Property m_Einstrahlung_W_pro_qm As Double
			Get
				Return Uebergabe_getVerschaltungen.m_Einstrahlung_W_pro_qm
			End Get
			Set(ByVal value As Double)
				Uebergabe_getVerschaltungen.m_Einstrahlung_W_pro_qm = value
			End Set
		End Property
		Public Property m_minTemperatur_grad As Double
			Get
				' The name differs from the nested member. This value is stored as
				' m_minTemperatur_gradFuerMpp on the nested object, so renaming either side breaks
				' the mapping.
				Return Uebergabe_getVerschaltungen.m_minTemperatur_gradFuerMpp
			End Get
			Set(ByVal value As Double)
				Uebergabe_getVerschaltungen.m_minTemperatur_gradFuerMpp = value
			End Set
		End Property
		Public Property m_maxTemperatur_grad As Double
			Get
				Return Uebergabe_getVerschaltungen.m_maxTemperatur_grad
			End Get
			Set(ByVal value As Double)
				Uebergabe_getVerschaltungen.m_maxTemperatur_grad = value
			End Set
		End Property
		Public Property m_minLeistungsverhaeltinss_prozent As Double
			Get
				Return Uebergabe_getVerschaltungen.m_minLeistungsverhaeltinss_prozent
			End Get
			Set(ByVal value As Double)
				Uebergabe_getVerschaltungen.m_minLeistungsverhaeltinss_prozent = value
			End Set
		End Property
		Public Property m_maxLeistungsverhaeltinss_prozent As Double
			Get
				Return Uebergabe_getVerschaltungen.m_maxLeistungsverhaeltinss_prozent
			End Get
			Set(ByVal value As Double)
				Uebergabe_getVerschaltungen.m_maxLeistungsverhaeltinss_prozent = value
			End Set
		End Property
		Public Property m_anz As Integer
			Get
				Return Uebergabe_getVerschaltungen.m_anz
			End Get
			Set(ByVal value As Integer)
				Uebergabe_getVerschaltungen.m_anz = value
			End Set
		End Property
		Public Property m_ListeVonModulverteilern As List(Of IModulverteiler)
			Get
				Return Uebergabe_getVerschaltungen.m_ListeVonModulverteilern
			End Get
			Set(ByVal value As List(Of IModulverteiler))
				Uebergabe_getVerschaltungen.m_ListeVonModulverteilern = value
			End Set
		End Property
		Public Property m_ListeVonVerbindern As List(Of IVerbindung)
			Get
				Return Uebergabe_getVerschaltungen.m_ListeVonVerbindern
			End Get
			Set(ByVal value As List(Of IVerbindung))
				Uebergabe_getVerschaltungen.m_ListeVonVerbindern = value
			End Set
		End Property
		Public Property m_listeVonFreischaltern As List(Of IFreischalter)
			Get
				Return Uebergabe_getVerschaltungen.m_listeVonFreischaltern
			End Get
			Set(ByVal value As List(Of IFreischalter))
				Uebergabe_getVerschaltungen.m_listeVonFreischaltern = value
			End Set
		End Property
		Public Property m_ModulverteilerBevorzugen As Boolean
			Get
				Return Uebergabe_getVerschaltungen.m_ModulverteilerBevorzugen
			End Get
			Set(ByVal value As Boolean)
				Uebergabe_getVerschaltungen.m_ModulverteilerBevorzugen = value
			End Set
		End Property
		Public Property m_InitialwerteVerwenden As Boolean
			Get
				Return Uebergabe_getVerschaltungen.m_InitialwerteVerwenden
			End Get
			Set(ByVal value As Boolean)
				Uebergabe_getVerschaltungen.m_InitialwerteVerwenden = value
			End Set
		End Property
		Public Property m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen As Boolean
			Get
				Return Uebergabe_getVerschaltungen.m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen
			End Get
			Set(ByVal value As Boolean)
				Uebergabe_getVerschaltungen.m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen = value
			End Set
		End Property
		''' <summary>
		''' The key is a string and the value is the number of strings per connection terminal from
		''' which a module distributor is needed.
		''' </summary>
		Public Property m_AbWievielStringsProASKModulverteilerNotwendig As Dictionary(Of String, Integer)
			Get
				Return Uebergabe_getVerschaltungen.m_AbWievielStringsProASKModulverteilerNotwendig
			End Get
			Set(ByVal value As Dictionary(Of String, Integer))
				Uebergabe_getVerschaltungen.m_AbWievielStringsProASKModulverteilerNotwendig = value
			End Set
		End Property

		Public Property m_Neigung As Double
			Get
				Return Uebergabe_getVerschaltungen.m_Neigung
			End Get
			Set(ByVal value As Double)
				Uebergabe_getVerschaltungen.m_Neigung = value
			End Set
		End Property
		Public Property m_Ausrichtung As Double
			Get
				Return Uebergabe_getVerschaltungen.m_Ausrichtung
			End Get
			Set(ByVal value As Double)
				Uebergabe_getVerschaltungen.m_Ausrichtung = value
			End Set
		End Property
		Public Property m_AuslegungCancel As AuslegungCancel
			Get
				Return Uebergabe_getVerschaltungen.m_AuslegungCancel
			End Get
			Set(ByVal value As AuslegungCancel)
				Uebergabe_getVerschaltungen.m_AuslegungCancel = value
			End Set
		End Property
		''' <summary>
		''' This builder and its flag sit on the nested object, and this constructor does not set
		''' either of them.
		''' </summary>
		Public Property m_DebugstringTechnischMoeglicheVerschaltungen As StringBuilder
			Get
				Return Uebergabe_getVerschaltungen.m_DebugstringTechnischMoeglicheVerschaltungen
			End Get
			Set(ByVal value As StringBuilder)
				Uebergabe_getVerschaltungen.m_DebugstringTechnischMoeglicheVerschaltungen = value
			End Set
		End Property
		Public Property m_schreibeDebugstringTechnischMoeglicheVerschaltungan As Boolean
			Get
				Return Uebergabe_getVerschaltungen.m_schreibeDebugstringTechnischMoeglicheVerschaltungan
			End Get
			Set(ByVal value As Boolean)
				Uebergabe_getVerschaltungen.m_schreibeDebugstringTechnischMoeglicheVerschaltungan = value
			End Set
		End Property
		Public Property m_DebugstringVerschaltungenMitZubehoer As StringBuilder
			Get
				Return Uebergabe_getVerschaltungen.m_DebugstringVerschaltungenMitZubehoer
			End Get
			Set(ByVal value As StringBuilder)
				Uebergabe_getVerschaltungen.m_DebugstringVerschaltungenMitZubehoer = value
			End Set
		End Property
		Public Property m_schreibeDebugstringVerschaltungenMitZubehoer As Boolean
			Get
				Return Uebergabe_getVerschaltungen.m_schreibeDebugstringVerschaltungenMitZubehoer
			End Get
			Set(ByVal value As Boolean)
				Uebergabe_getVerschaltungen.m_schreibeDebugstringVerschaltungenMitZubehoer = value
			End Set
		End Property

		Public Property m_listeVonStrangkoppelleitung As List(Of IStrangkoppelleitung)
			Get
				Return Uebergabe_getVerschaltungen.m_listeVonStrangkoppelleitung
			End Get
			Set(ByVal value As List(Of IStrangkoppelleitung))
				Uebergabe_getVerschaltungen.m_listeVonStrangkoppelleitung = value
			End Set
		End Property
		Public Property m_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer
			Get
				Return Uebergabe_getVerschaltungen.m_MaxAnzahlKnotenpunkteStrangkoppelleitung
			End Get
			Set(ByVal value As Integer)
				Uebergabe_getVerschaltungen.m_MaxAnzahlKnotenpunkteStrangkoppelleitung = value
			End Set
		End Property
		Public Property m_IstStrangWechsleichterBeachten As Boolean
			Get
				Return Uebergabe_getVerschaltungen.m_IstStrangWechsleichterBeachten
			End Get
			Set(ByVal value As Boolean)
				Uebergabe_getVerschaltungen.m_IstStrangWechsleichterBeachten = value
			End Set
		End Property

		Public Property m_getModulverteiler As ModulverteilerSuche
			Get
				Return Uebergabe_getVerschaltungen.m_getModulverteiler
			End Get
			Set(ByVal value As ModulverteilerSuche)
				Uebergabe_getVerschaltungen.m_getModulverteiler = value
			End Set
		End Property
		Public Property m_getYStecker As YSteckerSuche
			Get
				Return Uebergabe_getVerschaltungen.m_getYStecker
			End Get
			Set(ByVal value As YSteckerSuche)
				Uebergabe_getVerschaltungen.m_getYStecker = value
			End Set
		End Property
		Public Property m_getStrangkoppelleitungen As StrangkoppelleitungenSuche
			Get
				Return Uebergabe_getVerschaltungen.m_getStrangkoppelleitungen
			End Get
			Set(ByVal value As StrangkoppelleitungenSuche)
				Uebergabe_getVerschaltungen.m_getStrangkoppelleitungen = value
			End Set
		End Property
		Public Property m_getFreischalter As DCFSuche
			Get
				Return Uebergabe_getVerschaltungen.m_getFreischalter
			End Get
			Set(ByVal value As DCFSuche)
				Uebergabe_getVerschaltungen.m_getFreischalter = value
			End Set
		End Property

		Public Property m_ZweiStufigeModulverteilerZulaessig As Boolean
			Get
				Return Uebergabe_getVerschaltungen.m_ZweiStufigeModulverteilerZulaessig
			End Get
			Set(ByVal value As Boolean)
				Uebergabe_getVerschaltungen.m_ZweiStufigeModulverteilerZulaessig = value
			End Set
		End Property

		Public Property m_VerschiebungsFaktor As Double
			Get
				Return Uebergabe_getVerschaltungen.m_VerschiebungsFaktor
			End Get
			Set(ByVal value As Double)
				Uebergabe_getVerschaltungen.m_VerschiebungsFaktor = value
			End Set
		End Property


#End Region

		''' <summary>Wenn es von der Anzahl der Module (das Produkt der einzelnen Stellen sein dürfte)
		''' dann wird alles nur einmal in der Tabelle eingetragen, die doppelten werden verworfen.
		''' </summary>
		''' <remarks></remarks>
		Public m_MaxAnzahlGleicherModulanzahlenInFlacherTabelle As Integer

		Public m_MaxAnzahlWechselrichterDesZweitenTypes As Integer
		Public m_SymmetrischeEinspeisungErforderlich As Boolean

		Public m_PhasenSchieflastACseitigignorieren As Boolean

		''' <summary>
		''' Passing False means callers still compile and only get a warning. The constructor still
		''' gives it a value.
		''' </summary>
		<Obsolete("wird nicht mehr benoetigt", False)> 'milchmädchenrechnung
		Public m_faktorSymmetrie As Integer

		Public m_MaximaleSchwelleACSchieflast_kVA As Double

		Public m_wieVieleLeistungsverhaeltinsseSchlechter As Integer

		Public m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double


		''' <summary>Maximale Anzahl Ergebnisse .
		''' </summary>
		''' <remarks></remarks>
		Public m_MaxAnzahlErgebnisse As Integer


		''' <summary>Die Filterung setzt erst nach der Hälft der Rechenzeit ein, z.B. max 2h Rechenzeit, 
		''' dann wird beim Start erstmal die Wechselrichtertypenfilterung eingesetzt so, dass in Summe noch genau 1 stunde übrig bleibt.
		''' TRUE: Mir kommt jede Verschaltung nach. Dazu müssen die Kombinationen beim Setzen der Hälfte der Rechenzeit auf null sein.
		''' </summary>
		''' <remarks></remarks>
		Public m_BeachteMaxAnzahlBeiHochskallieren As Boolean


		Public m_WechselrichterHerstellerNichtMischen As Boolean

		''' <summary>Die Feldgrößen legen die Fixpunkte fest, die standardmäßig getestet werden.
		''' </summary>
		''' <remarks>Sie werden mit den Bedingungen abgeglichen. Dadurch gibt es weniger Redundanz und es wird nicht zu viel doppelt gerechnet.</remarks>
		Public m_Benutzerdefiniert As Benutzerdefiniert

		''' <summary>Debugstring um die Verschaltungen die noch hier vorhanden sind zu übergeben.
		''' </summary>
		''' <remarks></remarks>
		Public m_DebugstringVerschaltungenInFlacherTabelle As StringBuilder

		''' <summary>Der Debugstring wird ergänzt
		''' </summary>
		''' <remarks></remarks>
		Public m_schreibeDebugstringVerschaltungenInFlacherTabelle As Boolean
		''' <summary>Debugstring um die Kombinationsbeziehungen darzustellen.
		''' 
		'''Die Funktion die am Ende die Tabelle entlangläuft (ergo Funktion In F(x).
		''' </summary>
		''' <remarks></remarks>
		Public m_DebugstringKombinatonen As StringBuilder

		''' <summary>Der Debugstring wird ergänzt
		''' </summary>
		''' <remarks></remarks>
		Public m_schreibeDebugstringKombinatonen As Boolean

		''' <summary>Der nutzer definiert ob er wissen will, warum gewisse Kombinationen nicht kommen. 
		''' Wie viele Verschaltungen sind gekommen.
		''' Wie viele Verschaltungen sind hier noch vorhanden und werden analysiert.
		'''Per Default ist Stopp gesetzt. =>Die reihenfolge ist wichtig.
		'''Wir gehen von oben nach unten durch.
		'''Die Filterung setzt erst nach der Hälft der Rechenzeit ein, z.B. max 2h Rechenzeit, 
		'''dann wird beim Start erstmal die Wechselrichtertypenfilterung eingesetzt so, dass in Summe noch genau 1 stunde übrig bleibt.
		'''Prinzipiell können die Daten aus den Filtern legacy übernommen werden.
		''' </summary>
		''' <remarks>Ansonsten wäre nur Stop:=AusVerschaltungenInFlacherTabelleNochNichtUebernommenWurden möglich.</remarks>
		Public m_FiltereKombination As FiltereKombination

		Public Sub New()
			m_SymmetrischeEinspeisungErforderlich = False
			' By default symmetric feed-in is not required and AC-side phase imbalance is ignored.
			m_PhasenSchieflastACseitigignorieren = True
			' Kept at its old default of 3 even though the field is marked obsolete.
			m_faktorSymmetrie = 3
			' Default imbalance threshold in kVA, as the field name says.
			m_MaximaleSchwelleACSchieflast_kVA = 4.6
			' The limits on second-type inverters and on worse power ratios both default to 10.
			' The allowed difference between power ratios defaults to 20 percent.
			m_MaxAnzahlWechselrichterDesZweitenTypes = 10
			m_wieVieleLeistungsverhaeltinsseSchlechter = 10
			m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent = 20.0
			' The default of 1 keeps each module count only once in the flat table, as the summary
			' above describes, so duplicates are dropped.
			m_MaxAnzahlGleicherModulanzahlenInFlacherTabelle = 1
			' Default upper limit of 5000 results.
			m_MaxAnzahlErgebnisse = 5000
			' By default no pre-filter is applied to the inverters.
			m_VorFilterOption = VerschaltungsVorfilter.KeinFilter
			' By default inverters from different manufacturers are not mixed.
			m_WechselrichterHerstellerNichtMischen = True
			' These are left as Nothing, so a caller only needs to assign them when user-defined
			' field sizes or combination filtering are wanted.
			m_Benutzerdefiniert = Nothing
			' Each debug StringBuilder starts as Nothing and its write flag starts as False. A
			' caller that turns a flag on must also assign its StringBuilder here, because this
			' class never creates one.
			m_DebugstringVerschaltungenInFlacherTabelle = Nothing
			m_schreibeDebugstringVerschaltungenInFlacherTabelle = False
			m_DebugstringKombinatonen = Nothing
			m_schreibeDebugstringKombinatonen = False
			' The default is True, so the maximum count is respected when scaling up.
			m_BeachteMaxAnzahlBeiHochskallieren = True
			m_FiltereKombination = Nothing
			' The field is declared after the constructor, which does not matter in VB. The
			' default -1 is set explicitly instead of being left at 0.
			m_MaximaleSchwelleFuerEinPhasigeEinspeisung = -1
			' This must stay in the constructor. Every forwarding property dereferences this
			' field, and it has no setter, so it is the only place it gets assigned. Object
			' initialisers (New ... With {...}) still work because they run after New has
			' finished.
			m_Uebergabe_getVerschaltungen = New UebergabeParameter_getVerschaltungen()
		End Sub
		''' <summary>Größte Schwelle nach der es entschieden wird eine Verschaltung als einphasig zu werten.
		''' 
		''' </summary>
		''' <remarks>Werden Wechselrichter angefordert die mehrphasig einspeisen können, so wird unter dieser Schwelle noch immer einphasig verschaltet.</remarks>
		Public m_MaximaleSchwelleFuerEinPhasigeEinspeisung As Double
	End Class

End Namespace
