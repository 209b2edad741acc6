' Collects the settings for a combination search over several roofs into one object that is filled
' once and then passed on. The class's own options are public fields, and the constructor gives
' each of them a default. The options for the preceding wiring step live in an owned
' UebergabeParameter_getVerschaltungen instance. Every property after the constructor only reads
' or writes a field of that inner object, so this class and the inner object see the same values.
' Because Option Strict On is set, every assignment must match its declared type without implicit
' narrowing or late binding.
Option Strict On
Namespace MehrereDaecher.UebergabeParameter

    Public Class UebergabeParameter_getKombinationen
        ''' <summary>
        ''' The inner parameter object is created once in New, and no other line of this class
        ''' reassigns it. Every forwarding property reads and writes through it, so those settings
        ''' are stored there and not in this class.
        ''' </summary>
        Private m_Uebergabe_getVerschaltungen As UebergabeParameter_getVerschaltungen
#Region "Initialwerte"
#Region "KombinierenSotierungen"
        ''' <summary>
        ''' None of the public fields in this class have a range, sign or Nothing check. Any value a
        ''' caller assigns is kept exactly as given until it is overwritten.
        ''' </summary>
        Public m_SymmetrischeEinspeisungErforderlich As Boolean
        Public m_PhasenSchieflastACseitigignorieren As Boolean
        ''' <summary>
        ''' The constructor sets this to 4.6. It sits in the same region as the two symmetry
        ''' switches above, which start as False and True.
        ''' </summary>
        Public m_MaximaleSchwelleACSchieflast_kVA As Double
#End Region

        ''' <summary>
        ''' The constructor gives this field and the next field the same starting value of 10.
        ''' </summary>
        Public m_MaxAnzahlWechselrichterDesZweitenTypes As Integer
        Public m_wieVieleLeistungsverhaeltinsseSchlechter As Integer
        ''' <summary>
        ''' This starts at 20.0 in New. It is a Double, so fractional differences can be stored.
        ''' </summary>
        Public m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent As Double
        ''' <summary>
        ''' The starting value is 1, which is the smallest positive cap this Integer field can hold.
        ''' </summary>
        Public m_MaxAnzahlGleicherModulanzahlenInFlacherTabelle As Integer
        ''' <summary>
        ''' The constructor sets this overall cap to 5000. It sets the per-function cap on the next
        ''' line to 75, so the per-function value starts far below the overall one.
        ''' </summary>
        Public m_MaxAnzahlErgebnisse As Integer
        Public m_MaxAnzahlErgebnisseProFunktion As Integer
        ''' <summary>
        ''' The constructor sets this to 0.03. That number is on a different scale from the 20.0
        ''' given to the field two lines above, even though both names refer to a deviation or
        ''' difference.
        ''' </summary>
        Public m_ProzentualeAbweichungEinzelnerVerschaltungen As Double
        ''' <summary>
        ''' This starts as True. Its counterpart m_BeachteMaxAnzahlBeiHochskallieren also starts as
        ''' True in New.
        ''' </summary>
        Public m_MultiThreadHochskallieren As Boolean
        ''' <summary>
        ''' The constructor sets this loop limit to 75000, which is fifteen times the default
        ''' overall result cap of 5000.
        ''' </summary>
        Public m_MaxAnazahlSchleifendurchlaeufe As Integer
        Public m_KombinationExpandieren As Boolean
        ''' <summary>
        ''' wenn die Anzahl der Kombinationen, welche drei Verschaltungen beinhalten, ueberschritten werden,
        ''' wird keine dirite Verschaltung durchgefuert auf Basis der Basis Verschaltungen
        ''' </summary>
        ''' <remarks></remarks>
        Public m_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten As Boolean
        ''' <summary>
        ''' maximal 3 Verschaltungen auf einer Kombination, Abstufung vom PV-System bis zum  Dach
        ''' </summary>
        ''' <remarks></remarks>
        Public m_DachUebergreifendVerschalten As Boolean
        ''' <summary>
        ''' The constructor sets this to the KeinFilter member of the VerschaltungsVorfilter enum.
        ''' </summary>
        Public m_VorFilterOption As Galnelio.Auslegung.Module.Filter.VerschaltungsVorfilter
        Public m_WechselrichterHerstellerNichtMischen As Boolean
        ''' <summary>
        ''' This starts as Nothing, and New creates no instance for it. It stays Nothing until a
        ''' caller assigns an object.
        ''' </summary>
        Public m_Benutzerdefiniert As Galnelio.Auslegung.Module.Filter.Benutzerdefiniert
        ''' <summary>
        ''' The two debug builders start as Nothing, and their flags start as False. New creates no
        ''' StringBuilder, so a caller has to supply one for each builder that should exist.
        ''' </summary>
        Public m_DebugstringVerschaltungenInFlacherTabelle As System.Text.StringBuilder
        Public m_schreibeDebugstringVerschaltungenInFlacherTabelle As Boolean
        Public m_DebugstringKombinatonen As System.Text.StringBuilder
        Public m_schreibeDebugstringKombinatonen As Boolean
        Public m_BeachteMaxAnzahlBeiHochskallieren As Boolean
        ''' <summary>
        ''' Like m_Benutzerdefiniert, this starts as Nothing and has no instance created in this
        ''' class.
        ''' </summary>
        Public m_FiltereKombination As Galnelio.Auslegung.Module.Suche.FiltereKombination

        ''' <summary>
        ''' wenn das PV-Sytem mehrphasig angeschlossen ist, ist hier der schwellwert festgelegt, wann einphasig verschalten gestattet ist.
        ''' </summary>
        ''' <remarks></remarks>
        Public m_MaximaleSchwelleFuerEinPhasigeEinspeisung As Double
#End Region
        ''' <summary>
        ''' In der SymmetrieVariation kann dann zuerst mit negativen
        ''' oder erst mit positiven Richtungen aufhören
        ''' </summary>
        ''' <remarks></remarks>
        Public m_ZuerstNegativeVariation As Boolean
        ''' <summary>
        ''' Wenn diese Eigenschaft auf true gestellt ist, wird in der SymmetrieVariation
        ''' gleich nach dem ersten Fund abgebrochen, weil eine andere Kombination besser ist.
        ''' </summary>
        ''' <remarks></remarks>
        Public m_ModulVariationAbbrechenNachErstenFund As Boolean
        ''' <summary>
        ''' New assigns a default to every public field declared in this class and then creates the
        ''' inner parameter object. It sets none of the forwarding properties, so those start with
        ''' whatever the inner object holds after its own construction.
        ''' </summary>
        Public Sub New()
            m_SymmetrischeEinspeisungErforderlich = False
            m_PhasenSchieflastACseitigignorieren = True
            m_MaximaleSchwelleACSchieflast_kVA = 4.6
            m_MaxAnzahlWechselrichterDesZweitenTypes = 10
            m_wieVieleLeistungsverhaeltinsseSchlechter = 10
            m_maximaleDifferenzZwischenLeistungsverhaeltnissen_prozent = 20.0
            m_MaxAnzahlGleicherModulanzahlenInFlacherTabelle = 1
            m_MaxAnzahlErgebnisse = 5000
            m_MaxAnzahlErgebnisseProFunktion = 75
            m_ProzentualeAbweichungEinzelnerVerschaltungen = 0.03
            m_MultiThreadHochskallieren = True
            m_MaxAnazahlSchleifendurchlaeufe = 75000
            m_KombinationExpandieren = True
            ' The limit on combinations with three wirings starts as False. Wiring across roofs,
            ' set on the next line, starts as True.
            m_MaxAnzahlVonDreiUnterschiedlichenVerschaltungenUeberschreiten = False
            m_DachUebergreifendVerschalten = True
            m_VorFilterOption = Auslegung.Module.Filter.VerschaltungsVorfilter.KeinFilter
            m_WechselrichterHerstellerNichtMischen = True
            ' The three reference-typed options m_Benutzerdefiniert,
            ' m_DebugstringVerschaltungenInFlacherTabelle and m_FiltereKombination are all
            ' explicitly set to Nothing here.
            m_Benutzerdefiniert = Nothing
            m_DebugstringVerschaltungenInFlacherTabelle = Nothing
            m_schreibeDebugstringVerschaltungenInFlacherTabelle = False
            m_DebugstringKombinatonen = Nothing
            m_schreibeDebugstringKombinatonen = False
            m_BeachteMaxAnzahlBeiHochskallieren = True
            m_FiltereKombination = Nothing
            ' This class gives the threshold only the value -1.0. Any other threshold has to be
            ' assigned by the caller.
            m_MaximaleSchwelleFuerEinPhasigeEinspeisung = -1.0
            ' Both symmetry-variation switches start as True.
            m_ZuerstNegativeVariation = True
            m_ModulVariationAbbrechenNachErstenFund = True

            ' The inner object is created last, after all field defaults are set. It has to exist
            ' before any forwarding property runs, because every getter and setter below
            ' dereferences it without a Nothing check.
            m_Uebergabe_getVerschaltungen = New UebergabeParameter_getVerschaltungen
        End Sub
        ''' <summary>
        ''' This property is ReadOnly, so callers cannot replace the inner object. They can still
        ''' change its fields directly, and those fields are the same storage that the forwarding
        ''' properties of this class read and write.
        ''' </summary>
        Public ReadOnly Property Uebergabe_getVerschaltungen As Auslegung.MehrereDaecher.UebergabeParameter.UebergabeParameter_getVerschaltungen
            Get
                Return m_Uebergabe_getVerschaltungen
            End Get
        End Property

        ''' <summary>
        ''' This is the first of the forwarding properties. Its getter returns the inner field, and
        ''' its setter writes the inner field, so a value set here is the one the inner object
        ''' holds.
        ''' </summary>
        Public Property m_Wechselrichter As List(Of Galnelio.Interface.Elektrik.IWechselrichter)
            Get
                ' This getter goes through the Uebergabe_getVerschaltungen property and not the
                ' private field. Both lead to the same instance because the field is never
                ' reassigned.
                Return Uebergabe_getVerschaltungen.m_Wechselrichter
            End Get
            Set(ByVal value As List(Of Galnelio.Interface.Elektrik.IWechselrichter))
                Uebergabe_getVerschaltungen.m_Wechselrichter = value
            End Set
        End Property

        ''' <summary>
        ''' This holds a single irradiance value. Einstrahlung_kWhproQm further down forwards a
        ''' separate dictionary of value lists, and setting one of them does not change the other.
        ''' </summary>
        Public Property m_Einstrahlung_W_pro_qm As Double
            Get
                Return Uebergabe_getVerschaltungen.m_Einstrahlung_W_pro_qm
            End Get
            Set(ByVal value As Double)
                Uebergabe_getVerschaltungen.m_Einstrahlung_W_pro_qm = value
            End Set
        End Property
        ''' <summary>
        ''' This property and the next one forward two separate minimum temperatures. Each is
        ''' written independently, so changing one leaves the other as it was.
        ''' </summary>
        Public Property m_minTemperatur_gradFuerMpp As Double
            Get
                Return Uebergabe_getVerschaltungen.m_minTemperatur_gradFuerMpp
            End Get
            Set(ByVal value As Double)
                Uebergabe_getVerschaltungen.m_minTemperatur_gradFuerMpp = value
            End Set
        End Property
        ''' <summary>
        ''' This is stored in its own inner field, apart from the MPP minimum above.
        ''' </summary>
        Public Property m_minTemperatur_gradFuerLeerlauf As Double
            Get
                Return Uebergabe_getVerschaltungen.m_minTemperatur_gradFuerLeerlauf
            End Get
            Set(ByVal value As Double)
                Uebergabe_getVerschaltungen.m_minTemperatur_gradFuerLeerlauf = value
            End Set
        End Property
        ''' <summary>
        ''' Neither this class nor its forwarding code checks that the maximum temperature lies
        ''' above either minimum.
        ''' </summary>
        Public Property m_maxTemperatur_grad As Double
            Get
                Return Uebergabe_getVerschaltungen.m_maxTemperatur_grad
            End Get
            Set(ByVal value As Double)
                Uebergabe_getVerschaltungen.m_maxTemperatur_grad = value
            End Set
        End Property
        ''' <summary>
        ''' The minimum and maximum ratio percentages are forwarded independently. No line of this
        ''' class checks that the minimum is less than or equal to the maximum.
        ''' </summary>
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
        ''' <summary>
        ''' This is the list of Modulverteiler items. A caller can also set
        ''' m_ModulverteilerBevorzugen, m_ZweiStufigeModulverteilerZulaessig and
        ''' m_getModulverteiler, which are forwarded by separate properties further down.
        ''' </summary>
        Public Property m_ListeVonModulverteilern As List(Of Galnelio.Interface.Elektrik.IModulverteiler)
            Get
                Return Uebergabe_getVerschaltungen.m_ListeVonModulverteilern
            End Get
            Set(ByVal value As List(Of Galnelio.Interface.Elektrik.IModulverteiler))
                Uebergabe_getVerschaltungen.m_ListeVonModulverteilern = value
            End Set
        End Property
        Public Property m_ListeVonVerbindern As List(Of Galnelio.Interface.Elektrik.IVerbindung)
            Get
                Return Uebergabe_getVerschaltungen.m_ListeVonVerbindern
            End Get
            Set(ByVal value As List(Of Galnelio.Interface.Elektrik.IVerbindung))
                Uebergabe_getVerschaltungen.m_ListeVonVerbindern = value
            End Set
        End Property
        Public Property m_listeVonFreischaltern As List(Of Galnelio.Interface.Elektrik.IFreischalter)
            Get
                Return Uebergabe_getVerschaltungen.m_listeVonFreischaltern
            End Get
            Set(ByVal value As List(Of Galnelio.Interface.Elektrik.IFreischalter))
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
        ''' <summary>
        ''' This is a Boolean that is passed straight through to the inner object. This class never
        ''' reads it itself.
        ''' </summary>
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
            Set(value As Boolean)
                Uebergabe_getVerschaltungen.m_StringsNurPrinzipiellAufAnschlussklemmenVerteilen = value
            End Set
        End Property
        ''' <summary>
        ''' This dictionary is keyed by String with Integer counts. The reference is passed to the
        ''' inner object without being read or checked here.
        ''' </summary>
        Public Property m_AbWievielStringsProASKModulverteilerNotwendig As Dictionary(Of String, Integer)
            Get
                Return Uebergabe_getVerschaltungen.m_AbWievielStringsProASKModulverteilerNotwendig
            End Get
            Set(value As Dictionary(Of String, Integer))
                Uebergabe_getVerschaltungen.m_AbWievielStringsProASKModulverteilerNotwendig = value
            End Set
        End Property
        ''' <summary>
        ''' The cancel object is stored on the inner object. Code holding either this class or the
        ''' inner instance reaches the same stored reference.
        ''' </summary>
        Public Property m_AuslegungCancel As AuslegungCancel
            Get
                Return Uebergabe_getVerschaltungen.m_AuslegungCancel
            End Get
            Set(ByVal value As AuslegungCancel)
                Uebergabe_getVerschaltungen.m_AuslegungCancel = value
            End Set
        End Property
        ''' <summary>
        ''' This debug builder and its flag are forwarded, unlike the two builder and flag pairs
        ''' declared as fields of this class. Setting this property therefore writes to the inner
        ''' object.
        ''' </summary>
        Public Property m_DebugstringTechnischMoeglicheVerschaltungen As System.Text.StringBuilder
            Get
                Return Uebergabe_getVerschaltungen.m_DebugstringTechnischMoeglicheVerschaltungen
            End Get
            Set(ByVal value As System.Text.StringBuilder)
                Uebergabe_getVerschaltungen.m_DebugstringTechnischMoeglicheVerschaltungen = value
            End Set
        End Property
        ''' <summary>
        ''' This flag is spelled with "Verschaltungan". Callers must use the name exactly as
        ''' declared, because Option Strict forbids late-bound lookups.
        ''' </summary>
        Public Property m_schreibeDebugstringTechnischMoeglicheVerschaltungan As Boolean
            Get
                Return Uebergabe_getVerschaltungen.m_schreibeDebugstringTechnischMoeglicheVerschaltungan
            End Get
            Set(ByVal value As Boolean)
                Uebergabe_getVerschaltungen.m_schreibeDebugstringTechnischMoeglicheVerschaltungan = value
            End Set
        End Property
        ''' <summary>
        ''' As with the technical-wiring debug builder, this one is forwarded as a builder and flag
        ''' pair to the inner object.
        ''' </summary>
        Public Property m_DebugstringVerschaltungenMitZubehoer As System.Text.StringBuilder
            Get
                Return Uebergabe_getVerschaltungen.m_DebugstringVerschaltungenMitZubehoer
            End Get
            Set(ByVal value As System.Text.StringBuilder)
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
        ''' <summary>
        ''' This is the list of Strangkoppelleitung items. Its node limit and search object are
        ''' forwarded by separate properties below.
        ''' </summary>
        Public Property m_listeVonStrangkoppelleitung As List(Of Galnelio.Interface.Elektrik.IStrangkoppelleitung)
            Get
                Return Uebergabe_getVerschaltungen.m_listeVonStrangkoppelleitung
            End Get
            Set(ByVal value As List(Of Galnelio.Interface.Elektrik.IStrangkoppelleitung))
                Uebergabe_getVerschaltungen.m_listeVonStrangkoppelleitung = value
            End Set
        End Property
        ''' <summary>
        ''' This Integer limit is forwarded unchanged, with no lower bound enforced in this class.
        ''' </summary>
        Public Property m_MaxAnzahlKnotenpunkteStrangkoppelleitung As Integer
            Get
                Return Uebergabe_getVerschaltungen.m_MaxAnzahlKnotenpunkteStrangkoppelleitung
            End Get
            Set(value As Integer)
                Uebergabe_getVerschaltungen.m_MaxAnzahlKnotenpunkteStrangkoppelleitung = value
            End Set
        End Property
        Public Property m_IstStrangWechsleichterBeachten As Boolean
            Get
                Return Uebergabe_getVerschaltungen.m_IstStrangWechsleichterBeachten
            End Get
            Set(value As Boolean)
                Uebergabe_getVerschaltungen.m_IstStrangWechsleichterBeachten = value
            End Set
        End Property
        ''' <summary>
        ''' This property and the next three forward search objects for Modulverteiler, Y-Stecker,
        ''' Strangkoppelleitungen and Freischalter to the inner object. This class keeps no copy of
        ''' them.
        ''' </summary>
        Public Property m_getModulverteiler As Galnelio.Auslegung.Module.Suche.ModulverteilerSuche
            Get
                Return Uebergabe_getVerschaltungen.m_getModulverteiler
            End Get
            Set(value As Galnelio.Auslegung.Module.Suche.ModulverteilerSuche)
                Uebergabe_getVerschaltungen.m_getModulverteiler = value
            End Set
        End Property
        Public Property m_getYStecker As Galnelio.Auslegung.Module.Suche.YSteckerSuche
            Get
                Return Uebergabe_getVerschaltungen.m_getYStecker
            End Get
            Set(value As Galnelio.Auslegung.Module.Suche.YSteckerSuche)
                Uebergabe_getVerschaltungen.m_getYStecker = value
            End Set
        End Property
        Public Property m_getStrangkoppelleitungen As Galnelio.Auslegung.Module.Suche.StrangkoppelleitungenSuche
            Get
                Return Uebergabe_getVerschaltungen.m_getStrangkoppelleitungen
            End Get
            Set(value As Galnelio.Auslegung.Module.Suche.StrangkoppelleitungenSuche)
                Uebergabe_getVerschaltungen.m_getStrangkoppelleitungen = value
            End Set
        End Property
        Public Property m_getFreischalter As Galnelio.Auslegung.Module.Suche.DCFSuche
            Get
                Return Uebergabe_getVerschaltungen.m_getFreischalter
            End Get
            Set(value As Galnelio.Auslegung.Module.Suche.DCFSuche)
                Uebergabe_getVerschaltungen.m_getFreischalter = value
            End Set
        End Property
        ''' <summary>
        ''' This flag is forwarded separately from the Y-Stecker counterpart
        ''' m_ZweistufigeYSteckerZulaessig further down. Each one can be set independently of the
        ''' other.
        ''' </summary>
        Public Property m_ZweiStufigeModulverteilerZulaessig As Boolean
            Get
                Return Uebergabe_getVerschaltungen.m_ZweiStufigeModulverteilerZulaessig
            End Get
            Set(value As Boolean)
                Uebergabe_getVerschaltungen.m_ZweiStufigeModulverteilerZulaessig = value
            End Set
        End Property
        ''' <summary>
        ''' This is the list of DachInfo entries. It is held only by the inner object and read back
        ''' from there.
        ''' </summary>
        Public Property m_ListeDachInfo As List(Of DachInfo)
            Get
                Return Uebergabe_getVerschaltungen.m_ListeDachInfo
            End Get
            Set(value As List(Of DachInfo))
                Uebergabe_getVerschaltungen.m_ListeDachInfo = value
            End Set
        End Property
        ''' <summary>
        ''' This is a Double passed through to the inner object unchanged.
        ''' </summary>
        Public Property m_VerschiebungsFaktor As Double
            Get
                Return Uebergabe_getVerschaltungen.m_VerschiebungsFaktor
            End Get
            Set(value As Double)
                Uebergabe_getVerschaltungen.m_VerschiebungsFaktor = value
            End Set
        End Property
        Public Property m_ZweistufigeYSteckerZulaessig As Boolean
            Get
                Return Uebergabe_getVerschaltungen.m_ZweistufigeYSteckerZulaessig
            End Get
            Set(value As Boolean)
                Uebergabe_getVerschaltungen.m_ZweistufigeYSteckerZulaessig = value
            End Set
        End Property
        ''' <summary>
        ''' The last three properties drop the m_ prefix, but they still map to m_-prefixed fields
        ''' of the inner object. Each one is a dictionary keyed by String.
        ''' </summary>
        Public Property Einstrahlung_kWhproQm As Dictionary(Of String, List(Of Double))
            Get
                Return Uebergabe_getVerschaltungen.m_Einstrahlung_kWhproQm
            End Get
            Set(value As Dictionary(Of String, List(Of Double)))
                Uebergabe_getVerschaltungen.m_Einstrahlung_kWhproQm = value
            End Set
        End Property
        ''' <summary>
        ''' The keys and list lengths of this dictionary and the irradiance dictionary above are not
        ''' matched or checked against each other anywhere in this class.
        ''' </summary>
        Public Property UmgebungsTemperatur_Celsius As Dictionary(Of String, List(Of Double))
            Get
                Return Uebergabe_getVerschaltungen.m_UmgebungsTemperatur_Celsius
            End Get
            Set(value As Dictionary(Of String, List(Of Double)))
                Uebergabe_getVerschaltungen.m_UmgebungsTemperatur_Celsius = value
            End Set
        End Property
        ''' <summary>
        ''' This keeps the generatroInstallation spelling of both the property and the type it uses.
        ''' Renaming either one would break every caller that uses the current name.
        ''' </summary>
        Public Property generatroInstallation As Dictionary(Of String, Galnelio.Berechnung.Elektrik.Simulation.GeneratroInstallation)
            Get
                Return Uebergabe_getVerschaltungen.m_generatroInstallation
            End Get
            Set(value As Dictionary(Of String, Galnelio.Berechnung.Elektrik.Simulation.GeneratroInstallation))
                Uebergabe_getVerschaltungen.m_generatroInstallation = value
            End Set
        End Property

    End Class


End Namespace
