' Serializes a Verschaltung into flat XML content. Computed results and flags come first as one
' element each, then each attached component goes into its own wrapper element, filled by that
' component's own WriteXml. Components that are Nothing are left out entirely, so every wrapper
' element is optional for a reader. Four of the wrappers also record the component's runtime type
' in a Typ attribute, so a reader can create the concrete subclass.
Imports System.Xml
Imports System.Xml.Serialization
Imports Galnelio.Helper
Imports Galnelio.Berechnung
Imports Galnelio.[Interface]
Imports Galnelio.[Interface].Strangverschaltung
Imports Galnelio.[Interface].Elektrik

Partial Public Class Verschaltung
    Implements IXmlSerializable, IVerschaltung

#Region " Properties "

#End Region

#Region " Properties für die Berechnung "

#End Region

    ''' <summary>
    ''' Under the IXmlSerializable contract, the caller opens and closes the enclosing element, so
    ''' this method writes only inner content. Elements always appear in the order listed here.
    ''' </summary>
    Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        ' Double2String writes each Double in XmlConvert's culture-independent form, so the
        ' file reads the same on a machine with another decimal separator.
        writer.WriteElementString("EnergieErtrag_kWh", Double2String(Me.m_EnergieErtrag_kWh))
        writer.WriteElementString("PerformanceRatio_Prozent", Double2String(Me.m_PerformanceRatio_prozent))
        writer.WriteElementString("SolarLeistung", Double2String(Me.m_SolarLeistung))
        ' These values go through CStr rather than Double2String. Their text therefore follows
        ' VB's default conversion for whatever type each field holds.
        writer.WriteElementString("ModulverteilerBenoetigt", CStr(Me.m_ModulverteilerBenoetigt))
        writer.WriteElementString("TechnischOK", CStr(Me.m_TechnischOK))
        writer.WriteElementString("Warnung", CStr(Me.m_Warnung))
        writer.WriteElementString("CosPhiEingestellt", Double2String(Me.m_CosPhi_Eingestellt))
        writer.WriteElementString("EnergieErtragSpezifisch_Gedaempft_kWhProkWp", Double2String(Me.m_EnergieErtragSpezifisch_Gedaempft_kWhProkWp))
        writer.WriteElementString("EnergieErtrag_Gedaempft_kWh", Double2String(Me.m_EnergieErtrag_Gedaempft_kWh))
        writer.WriteElementString("PerformanceRatio_Gedaempft_Prozent", Double2String(Me.m_PerformanceRatio_Gedaempft_prozent))
        writer.WriteElementString("EnergieErtragSpezifisch_kWhProkWp", Double2String(Me.m_EnergieErtragSpezifisch_kWhProkWp))
        ' The tag name differs from the field it carries (m_LeistungsPeak_WproQm). Reading code
        ' must match the tag, not the field name.
        writer.WriteElementString("MaxModulAnzahlPvWattPeek_WproQm", Double2String(Me.m_LeistungsPeak_WproQm))
        writer.WriteElementString("IsSymetrisch", CStr(Me.m_IsSymetrisch))
        writer.WriteElementString("FehlerMaxStrom", CStr(Me.m_FehlerMaxStrom))
        writer.WriteElementString("FehlerMppSpannungMax", CStr(Me.m_FehlerMppSpannungMax))
        ' The string is written unconverted. XmlWriter escapes any markup characters in it.
        writer.WriteElementString("ArtikelnummerValue", Me.m_ArtikelnummerPvSpeicher)

        ' Each component follows the same pattern: open a wrapper, let the component write its
        ' inner XML, then close the wrapper. Skipping a null component means no empty wrapper is
        ' emitted.
        If Me.m_Strangkoppelleitung IsNot Nothing Then
            writer.WriteStartElement("Strangkoppelleitung")
            Me.m_Strangkoppelleitung.WriteXml(writer)
            writer.WriteEndElement()
        End If

        If Me.m_ModulverteilerStufe1 IsNot Nothing Then
            ' The two Modulverteiler levels use the short tags "k" and "k2". These must stay in
            ' step with whatever reads them back.
            writer.WriteStartElement("k")
            Me.m_ModulverteilerStufe1.WriteXml(writer)
            writer.WriteEndElement()
        End If

        If Me.m_ModulverteilerStufe2 IsNot Nothing Then
            writer.WriteStartElement("k2")
            Me.m_ModulverteilerStufe2.WriteXml(writer)
            writer.WriteEndElement()
        End If

        If Me.m_DCFreischalterStufe IsNot Nothing Then
            writer.WriteStartElement("DCFreischalter")
            Me.m_DCFreischalterStufe.WriteXml(writer)
            writer.WriteEndElement()
        End If

        If Me.m_PVModul IsNot Nothing Then
            writer.WriteStartElement("PVModulXK1")
            ' The Typ attribute is written before the component adds any child content. XmlWriter
            ' only accepts attributes while the start tag is still open, so writing it after the
            ' component's WriteXml would throw.
            writer.WriteAttributeString("Typ", Me.m_PVModul.GetType().AssemblyQualifiedName)
            Me.m_PVModul.WriteXml(writer)
            writer.WriteEndElement()
        End If

        If Me.m_Reduzierungskasten IsNot Nothing Then
            writer.WriteStartElement("Reduzierer")
            Me.m_Reduzierungskasten.WriteXml(writer)
            writer.WriteEndElement()
        End If

        If Me.m_Verkabelung IsNot Nothing Then
            writer.WriteStartElement("Verkabelung")
            Me.m_Verkabelung.WriteXml(writer)
            writer.WriteEndElement()
        End If

        If Me.m_ACVerkabelung IsNot Nothing Then
            writer.WriteStartElement("ACVerkabelung")
            ' Same as for PVModul: the runtime type is stored so that a subclass instance can be
            ' told apart from the declared type.
            writer.WriteAttributeString("Typ", Me.m_ACVerkabelung.GetType().AssemblyQualifiedName)
            Me.m_ACVerkabelung.WriteXml(writer)
            writer.WriteEndElement()
        End If

        If Me.m_Wechselrichter IsNot Nothing Then
            writer.WriteStartElement("WechselrichterAC")
            ' The inverter also carries its assembly-qualified type name. Renaming or moving that
            ' class changes the text stored in existing files.
            writer.WriteAttributeString("Typ", Me.m_Wechselrichter.GetType().AssemblyQualifiedName)
            Me.m_Wechselrichter.WriteXml(writer)
            writer.WriteEndElement()
        End If

        If Me.m_YSteckerStufe1 IsNot Nothing Then
            writer.WriteStartElement("YSteckerStufe1")
            Me.m_YSteckerStufe1.WriteXml(writer)
            writer.WriteEndElement()
        End If

        If Me.m_YSteckerStufe2 IsNot Nothing Then
            writer.WriteStartElement("YSteckerStufe2")
            Me.m_YSteckerStufe2.WriteXml(writer)
            writer.WriteEndElement()
        End If

        If Me.m_AdapterStufe IsNot Nothing Then
            writer.WriteStartElement("Adapter")
            Me.m_AdapterStufe.WriteXml(writer)
            writer.WriteEndElement()
        End If

        If Me.m_arrAnschlussklemmen IsNot Nothing Then
            ' The whole terminal collection goes under a single wrapper, and its own WriteXml
            ' writes the individual entries.
            writer.WriteStartElement("IdmAnschlussklemmeValue")
            Me.m_arrAnschlussklemmen.WriteXml(writer)
            writer.WriteEndElement()
        End If

        If Me.m_Kabelstrecke IsNot Nothing Then
            writer.WriteStartElement("Kabelstrecke")
            ' Kabelstrecke is the last of the four components written with a Typ attribute.
            writer.WriteAttributeString("Typ", Me.m_Kabelstrecke.GetType().AssemblyQualifiedName)
            Me.m_Kabelstrecke.WriteXml(writer)
            writer.WriteEndElement()
        End If

        If Me.m_DCOptimierer IsNot Nothing Then
            ' The tag uses the spelling "DCOptimizer" while the field is m_DCOptimierer. Keep the
            ' tag unchanged for compatibility with files already written.
            writer.WriteStartElement("DCOptimizer")
            Me.m_DCOptimierer.WriteXml(writer)
            writer.WriteEndElement()
        End If
    End Sub

End Class
