Partial Public Class Verschaltung : Implements System.Xml.Serialization.IXmlSerializable, Galnelio.Interface.Strangverschaltung.IVerschaltung

#Region "Methoden"

#Region "Modullisten"

    ''' <summary>Gibt das PV-Modul des angegebenen MPP-Trackers zurück</summary>
    ''' <param name="p_Mppt">MPP-Tracker</param>
    ''' <returns>Modul der ersten Anschlussklemme am MPP-Tracker, sonst das PV-Modul der Verschaltung</returns>
    Public Function getModule(p_Mppt As Integer) As Galnelio.Interface.Elektrik.IPVModul
        Dim p_PVModul As Galnelio.Interface.Elektrik.IPVModul = Nothing
        ' Only the inner terminal array is checked here. If it is missing, the result is Nothing,
        ' not the plant-level PVModul used as the fallback below.
        If ArrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then
            Return Nothing
        End If
        ' Terminals are searched in array order. The first non-empty terminal on the requested
        ' tracker decides the module, so a tracker with mixed modules reports only the first one.
        For i As Integer = 0 To (ArrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) - 1)
            If ArrAnschlussklemmen.ArrAnschlussklemmen(i) Is Nothing Then
                Continue For
            End If
            If ArrAnschlussklemmen.ArrAnschlussklemmen(i).Mppt = p_Mppt Then
                p_PVModul = CType(ArrAnschlussklemmen.ArrAnschlussklemmen(i).PVModul, Galnelio.Interface.Elektrik.IPVModul)
                Exit For
            End If
        Next

        ' If no terminal on this tracker carries a module, the module of the whole Verschaltung is
        ' returned instead.
        If p_PVModul IsNot Nothing Then
            Return p_PVModul
        End If
        Return PVModul
    End Function

    ''' <summary>Gibt die verschalteten Module inkl. Einzelmodulen</summary>
    ''' <returns>Liste aller Module, null, wenn es keine Module gibt</returns>
    Public Function getModulListe() As List(Of Galnelio.Interface.Elektrik.IPVModul) Implements Galnelio.Interface.Strangverschaltung.IVerschaltung.getModulListe
        Dim p_Result As New List(Of Galnelio.Interface.Elektrik.IPVModul)
        ' Nothing is returned only when the terminal array is missing. An array with only empty
        ' slots falls through to the fallback below.
        If ArrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then
            Return Nothing
        End If
        For i As Integer = 0 To (ArrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) - 1)
            If Not ArrAnschlussklemmen.ArrAnschlussklemmen(i) Is Nothing Then
                If p_Result.Count = 0 Then
                    p_Result.Add(ArrAnschlussklemmen.ArrAnschlussklemmen(i).PVModul)
                Else
                    ' Duplicates are detected by Artikelnummer, not by reference. Two module
                    ' objects with the same article number count once, and the first one in array
                    ' order is kept.
                    Dim Module_bereits_enthalten As Boolean = False
                    For Each module_in_Liste As Galnelio.Interface.Elektrik.IPVModul In p_Result
                        If module_in_Liste.Artikelnummer = ArrAnschlussklemmen.ArrAnschlussklemmen(i).PVModul.Artikelnummer Then
                            Module_bereits_enthalten = True
                        End If
                    Next
                    If Module_bereits_enthalten = False Then
                        p_Result.Add(ArrAnschlussklemmen.ArrAnschlussklemmen(i).PVModul)
                    End If
                End If
            End If
        Next

        ' If every slot was empty, the list holds just the plant-level PVModul, so callers get a
        ' list of one entry rather than an empty list.
        If p_Result Is Nothing OrElse p_Result.Count <= 0 Then
            p_Result.Add(PVModul)
        End If
        Return p_Result
    End Function

    ''' <summary>Get number of unterschiedlicher interner verschaltungen</summary>
    Public Function getAnzahlUnterschiedlicherInternerVerschaltungen() As Integer _
            Implements Galnelio.Interface.Strangverschaltung.IVerschaltung.getAnzahlUnterschiedlicherInternerVerschaltungen

        ''' Die interenen Verschaltungsnummern in ArrAnschlussklemmen auslesen, in eine Liste speichern
        ''' und am Ende die Anzahl zurückgeben.
        Dim p_Anzahl_interner_Verschaltungen As Integer = 0
        Dim p_Listeder_InternerVerschaltungen As New List(Of Integer)

        If ArrAnschlussklemmen Is Nothing OrElse ArrAnschlussklemmen.ArrAnschlussklemmen Is Nothing _
                OrElse ArrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) < 1 Then
            Return 0
        End If

        ''' Jedes Element von Anschlussklemmen betrachten
        For Each p_Element As Anschlussklemme.Data In ArrAnschlussklemmen.ArrAnschlussklemmen
            ''' Element nicht "Nothing"
            If p_Element IsNot Nothing Then

                ''' Ist die Anschlussnummer bereits in der Liste vorhanden da die Anschlussklemme als Verknüpfung
                ''' von An- und Abschlussklemmen mehrmals vorkommt
                If p_Listeder_InternerVerschaltungen.Contains(p_Element.InterneVerschaltungsIndex()) Then
                    Continue For
                Else
                    ''' interne Verschaltungsnummer in Liste
                    p_Listeder_InternerVerschaltungen.Add(p_Element.InterneVerschaltungsIndex())
                End If

            End If
        Next
        ''' Anzahl der unterschiedlichen internen Verschaltungen in Array von Anschlussklemmen 
        ''' Liste p_Listeder_InternerVerschaltungen enthält alle unterschiedlichen (interne Verschaltungsnummer)
        ''' Die Anzahl der Elemente der Liste p_Listeder_InternerVerschaltungen entspricht der gesuchten Anzahl
        p_Anzahl_interner_Verschaltungen = p_Listeder_InternerVerschaltungen.Count

        ''' Anzahl der unterschiedlichen internen Verschaltungen zurückgeben
        Return p_Anzahl_interner_Verschaltungen
    End Function

    ''' <summary>Get number of stränge an interner verschaltungen</summary>
    ''' <param name="p_InternerVerschaltungsindex">index of interner verschaltung</param>
    Public Function getAnzahlStaengeanInternerVerschaltungen(p_InternerVerschaltungsindex As Integer) As Integer _
                Implements Galnelio.Interface.Strangverschaltung.IVerschaltung.getAnzahlStaengeanInternerVerschaltungen

        Dim p_Anzahl As Integer = 0
        If ArrAnschlussklemmen Is Nothing OrElse ArrAnschlussklemmen.ArrAnschlussklemmen Is Nothing _
                OrElse ArrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) < 1 Then
            Return 0
        End If
        ' Every matching terminal adds its own string count, with no filtering of repeated
        ' entries. For example, three terminals of circuit 1 with 2 strings each give 6.
        For Each p_Element As Galnelio.Auslegung.Anschlussklemme.Data In ArrAnschlussklemmen.ArrAnschlussklemmen
            If p_Element Is Nothing Then
                Continue For
            End If

            If p_Element.InterneVerschaltungsIndex = p_InternerVerschaltungsindex Then
                'Anschlussklamme der intternen Verschaltung gefunden, wird zugehöriger Strang ermittelt
                p_Anzahl += p_Element.AnzahlStrings()
            End If
        Next

        Return p_Anzahl
    End Function


    ''' <summary>Get maximale number of stränge on interner verschaltung</summary>
    ''' <param name="p_InternerVerschaltungsindex">index of interner verschaltung</param>
    Public Function getAnzahlMaxStaengeanInternerVerschaltungen(p_InternerVerschaltungsindex As Integer) _
            As Integer Implements Galnelio.Interface.Strangverschaltung.IVerschaltung.getAnzahlMaxStaengeanInternerVerschaltungen

        Dim p_MaxAnzAnschlussklemmeProMppt As Integer = 0
        Dim p_Liste As New List(Of Integer)
        If ArrAnschlussklemmen Is Nothing OrElse ArrAnschlussklemmen.ArrAnschlussklemmen Is Nothing _
                OrElse ArrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) < 1 Then
            Return 0
        End If

        ' Only distinct per-tracker string counts are collected, because only the maximum is
        ' needed. For example, trackers with 3, 3 and 2 strings give the list {3, 2} and the
        ' result 3.
        For Each p_Element As Galnelio.Auslegung.Anschlussklemme.Data In ArrAnschlussklemmen.ArrAnschlussklemmen
            If p_Element IsNot Nothing Then
                If p_Element.InterneVerschaltungsIndex = p_InternerVerschaltungsindex Then
                    'Anschlussklemme der intternen Verschaltung gefunden, Anzahl an Strängen des MPP-Trackers merken
                    If p_Liste.Contains(getAnzahlStraengeAnMppt(p_Element.Mppt)) Then
                        Continue For
                    End If
                    p_Liste.Add(getAnzahlStraengeAnMppt(p_Element.Mppt))
                End If
            End If
        Next

        ' The start value 0 is also the result when no terminal belongs to the requested circuit.
        For Each p_Anzahl_Strang As Integer In p_Liste
            If p_Anzahl_Strang > p_MaxAnzAnschlussklemmeProMppt Then
                p_MaxAnzAnschlussklemmeProMppt = p_Anzahl_Strang
            End If
        Next

        Return p_MaxAnzAnschlussklemmeProMppt
    End Function


    ''' <summary>Get number of module pro string an interner verschaltung</summary>
    Public Function getAnzahlMoudelProStrangAnInternerVerschaltungen(p_InternerVerschaltungsindex As Integer) As Integer _
            Implements Galnelio.Interface.Strangverschaltung.IVerschaltung.getAnzahlMoudelProStrangAnInternerVerschaltungen

        If ArrAnschlussklemmen Is Nothing OrElse ArrAnschlussklemmen.ArrAnschlussklemmen Is Nothing _
                OrElse ArrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) < 1 Then
            Return 0
        End If
        ''' Anzahl der Module für einen Strang der internen Verschaltung auslesen
        For Each p_Element As Galnelio.Auslegung.Anschlussklemme.Data In ArrAnschlussklemmen.ArrAnschlussklemmen
            ' Only the first matching terminal is read. The value is correct for the whole circuit
            ' only if all its strings have the same length.
            If p_Element IsNot Nothing Then
                If p_Element.InterneVerschaltungsIndex = p_InternerVerschaltungsindex Then
                    ''' Anschlussklemme der internen Verschaltung gefunden
                    ''' Dann werden die Möuble des Strangs in Abhängigkeit von der verschalteten Spannung abgefragt
                    Return p_Element.AnzahlModuleProString()
                End If
            End If
        Next

        ' This is reached when no terminal belongs to the requested circuit.
        Return 0
    End Function

    ''' <summary>Get number of mpp tracker an interner verschaltungen</summary>
    ''' <param name="p_InternerVerschaltungsindex">the index of selected interner verschaltung</param>
    ''' <returns name="Integer">the number of mppt an interner Verschaltung</returns>
    Public Function getAnzahlMPPTAnInternerVerschaltungen(p_InternerVerschaltungsindex As Integer) As Integer _
            Implements Galnelio.Interface.Strangverschaltung.IVerschaltung.getAnzahlMPPTAnInternerVerschaltungen

        Dim p_mpptListeproInternerVerschaltung As New List(Of Integer)
        If ArrAnschlussklemmen Is Nothing OrElse ArrAnschlussklemmen.ArrAnschlussklemmen Is Nothing _
                OrElse ArrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) < 1 Then
            Return 0
        End If

        ''' alle Elemente durchlaufen
        For Each p_Element As Galnelio.Auslegung.Anschlussklemme.Data In ArrAnschlussklemmen.ArrAnschlussklemmen
            ' Tracker numbers are counted once each. For example, terminals on trackers 1, 1 and 2
            ' give 2.
            If p_Element Is Nothing Then Continue For

            ''' Suche nach interenVerschaltungsnummer
            If p_Element.InterneVerschaltungsIndex = p_InternerVerschaltungsindex Then
                ''' interneVerschaltungsnummer gefunden
                If Not p_mpptListeproInternerVerschaltung.Contains(p_Element.Mppt) Then
                    p_mpptListeproInternerVerschaltung.Add(p_Element.Mppt)
                End If
            End If
        Next
        Return p_mpptListeproInternerVerschaltung.Count
    End Function

    ''' <summary>Get module an interner verschaltung</summary>
    ''' <param name="p_InternerVerschaltungsindex">index of interner verschaltung</param>
    Public Function getPVModulAnInternerVerschaltungen(p_InternerVerschaltungsindex As Integer) As Galnelio.Interface.Elektrik.IPVModul _
            Implements Galnelio.Interface.Strangverschaltung.IVerschaltung.getPVModulAnInternerVerschaltungen

        If ArrAnschlussklemmen Is Nothing OrElse ArrAnschlussklemmen.ArrAnschlussklemmen Is Nothing _
                OrElse ArrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) < 1 Then
            Return Nothing
        End If

        For Each p_Element As Anschlussklemme.Data In ArrAnschlussklemmen.ArrAnschlussklemmen
            If p_Element Is Nothing Then
                Continue For
            End If

            ' The first matching terminal decides the module. Unlike getModule, there is no
            ' fallback to the plant-level PVModul, so an unknown circuit gives Nothing.
            If p_Element.InterneVerschaltungsIndex = p_InternerVerschaltungsindex Then
                ''' Anschlussklemme der gesuchten internen Verschaltung wurde gefunden
                ''' Modul der Anschlussklemmen zurückgeben
                Return CType(p_Element.PVModul, Galnelio.Interface.Elektrik.IPVModul)

            End If
        Next
        ''' interneVerschaltungsnummer nicht vorhanden und nicht gefunden
        Return Nothing
    End Function
#End Region

    ''' <summary>
    ''' Prüft ob die Verschaltung in allen Möglichkeiten gleich verschaltet ist.
    ''' Z.B. hat Tracker 1 drei Strings á 20 module und Tracker 2 drei Straings á 20 module.
    ''' In diesem Fall wird der Ausgang True geliefert. 
    ''' </summary>
    Public Function IstVerschaltungGleichVerschalten() As Boolean Implements Galnelio.Interface.Strangverschaltung.IVerschaltung.IstVerschaltungGleichVerschalten
        Dim p_IstGleichVerschaltet As Boolean = False
        ' The result is exactly that of SindalleStraengegleichlangUndalleModuleGleich, including
        ' True when no terminal is in use.
        p_IstGleichVerschaltet = Me.SindalleStraengegleichlangUndalleModuleGleich()
        Return p_IstGleichVerschaltet
    End Function


    ''' <summary>
    ''' Sind alle Stränge gleich lang und das alle Module in der Verschaltung vom selben Typ
    ''' sind.
    ''' </summary>
    Public Function SindalleStraengegleichlangUndalleModuleGleich() As Boolean
        ''' vergleichen ob Module gleich sind 
        Dim pAnzahlModuleproStrang As Integer
        Dim pModul1 As Galnelio.Interface.Elektrik.IPVModul
        Dim pErsteAnschlussklemme As Boolean

        ' Only a missing or empty array gives False here. An array with no used terminal passes
        ' the loop and returns True.
        If ArrAnschlussklemmen Is Nothing OrElse ArrAnschlussklemmen.ArrAnschlussklemmen Is Nothing _
                OrElse ArrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) < 1 Then
            Return False
        End If

        pAnzahlModuleproStrang = 0
        pModul1 = Nothing
        pErsteAnschlussklemme = True

        'auf alle pv-Module durchlaufen
        For Each pAnschlussklemme As Galnelio.Auslegung.Anschlussklemme.Data In ArrAnschlussklemmen.ArrAnschlussklemmen
            If pAnschlussklemme Is Nothing Then
                Continue For
            End If
            ''Wenn der Anschluss nicht belegt ist? 
            If pAnschlussklemme.getAnzahlModule <= 0 Then
                Continue For
            End If

            ' The first used terminal becomes the reference for string length and module type.
            ' Every later used terminal is compared against it.
            If pErsteAnschlussklemme Then
                pErsteAnschlussklemme = False
                pAnzahlModuleproStrang = pAnschlussklemme.AnzahlModuleProString
                pModul1 = CType(pAnschlussklemme.PVModul, Galnelio.Interface.Elektrik.IPVModul)
                Continue For
            End If

            'prüfen ob alle Anzahl der Stränge gleich ist?
            If pAnzahlModuleproStrang <> pAnschlussklemme.AnzahlModuleProString Then
                Return False
            End If

            ''überprüfen ob alle module vom Typ her gleich sind 
            If pModul1.Artikelnummer <> pAnschlussklemme.PVModul.Artikelnummer Then
                Return False
            End If
        Next

        ' This is reached when all used terminals match the reference, or when there is no used
        ' terminal at all.
        Return True
    End Function

#End Region


End Class
