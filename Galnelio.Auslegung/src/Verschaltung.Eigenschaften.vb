' Holds the stored state of a string interconnection layout and derives a few figures from it.
' Most properties are plain get/set wrappers over fields declared in the other part of the partial
' class, so setting one changes no other value. The derived results follow one path:
' getGesamtPVLeistung_W sums the installed power over the terminal list, and
' getACBezugsleistungFuerLV picks an AC reference power from the inverter.
' getLeistungsverhaeltnis_prozent divides the first by the second. Total PV power and both ratios
' are cached in fields and are only recomputed when the caller asks for it or the cached value is
' not positive.
Imports Galnelio.Interface
Imports Galnelio.Typ
Imports Galnelio.Elektrik.Topologie
Imports Galnelio.Interface.Elektrik
Imports System.Xml.Serialization
Imports Galnelio.Interface.Strangverschaltung
Imports Galnelio.Elektrik
Imports Galnelio.Auslegung.Anschlussklemme
Imports Galnelio.Auslegung.Stringverschaltung
Imports Galnelio.Auslegung.Stufe
Imports Galnelio.Auslegung.Verkabelung

Partial Public Class Verschaltung
    Implements IXmlSerializable
    Implements IVerschaltung

    ''' <summary>
    ''' Returns the same backing field as ArrAnschlussklemmen, typed as the interface list, so a
    ''' list assigned through ArrAnschlussklemmen is what interface callers see.
    ''' </summary>
    Public ReadOnly Property Anschlussklemmen As Galnelio.Interface.Strangverschaltung.Anschlussklemme.IDataList Implements IVerschaltung.Anschlussklemmen
        Get
            Return Me.m_arrAnschlussklemmen
        End Get
    End Property

    ''' <summary>
    ''' Wechselrichter, falls er die Schnittstelle der Strangverschaltung erfüllt, sonst Nothing.
    ''' </summary>
    Private ReadOnly Property IVerschaltung_Wechselrichter As Galnelio.Interface.Strangverschaltung.IWechselrichter Implements IVerschaltung.Wechselrichter
        Get
            ' TypeOf on Nothing is False, so an unset inverter also ends up returning Nothing. The
            ' cast returns the same object, not a copy.
            If TypeOf Me.Wechselrichter Is Galnelio.Interface.Strangverschaltung.IWechselrichter Then
                Return DirectCast(Me.Wechselrichter, Galnelio.Interface.Strangverschaltung.IWechselrichter)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Artikelnummer des PV-Speichers
    ''' </summary>
    Public Property ArtikelnummerPvSpeicher() As String
        Get
            Return Me.m_ArtikelnummerPvSpeicher
        End Get
        Set(ByVal value As String)
            Me.m_ArtikelnummerPvSpeicher = value
        End Set
    End Property

    ''' <summary>
    ''' Energieertrag in kWh des Verschaltungsmodelles
    ''' </summary>
    Public Property EnergieErtrag_kWh() As Double
        Get
            Return Me.m_EnergieErtrag_kWh
        End Get
        Set(ByVal value As Double)
            Me.m_EnergieErtrag_kWh = value
        End Set
    End Property

    ''' <summary>
    ''' spezifischer Ertrag in kWh/kWp
    ''' </summary>
    Public Property EnergieErtragSpezifisch_kWhProkWp() As Double
        Get
            Return Me.m_EnergieErtragSpezifisch_kWhProkWp
        End Get
        Set(ByVal value As Double)
            Me.m_EnergieErtragSpezifisch_kWhProkWp = value
        End Set
    End Property

    ''' <summary>
    ''' Leistungsverhältnis des Solargenerators (Performance Ratio) in %
    ''' </summary>
    Public Property PerformanceRatio_prozent() As Double
        Get
            Return Me.m_PerformanceRatio_prozent
        End Get
        Set(ByVal value As Double)
            Me.m_PerformanceRatio_prozent = value
        End Set
    End Property

    ''' <summary>
    ''' Energieertrag gedämpft in kWh des Verschaltungsmodelles.
    ''' </summary>
    Public Property EnergieErtrag_Gedaempft_kWh() As Double
        Get
            Return Me.m_EnergieErtrag_Gedaempft_kWh
        End Get
        Set(ByVal value As Double)
            Me.m_EnergieErtrag_Gedaempft_kWh = value
        End Set
    End Property

    ''' <summary>
    ''' spezifischer Ertrag gedämpft in kWh/kWp.
    ''' </summary>
    Public Property EnergieErtragSpezifisch_Gedaempft_kWhProkWp() As Double
        Get
            Return Me.m_EnergieErtragSpezifisch_Gedaempft_kWhProkWp
        End Get
        Set(ByVal value As Double)
            Me.m_EnergieErtragSpezifisch_Gedaempft_kWhProkWp = value
        End Set
    End Property

    ''' <summary>
    ''' Leistungsverhältnis des Solargenerators (Performance Ratio) gedämpft in %.
    ''' </summary>
    Public Property PerformanceRatio_Gedaempft_prozent() As Double
        Get
            Return Me.m_PerformanceRatio_Gedaempft_prozent
        End Get
        Set(ByVal value As Double)
            Me.m_PerformanceRatio_Gedaempft_prozent = value
        End Set
    End Property

    ''' <summary>
    ''' Solare Leistung
    ''' </summary>
    Public Property SolarLeistung() As Double
        Get
            Return Me.m_SolarLeistung
        End Get
        Set(ByVal value As Double)
            Me.m_SolarLeistung = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a new terminal list does not clear the cached total PV power. Callers must pass
    ''' p_Neuberechnen = True to getGesamtPVLeistung_W or getLeistungsverhaeltnis_prozent afterwards
    ''' to see the new value.
    ''' </summary>
    Public Property ArrAnschlussklemmen() As Anschlussklemme.DataList
        Get
            Return Me.m_arrAnschlussklemmen
        End Get
        Set(ByVal value As Anschlussklemme.DataList)
            Me.m_arrAnschlussklemmen = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True when every terminal entry equals the first one according to Object.Equals. This
    ''' is reference equality unless the Data type overrides Equals.
    ''' </summary>
    Public Function alleKlemmenGleichVerschaltet() As Boolean

        Dim klemme As Anschlussklemme.Data

        ' A missing terminal list counts as uniformly wired.
        If Me.m_arrAnschlussklemmen Is Nothing Then Return True

        For Each klemme In Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
            ' The first element is compared with itself on the first pass, so a single-entry list
            ' yields True.
            If Not Object.Equals(Me.m_arrAnschlussklemmen.ArrAnschlussklemmen(0), klemme) Then
                Return False
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Gibt das PV-Modul an
    ''' </summary>
    Public Property PVModul() As Galnelio.Interface.Elektrik.IPVModul
        Get
            Return Me.m_PVModul
        End Get
        Set(ByVal value As Galnelio.Interface.Elektrik.IPVModul)
            Me.m_PVModul = value
        End Set
    End Property

    ''' <summary>
    ''' Wechselrichter, dem dieses String zugeordnet ist
    ''' </summary>
    Public Property Wechselrichter() As Galnelio.Interface.Elektrik.IWechselrichter
        Get
            Return Me.m_Wechselrichter
        End Get
        Set(ByVal value As Galnelio.Interface.Elektrik.IWechselrichter)
            Me.m_Wechselrichter = value
        End Set
    End Property

    ''' <summary>
    ''' Verkabelung dieses Strings
    ''' </summary>
    Public Property Verkabelung() As Verkabelung.Data
        Get
            Return Me.m_Verkabelung
        End Get
        Set(ByVal value As Verkabelung.Data)
            Me.m_Verkabelung = value
        End Set
    End Property

    ''' <summary>
    ''' Y-Stecker Verschaltung in der ersten Stufe
    ''' </summary>
    Public Property StufeYStecker1() As Stufe.YStecker
        Get
            Return Me.m_YSteckerStufe1
        End Get
        Set(ByVal value As Stufe.YStecker)
            Me.m_YSteckerStufe1 = value
        End Set
    End Property

    ''' <summary>
    ''' Y-Stecker Verschaltung in der zweiten Stufe
    ''' </summary>
    Public Property StufeYStecker2() As Stufe.YStecker
        Get
            Return Me.m_YSteckerStufe2
        End Get
        Set(ByVal value As Stufe.YStecker)
            Me.m_YSteckerStufe2 = value
        End Set
    End Property

    ''' <summary>
    ''' Erste Modulverteilerstufe
    ''' </summary>
    Public Property ModulverteilerStufe1() As Stufe.Modulverteiler
        Get
            Return Me.m_ModulverteilerStufe1
        End Get
        Set(ByVal value As Stufe.Modulverteiler)
            Me.m_ModulverteilerStufe1 = value
        End Set
    End Property

    ''' <summary>
    ''' Stufe mit DC-Optimierern bzw. Leistungsoptimierern
    ''' </summary>
    Public Property DCOptimierer() As Stufe.DCOptimierer
        Get
            Return Me.m_DCOptimierer
        End Get
        Set(ByVal value As Stufe.DCOptimierer)
            Me.m_DCOptimierer = value
        End Set
    End Property

    Public Property ModulverteilerStufe2() As Stufe.Modulverteiler
        Get
            Return Me.m_ModulverteilerStufe2
        End Get
        Set(ByVal value As Stufe.Modulverteiler)
            Me.m_ModulverteilerStufe2 = value
        End Set
    End Property

    Public Property AdapterStufe() As Stufe.Adapter
        Get
            Return Me.m_AdapterStufe
        End Get
        Set(ByVal value As Stufe.Adapter)
            Me.m_AdapterStufe = value
        End Set
    End Property

    ''' <summary>
    ''' True only when the first Y-connector stage exists, has a non-zero count, and has both its
    ''' plug and its socket part set. The second stage is not considered here.
    ''' </summary>
    Public ReadOnly Property sindYSteckereVorhanden As Boolean
        Get
            If Not Me.StufeYStecker1 Is Nothing Then
                If Me.StufeYStecker1.Anzahl <> 0 Then
                    If Not Me.StufeYStecker1.YSteckerStecker Is Nothing AndAlso _
                            Not Me.StufeYStecker1.YSteckerBuchse Is Nothing Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get

    End Property

    Public Property DCFreischalterStufe() As Stufe.Freischalter
        Get
            Return Me.m_DCFreischalterStufe
        End Get
        Set(ByVal value As Stufe.Freischalter)
            Me.m_DCFreischalterStufe = value
        End Set
    End Property

    Public Property Reduzierungskasten() As Stufe.Reduzierer
        Get
            Return Me.m_Reduzierungskasten
        End Get
        Set(ByVal value As Stufe.Reduzierer)
            Me.m_Reduzierungskasten = value
        End Set
    End Property

    'Gibt die Strangkoppelleitung für den Leistungsoptimierer an
    Public Property Strangkoppelleitung() As Stufe.StrangkoppelleitungStufe
        Get
            Return Me.m_Strangkoppelleitung
        End Get
        Set(ByVal value As Stufe.StrangkoppelleitungStufe)
            Me.m_Strangkoppelleitung = value
        End Set
    End Property

    Public Property ModulverteilerBenoetigt() As Boolean
        Get
            Return Me.m_ModulverteilerBenoetigt
        End Get
        Set(ByVal value As Boolean)
            Me.m_ModulverteilerBenoetigt = value
        End Set
    End Property

    ''' <summary>
    ''' Die Auslegung ist problemfrei und ohne Einschränkungen durch technische Probleme.
    ''' </summary>
    Public Property TechnischOK() As Boolean
        Get
            Return Me.m_TechnischOK
        End Get
        Set(ByVal value As Boolean)
            Me.m_TechnischOK = value
        End Set
    End Property

    ''' <summary>
    ''' Es liegt eine Warnung vor
    ''' </summary>
    Public Property Warnung() As Boolean
        Get
            Return Me.m_Warnung
        End Get
        Set(ByVal value As Boolean)
            Me.m_Warnung = value
        End Set
    End Property

    Public Property ACVerkabelung() As Galnelio.Interface.Elektrik.IStrecke
        Get
            Return Me.m_ACVerkabelung
        End Get
        Set(ByVal value As Galnelio.Interface.Elektrik.IStrecke)
            Me.m_ACVerkabelung = value
        End Set
    End Property

    Public Property CosPhi_Eingestellt() As Double
        Get
            Return Me.m_CosPhi_Eingestellt
        End Get
        Set(ByVal value As Double)
            Me.m_CosPhi_Eingestellt = value
        End Set
    End Property

    Public Property Kabelstrecke() As Galnelio.Interface.Elektrik.IVerkabelungStrecke
        Get
            Return Me.m_Kabelstrecke
        End Get
        Set(ByVal value As Galnelio.Interface.Elektrik.IVerkabelungStrecke)
            Me.m_Kabelstrecke = value
        End Set
    End Property

    ''' <summary>
    ''' Maximale Bestrahlungsleistung in Watt pro m²
    ''' </summary>
    Public Property LeistungsPeak_WproQm() As Double
        Get
            Return Me.m_LeistungsPeak_WproQm
        End Get
        Set(ByVal value As Double)
            Me.m_LeistungsPeak_WproQm = value
        End Set
    End Property

    Public Property IsSymetrisch() As Boolean
        Get
            Return Me.m_IsSymetrisch
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsSymetrisch = value
        End Set
    End Property

    Public Property FehlerMppSpannungMax() As Boolean
        Get
            Return Me.m_FehlerMppSpannungMax
        End Get
        Set(ByVal value As Boolean)
            Me.m_FehlerMppSpannungMax = value
        End Set
    End Property

    Public Property FehlerMaxStrom() As Boolean
        Get
            Return Me.m_FehlerMaxStrom
        End Get
        Set(ByVal value As Boolean)
            Me.m_FehlerMaxStrom = value
        End Set
    End Property

    ''' <summary>
    ''' Counts accessory items from the Y-connector and module-distributor stages. For example, 3
    ''' Y-connectors in stage 1, 1 in stage 2 and 2 distributors in stage 1 give 2*3 + 2*1 + 2 = 10.
    ''' Adapter, optimizer, disconnector, reducer and coupling-line stages are not counted.
    ''' </summary>
    Public Function berechneAnzahlZubehoer() As Integer

        Dim anzahlZubehoer As Integer = 0

        If Not Me.StufeYStecker1 Is Nothing Then
            ' Each Y-connector counts twice. A missing stage contributes zero instead of failing.
            anzahlZubehoer += 2 * Me.StufeYStecker1.Anzahl
        End If
        If Not Me.StufeYStecker2 Is Nothing Then
            anzahlZubehoer += 2 * Me.StufeYStecker2.Anzahl
        End If
        ' Module distributors count once per unit, unlike Y-connectors.
        If Not Me.ModulverteilerStufe1 Is Nothing Then
            anzahlZubehoer += Me.ModulverteilerStufe1.Anzahl
        End If
        If Not Me.ModulverteilerStufe2 Is Nothing Then
            anzahlZubehoer += Me.ModulverteilerStufe2.Anzahl
        End If

        Return anzahlZubehoer

    End Function


    'Das Leistungsverhältnis in Prozent wird berechnet
    Public Function getLeistungsverhaeltnis_prozent(ByVal p_IstStrangWechsleichterBeachten As Boolean, _
                                                    ByVal p_Neuberechnen As Boolean, _
                                                    ByVal p_VerschiebungsFaktor As Double) As Double

        ' Treats a cached ratio of zero or below as not yet computed. A positive cached value is
        ' returned unchanged unless p_Neuberechnen is True. That flag is also passed on to
        ' getGesamtPVLeistung_W, so a forced recompute refreshes the PV total too.
        If Me.m_Leistungsverhaeltnis_Prozent <= 0 OrElse p_Neuberechnen Then
            'Das Leistungsverhältnis in Prozent wird berechnet
            Me.m_Leistungsverhaeltnis_Prozent = (Me.getGesamtPVLeistung_W(p_Neuberechnen) / _
                                                Me.getACBezugsleistungFuerLV(p_VerschiebungsFaktor, _
                                                                             p_IstStrangWechsleichterBeachten)) * 100
        End If

        ' Example: 10,000 W of PV power over an AC reference of 8,000 W gives 10000 / 8000 * 100 =
        ' 125. Changing the displacement factor or the string-inverter flag alone does not update
        ' a cached positive value.
        Return Me.m_Leistungsverhaeltnis_Prozent

    End Function

    Public Function getLeistungsverhaeltnisDynamisch_Prozent(ByVal p_IstStrangWechsleichterBeachten As Boolean, _
                                                    ByVal p_Neuberechnen As Boolean, _
                                                    ByVal p_VerschiebungsFaktor As Double) As Double

        ' Same caching rule as the static ratio, but the numerator is the stored
        ' LeistungsPeak_WproQm instead of the summed PV power. For example, 900 over an AC
        ' reference of 4,500 gives 20. p_Neuberechnen only controls this cache here and does not
        ' touch the PV total.
        If Me.m_LeistungsverhaeltnisDynamisch_Prozent <= 0 OrElse p_Neuberechnen Then
            'Das Leistungsverhältnis in Prozent wird berechnet
            Me.m_LeistungsverhaeltnisDynamisch_Prozent = (Me.m_LeistungsPeak_WproQm / _
                                                Me.getACBezugsleistungFuerLV(p_VerschiebungsFaktor, _
                                                                             p_IstStrangWechsleichterBeachten)) * 100
        End If

        ' Returns the cached value unchanged when it is positive and no recompute was requested.
        Return Me.m_LeistungsverhaeltnisDynamisch_Prozent

    End Function

    ''' <summary>
    ''' Gibt die AC-Bezugsleistung des WR bezogen auf Verschiebefaktor und Wechselrichterbezugssystem
    ''' zurück
    ''' </summary>
    Public Function getACBezugsleistungFuerLV(ByVal p_VerschiebungsFaktor As Double, _
                                              ByVal p_IstStrangWechsleichterBeachten As Boolean) As Double

        ' Uses this instance's inverter, so Wechselrichter must be set before any ratio is
        ' computed.
        Return Verschaltung.getACBezugsleistungFuerLV(p_VerschiebungsFaktor, p_IstStrangWechsleichterBeachten, Me.Wechselrichter)

    End Function

    ''' <summary>
    ''' Gibt die AC-Bezugsleistung des WR bezogen auf Verschiebefaktor und Wechselrichterbezugssystem
    ''' zurück
    ''' </summary>
    Public Shared Function getACBezugsleistungFuerLV(ByVal p_VerschiebungsFaktor As Double, _
                                              ByVal p_IstStrangWechsleichterBeachten As Boolean, _
                                              ByVal p_Wechselrichter As Galnelio.Interface.Elektrik.IWechselrichter) As Double

        ' First choice is the inverter's own table from displacement factor to active power. It
        ' needs an exact key match on the Double, so 0.95 and a computed 0.9500001 are different
        ' keys.
        If p_Wechselrichter.CosPhiZuWirkleistung IsNot Nothing Then
            If p_Wechselrichter.CosPhiZuWirkleistung.ContainsKey(p_VerschiebungsFaktor) Then
                Return p_Wechselrichter.CosPhiZuWirkleistung(p_VerschiebungsFaktor)
            End If
        End If

        ' Second choice: the maximum AC apparent power scaled by the factor
        ' CosPhiHelper.lambdaWinkel returns for the displacement factor. With 5,000 VA and a
        ' factor of 0.9, for example, this gives 4,500.
        If p_Wechselrichter.PacMax_VA > 0 Then
            Return CDbl(p_Wechselrichter.PacMax_VA) * Global.Galnelio.Berechnung.Elektrik.CosPhiHelper.lambdaWinkel(p_VerschiebungsFaktor)
        End If

        ' Reached only when PacMax_VA is zero or negative. From here on, only the
        ' non-string-inverter path, which uses PacNenn_VA, can produce a positive result.
        If p_IstStrangWechsleichterBeachten Then
            If p_Wechselrichter.IstStrangWechselrichter Then
                Return CDbl(p_Wechselrichter.PacMax_VA) * Global.Galnelio.Berechnung.Elektrik.CosPhiHelper.lambdaWinkel(p_VerschiebungsFaktor)
            Else
                ' Uses the nominal AC power in place of the maximum, scaled by the same
                ' displacement-factor term.
                Return CDbl(p_Wechselrichter.PacNenn_VA) * Global.Galnelio.Berechnung.Elektrik.CosPhiHelper.lambdaWinkel(p_VerschiebungsFaktor)
            End If
        Else
            Return CDbl(p_Wechselrichter.PacMax_VA) * Global.Galnelio.Berechnung.Elektrik.CosPhiHelper.lambdaWinkel(p_VerschiebungsFaktor)
        End If

    End Function

    ''' <summary>
    ''' Gibt die gesamte PV Leistung in Wattpeak zurück
    ''' </summary>
    ''' <param name="p_Neuberechnen">False wenn der vorherige Wert verwendet werden soll und keine Neuberechnung stattfinden soll</param>
    ''' <returns>Die Summe der installierten PV Leistung in Wattpeak</returns>
    Public Function getGesamtPVLeistung_W(Optional ByVal p_Neuberechnen As Boolean = False) As Double
        Dim gesamtPVLeistung_W As Double
        Dim i As Integer
        Dim pvLeistung_W As Double

        ' A positive cached total is reused unless a recompute is forced. A total of zero is
        ' always recomputed.
        If Me.m_GesamtPVLeistung_W > 0 AndAlso Not p_Neuberechnen Then
            Return Me.m_GesamtPVLeistung_W
        End If

        gesamtPVLeistung_W = 0
        ' Walks the terminal array by index from 0 to its last element.
        For i = 0 To Me.ArrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) - 1

            ' Empty slots in the array are skipped and add nothing.
            If Not Me.ArrAnschlussklemmen.ArrAnschlussklemmen(i) Is Nothing Then

                ' Starts with the module count for this terminal. For example, 2 strings of 10
                ' modules give 20.
                pvLeistung_W = Me.ArrAnschlussklemmen.ArrAnschlussklemmen(i).AnzahlStrings * Me.ArrAnschlussklemmen.ArrAnschlussklemmen(i).AnzahlModuleProString

                ' A module set on the terminal takes precedence over the layout-wide PVModul. With
                ' 20 modules at 400 W the terminal adds 8,000 W. If neither module is set, the
                ' bare module count is added unscaled.
                If Not Me.ArrAnschlussklemmen.ArrAnschlussklemmen(i).PVModul Is Nothing Then
                    pvLeistung_W *= CDbl(Me.ArrAnschlussklemmen.ArrAnschlussklemmen(i).PVModul.Pmpp_W)
                ElseIf Not Me.PVModul Is Nothing Then
                    pvLeistung_W *= CDbl(Me.PVModul.Pmpp_W)
                End If

                gesamtPVLeistung_W += pvLeistung_W

            End If
        Next

        ' Stores the total for later calls. A total of zero leaves the cache effectively empty, so
        ' the next call recomputes.
        Me.m_GesamtPVLeistung_W = gesamtPVLeistung_W
        Return gesamtPVLeistung_W

    End Function

    ''' <summary>
    ''' Gibt an, ob eine symmetrische Einspeisung möglich ist.
    ''' </summary>
    Public Function istSymmetrischeEinspeisungTauglich() As Boolean
        ' The result is exactly istWr3PhasenGeraet. No other condition is checked.
        If Me.istWr3PhasenGeraet Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' True only when an inverter is set and it feeds into exactly three phases. Any other phase
    ''' count, or no inverter, gives False.
    ''' </summary>
    Public ReadOnly Property istWr3PhasenGeraet As Boolean
        Get
            If Me.Wechselrichter Is Nothing Then
                Return False
            Else
                ' IIf evaluates both of its arguments, which is harmless here because both are
                ' constants. The result is equivalent to the comparison itself.
                Return CBool(IIf(Me.Wechselrichter.AnzahlEinspeisePhasen = 3, True, False))
            End If
        End Get
    End Property


End Class
