Imports System.Xml.Serialization
Imports Galnelio.Helper
Imports Galnelio.Auslegung.Anschlussklemme

Partial Public Class Verschaltung
  Implements IXmlSerializable, [Interface].Strangverschaltung.IVerschaltung


  Public Function getGeneratorFlaecheDerInternerVerschaltungen(ByVal p_InternerVerschaltungsindex As Integer) As Double _
    Implements [Interface].Strangverschaltung.IVerschaltung.getGeneratorFlaecheDerInternerVerschaltungen
    Dim ergeb As Double = 0

    ' Missing or empty terminal data gives 0, the same as when no terminal matches.
    If Anschlussklemmen IsNot Nothing AndAlso Anschlussklemmen.Daten IsNot Nothing AndAlso Anschlussklemmen.Daten.GetLength(0) >= 1 Then
      For Each klemmat As Data In CType(Anschlussklemmen.Daten, Data())
        If klemmat IsNot Nothing Then
          If klemmat.InterneVerschaltungsindex = p_InternerVerschaltungsindex Then
            ' Example: 2 × 1.7 × 1.0 × 1000000 = 3400000.
            ergeb = ergeb + System.Convert.ToDouble(klemmat.Multiplikator * klemmat.PVModul.Laenge * klemmat.PVModul.Breite * 1000000)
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
    Dim anz As Integer = 0


    If NMultEinspeisung IsNot Nothing Then
      anz = anz + NMultEinspeisung.AnzahlDerGeraete
    End If
    If StrahlungssensorOderNull IsNot Nothing Then
      anz = anz + StrahlungssensorOderNull.AnzahlDerGeraete
    End If
    If WindsensorOderNull IsNot Nothing Then
      anz = anz + WindsensorOderNull.AnzahlDerGeraete
    End If
    If CtrlDiskreteSignaleOderNull IsNot Nothing Then
      anz = anz + CtrlDiskreteSignaleOderNull.AnzahlDerGeraete
    End If
    If CtrlGruKlimaNeuOderNull IsNot Nothing Then
      anz = anz + CtrlGruKlimaNeuOderNull.AnzahlDerGeraete
    End If
    If CtrlKunOderNull IsNot Nothing Then
      anz = anz + CtrlKunOderNull.AnzahlDerGeraete
    End If
    If ElektrLueftungOderNull IsNot Nothing Then
      anz = anz + ElektrLueftungOderNull.AnzahlDerGeraete
    End If

    Return anz
  End Function
  Public Function getGeneratorLeistungDerInternerVerschaltungen_kW(ByVal p_InternerVerschaltungsindex As Integer) As Double Implements [Interface].Strangverschaltung.IVerschaltung.getGeneratorLeistungDerInternerVerschaltungen_kW
    Dim ergeb As Double = 0

    If Anschlussklemmen IsNot Nothing AndAlso Anschlussklemmen.Daten IsNot Nothing AndAlso Anschlussklemmen.Daten.GetLength(0) >= 1 Then
      For Each klemmat As Data In CType(Anschlussklemmen.Daten, Data())
        If klemmat IsNot Nothing Then
          If klemmat.InterneVerschaltungsindex = p_InternerVerschaltungsindex Then
            ergeb = ergeb + System.Convert.ToDouble(((klemmat.Multiplikator * klemmat.PVModul.Pmpp) * 1000)) ' In Watt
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

    If Anschlussklemmen IsNot Nothing AndAlso Anschlussklemmen.Daten IsNot Nothing AndAlso Anschlussklemmen.Daten.GetLength(0) >= 1 Then
      For Each klemmat As Data In CType(Anschlussklemmen.Daten, Data())
        If klemmat IsNot Nothing Then
          If klemmat.MPPTIndex = p_MPPT Then
            ergeb = ergeb + System.Convert.ToDouble(((klemmat.Multiplikator * klemmat.PVModul.Pmpp) * 1000)) ' In Watt
          End If
        End If
      Next
    Else
      Return 0
    End If
    Return ergeb
  End Function

  Public Function getLeistungsverhaeltnis(ByVal p_InternerVerschaltungsindex As Integer, ByVal p_AnzahlVonBenutzetenLeistungsteilen As Integer, ByVal p_AnzahlVonLeistungsteilenGesamt As Integer, ByVal p_IstStrangWechsleichterBeachten As Boolean, ByVal p_CosPhi As Double) As Double Implements [Interface].Strangverschaltung.IVerschaltung.getLeistungsverhaeltnis
    Dim pdecl As Double
    Dim Leistungsverhaeltnis As Double = 0

    ' Without terminal data the ratio is 0, and Netzanschluss is never read.
    If Anschlussklemmen Is Nothing OrElse Anschlussklemmen.Daten Is Nothing OrElse Anschlussklemmen.Daten.GetLength(0) < 1 Then
      Return 0
    End If

    pdecl = System.Convert.ToDouble(Netzanschluss.PdeclStrang)
    ' A manual value above 0 always wins. Otherwise PdeclStrang is used only when the flag is
    ' set and the connection is a string inverter. Every other case uses PdeclGesamt.
    If Netzanschluss.PdeclManuell > 0 Then
      pdecl = System.Convert.ToDouble(Netzanschluss.PdeclManuell)
    ElseIf p_IstStrangWechsleichterBeachten Then
      If Netzanschluss.IstStrangWechselrichter Then
        pdecl = System.Convert.ToDouble(Netzanschluss.PdeclStrang)
      Else
        pdecl = System.Convert.ToDouble(Netzanschluss.PdeclGesamt)
      End If
    Else
      pdecl = System.Convert.ToDouble(Netzanschluss.PdeclGesamt)
    End If

    Leistungsverhaeltnis = getGeneratorLeistungDerInternerVerschaltungen_kW(p_InternerVerschaltungsindex) * 1000 / (pdecl * Math.Cos(p_CosPhi) / p_AnzahlVonLeistungsteilenGesamt * p_AnzahlVonBenutzetenLeistungsteilen)

    Return Leistungsverhaeltnis

  End Function

  Public Sub setASKDerInternenVerschaltung(p_InternerVerschaltungsindex As Integer, p_ASKIndex As Integer, _
                                             p_AnzahlStingsProASK As Integer, p_AnzahlModuleProStrang As Integer, p_ausrichtung As Double, p_neigung As Double, p_PVM As [Interface].Elektrik.IPVModul) Implements [Interface].Strangverschaltung.IVerschaltung.setASKDerInternenVerschaltung
    Dim askIndex As Integer = 0

    If Anschlussklemmen Is Nothing Then
      Return
    End If
    If Anschlussklemmen.Daten Is Nothing Then
      Return
    End If
    If Anschlussklemmen.Daten.GetLength(0) < 1 Then
      Return
    End If

    For Each klemmat As Data In CType(Anschlussklemmen.Daten, Data())
      If klemmat IsNot Nothing Then
        If klemmat.InterneVerschaltungsindex = p_InternerVerschaltungsindex Then
          ' askIndex is the zero-based position among non-null terminals of this internal
          ' circuit only. Only the first matching entry is changed. An index past the end
          ' changes nothing and reports nothing.
          If askIndex = p_ASKIndex Then
            klemmat.AnzahlStingsProASK = p_AnzahlStingsProASK
            klemmat.AnzahlModuleProStrang = p_AnzahlModuleProStrang
            klemmat.Neigung = p_neigung
            klemmat.Ausrichtung = p_ausrichtung
            ' The new module also changes the area and power sums for this circuit.
            klemmat.PVModul = p_PVM
            Return
          End If
          askIndex = askIndex + 1
        End If
      End If
    Next
  End Sub


End Class
