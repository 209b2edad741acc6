Imports System.Xml.Serialization
Imports Galnelio.Helper
Imports Galnelio.Auslegung.Anschlussklemme

Partial Public Class Verschaltung
  Implements IXmlSerializable, [Interface].Strangverschaltung.IVerschaltung


  ''' <summary>
  ''' Derives sums from the terminal array m_arrAnschlussklemmen of one Verschaltung: module area
  ''' and module power per internal circuit, module power per MPP tracker, and a count of peripheral
  ''' devices held in separate fields. Each summing method skips Nothing slots and returns 0 when
  ''' the array is missing or empty. getLeistungsverhaeltnis calls the power sum per internal
  ''' circuit and divides it by a share of a reference power. setASKDerInternenVerschaltung rewrites
  ''' one terminal in place, so area and power sums taken before that call no longer match the
  ''' terminals.
  ''' </summary>
  Public Function getGeneratorFlaecheDerInternerVerschaltungen(ByVal p_InternerVerschaltungsindex As Integer) As Double _
    Implements [Interface].Strangverschaltung.IVerschaltung.getGeneratorFlaecheDerInternerVerschaltungen
    Dim ergeb As Double = 0

    ' Missing or empty terminal data gives 0, the same as when no terminal matches.
    If Me.m_arrAnschlussklemmen IsNot Nothing AndAlso Me.m_arrAnschlussklemmen.ArrAnschlussklemmen IsNot Nothing AndAlso Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then
      ' Nothing slots are skipped. A terminal with 0 modules still matches its circuit but adds 0.
      For Each klemme As Anschlussklemme.Data In Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
        If klemme IsNot Nothing Then
          ' The index compared here is the numbering that SindMaxUnterschiedlicheStraengeEnthalten
          ' or SetzteInternenVerschaltungsindexGleich writes into the terminals.
          If klemme.InterneVerschaltungsindex = p_InternerVerschaltungsindex Then
            ' Example: 2 × 1.7 × 1.0 × 1000000 = 3400000.
            ergeb = ergeb + System.Convert.ToDouble(klemme.getAnzahlModule * klemme.PVModul.Laenge_mm * klemme.PVModul.Breite_mm * 1000000)
          End If
        End If
      Next
    Else
      Return 0
    End If
    Return ergeb
  End Function
  ''' <summary>
  ''' Devices left as Nothing add nothing, so the count may be 0.
  ''' </summary>
  Public Function getAnzahlPereferieGeraete() As Integer Implements [Interface].Strangverschaltung.IVerschaltung.getAnzahlPereferieGeraete
    ' Sums Anzahl over seven separately held fields. For example, values 2, 1 and 3 in three
    ' fields, with the other four left as Nothing, give 6.
    Dim anz As Integer = 0


    If m_YSteckerStufe1 IsNot Nothing Then
      anz = anz + m_YSteckerStufe1.Anzahl
    End If
    If m_YSteckerStufe2 IsNot Nothing Then
      anz = anz + m_YSteckerStufe2.Anzahl
    End If
    If m_ModulverteilerStufe1 IsNot Nothing Then
      anz = anz + m_ModulverteilerStufe1.Anzahl
    End If
    If m_ModulverteilerStufe2 IsNot Nothing Then
      anz = anz + m_ModulverteilerStufe2.Anzahl
    End If
    If m_DCFreischalterStufe IsNot Nothing Then
      anz = anz + m_DCFreischalterStufe.Anzahl
    End If
    If m_AdapterStufe IsNot Nothing Then
      anz = anz + m_AdapterStufe.Anzahl
    End If
    If m_Reduzierungskasten IsNot Nothing Then
      anz = anz + m_Reduzierungskasten.Anzahl
    End If

    Return anz
  End Function
  Public Function getGeneratorLeistungDerInternerVerschaltungen_kW(ByVal p_InternerVerschaltungsindex As Integer) As Double Implements [Interface].Strangverschaltung.IVerschaltung.getGeneratorLeistungDerInternerVerschaltungen_kW
    Dim ergeb As Double = 0

    If Me.m_arrAnschlussklemmen IsNot Nothing AndAlso Me.m_arrAnschlussklemmen.ArrAnschlussklemmen IsNot Nothing AndAlso Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then
      For Each klemme As Anschlussklemme.Data In Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
        If klemme IsNot Nothing Then
          If klemme.InterneVerschaltungsindex = p_InternerVerschaltungsindex Then
            ' Each matching terminal adds getAnzahlModule × Pmpp_W × 1000. For example, 20 modules
            ' with a Pmpp_W of 400 add 8000000.
            ergeb = ergeb + System.Convert.ToDouble(((klemme.getAnzahlModule * klemme.PVModul.Pmpp_W) * 1000)) ' In Watt
          End If
        End If
      Next
    Else
      Return 0
    End If
    Return ergeb

  End Function
  Public Function getGeneratorLeistungAnMppt_kW(ByVal p_MPPT As Integer) As Double Implements [Interface].Strangverschaltung.IVerschaltung.getGeneratorLeistungAnMppt_kW
    Dim ergeb As Double = 0

    If Me.m_arrAnschlussklemmen IsNot Nothing AndAlso Me.m_arrAnschlussklemmen.ArrAnschlussklemmen IsNot Nothing AndAlso Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then
      For Each klemme As Anschlussklemme.Data In Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
        If klemme IsNot Nothing Then
          ' Terminals are picked by MPPT here, not by internal circuit, so one tracker's sum can
          ' include terminals of several internal indices.
          If klemme.MPPT = p_MPPT Then
            ergeb = ergeb + System.Convert.ToDouble(((klemme.getAnzahlModule * klemme.PVModul.Pmpp_W) * 1000)) ' In Watt
          End If
        End If
      Next
    Else
      Return 0
    End If
    Return ergeb
  End Function

  ''' <summary>
  ''' The result is the circuit's power sum × 1000, divided by the reference power after it is
  ''' scaled by p_CosPhi and by the share p_AnzahlVonBenutzetenLeistungsteilen /
  ''' p_AnzahlVonLeistungsteilenGesamt.
  ''' </summary>
  Public Function getLeistungsverhaeltnis(ByVal p_InternerVerschaltungsindex As Integer, ByVal p_AnzahlVonBenutzetenLeistungsteilen As Integer, ByVal p_AnzahlVonLeistungsteilenGesamt As Integer, ByVal p_IstStrangWechsleichterBeachten As Boolean, ByVal p_CosPhi As Double) As Double Implements [Interface].Strangverschaltung.IVerschaltung.getLeistungsverhaeltnis
    Dim bezugsleistung As Double
    Dim Leistungsverhaeltnis As Double = 0

    ' Without terminal data the ratio is 0, and Netzanschluss is never read.
    If Me.m_arrAnschlussklemmen Is Nothing OrElse Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing OrElse Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) < 1 Then
      Return 0
    End If

    bezugsleistung = System.Convert.ToDouble(Me.Wechselrichter.PacNenn_VA)
    ' A manual value above 0 always wins. Otherwise PdeclStrang is used only when the flag is
    ' set and the connection is a string inverter. Every other case uses PdeclGesamt.
    If My.Settings.Bezugsleistung_W > 0 Then
      bezugsleistung = System.Convert.ToDouble(My.Settings.Bezugsleistung_W)
    ElseIf p_IstStrangWechsleichterBeachten Then
      ' With the flag set, a string inverter uses PacNenn_VA as the reference. Any other inverter
      ' uses PdcNenn_W, the same value as the branch without the flag.
      If Me.Wechselrichter.istStrangWechselrichter Then
        bezugsleistung = System.Convert.ToDouble(Me.Wechselrichter.PacNenn_VA)
      Else
        bezugsleistung = System.Convert.ToDouble(Me.Wechselrichter.PdcNenn_W)
      End If
    Else
      bezugsleistung = System.Convert.ToDouble(Me.Wechselrichter.PdcNenn_W)
    End If

    ' Example: a power sum of 6, a reference of 10000, p_CosPhi 1 and 1 of 2 parts used give 6 ×
    ' 1000 / (10000 × 1 / 2 × 1) = 6000 / 5000 = 1.2.
    Leistungsverhaeltnis = getGeneratorLeistungDerInternerVerschaltungen_kW(p_InternerVerschaltungsindex) * 1000 / (bezugsleistung * p_CosPhi / p_AnzahlVonLeistungsteilenGesamt * p_AnzahlVonBenutzetenLeistungsteilen)

    Return Leistungsverhaeltnis

  End Function

  ''' <summary>
  ''' Changes the p_ASKIndex-th terminal of one internal circuit by setting properties on the
  ''' terminal object already in the array, so the slot itself is not replaced.
  ''' </summary>
  Public Sub setASKDerInternenVerschaltung(p_InternerVerschaltungsindex As Integer, p_ASKIndex As Integer, _
                                             p_AnzahlStingsProASK As Integer, p_AnzahlModuleProStrang As Integer, p_ausrichtung As Double, p_neigung As Double, p_PVM As [Interface].Elektrik.IPVModul) Implements [Interface].Strangverschaltung.IVerschaltung.setASKDerInternenVerschaltung
    Dim askIndex As Integer = 0

    ' A missing or empty assignment returns at once, with no change and no signal to the caller.
    If Me.m_arrAnschlussklemmen Is Nothing Then
      Return
    End If
    If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then
      Return
    End If
    If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) < 1 Then
      Return
    End If

    For Each klemme As Anschlussklemme.Data In Me.m_arrAnschlussklemmen.ArrAnschlussklemmen
      If klemme IsNot Nothing Then
        If klemme.InterneVerschaltungsindex = p_InternerVerschaltungsindex Then
          ' askIndex is the zero-based position among non-null terminals of this internal
          ' circuit only. Only the first matching entry is changed. An index past the end
          ' changes nothing and reports nothing.
          If askIndex = p_ASKIndex Then
            klemme.AnzahlStrings = p_AnzahlStingsProASK
            klemme.AnzahlModuleProString = p_AnzahlModuleProStrang
            klemme.Neigung = p_neigung
            klemme.Ausrichtung = p_ausrichtung
            ' The new module also changes the area and power sums for this circuit.
            klemme.PVModul = p_PVM
            Return
          End If
          ' The counter only advances for terminals of the requested circuit. For example, with
          ' circuit indices 0, 1, 1 and p_ASKIndex 1, the third terminal is the one changed.
          askIndex = askIndex + 1
        End If
      End If
    Next
  End Sub


End Class
