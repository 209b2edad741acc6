' Distributes a number of strings over the terminals of this Verschaltung that share one internal
' circuit index, and reads data for an index back from those terminals. Every method works on the
' shared terminal array m_arrAnschlussklemmen.ArrAnschlussklemmen. Each one skips Nothing entries
' and treats a missing or empty array as having no terminals.
' VerteileStringsAufMPPTDerInternenVerschaltung writes string count, modules per string, tilt,
' orientation and module into the matching terminals. The get functions read tilt or orientation
' from the first matching terminal, count matching terminals or distinct indices, or list every
' index present as text.
Imports System.Xml.Serialization
Imports Galnelio.Interface.Strangverschaltung
Imports Galnelio.Interface.Elektrik

Partial Public Class Verschaltung
    Implements IXmlSerializable, IVerschaltung

    ''' <summary>
    '''     Verteile eine Anzahl Strings auf eine Verschaltung
    ''' </summary>
    ''' <param name="p_InternerVerschaltungsindex">Verschaltungsindex (--> Anlage.IntVerschaltung)</param>
    ''' <param name="p_AnzahlStings">anzahl Strings</param>
    ''' <param name="p_AnzahlModuleProStrang">Anzahl Module je Strang</param>
    ''' <param name="p_ausrichtung">Ausrichtung</param>
    ''' <param name="p_neigung">Neigung</param>
    ''' <param name="p_PVM">1 PV Modul</param>
    ''' <remarks>für Ost West Dach</remarks>
    Public Sub VerteileStringsAufMPPTDerInternenVerschaltung(p_InternerVerschaltungsindex As Integer, p_AnzahlStings As Integer, p_AnzahlModuleProStrang As Integer, _
                                                             p_ausrichtung As Double, p_neigung As Double, p_PVM As IPVModul) _
                                                             Implements IVerschaltung.VerteileStringsAufMPPTDerInternenVerschaltung

        ' ListStringsJeMPPT collects distinct internal indices, but only terminals equal to
        ' p_InternerVerschaltungsindex are added, so it ends up holding either nothing or that
        ' single index.
        Dim ListStringsJeMPPT As List(Of Integer)
        Dim ListAnzahlModuleJeMPPT As List(Of Integer)
        Dim AnzahlModuleJeString As Integer
        Dim Rest As Integer
        Dim objASK As Anschlussklemme.Data

        ' A missing, Nothing or empty terminal array leaves every terminal unchanged, as does an
        ' index that no terminal carries, because ListStringsJeMPPT then stays empty.
        If Not Me.m_arrAnschlussklemmen Is Nothing Then

            If Not Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then

                If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then

                    ListStringsJeMPPT = New List(Of Integer)

                    'loope über alle ASK --> nehme die, die die interne Verschaltungsindex ist
                    For Each objASK In Me.m_arrAnschlussklemmen.ArrAnschlussklemmen

                        If Not objASK Is Nothing Then
                            If objASK.InterneVerschaltungsIndex = p_InternerVerschaltungsindex Then
                                If Not ListStringsJeMPPT.Contains(objASK.InterneVerschaltungsIndex) Then
                                    ListStringsJeMPPT.Add(objASK.InterneVerschaltungsIndex)
                                End If
                            End If
                        End If

                    Next

                    If ListStringsJeMPPT.Count <> 0 Then

                        ' Splits p_AnzahlStings evenly over the list entries and hands the
                        ' remainder out one at a time below. With the single entry collected
                        ' above, Rest is 0 and the quotient equals p_AnzahlStings, e.g. 7 strings
                        ' give one entry of 7.
                        Rest = p_AnzahlStings Mod ListStringsJeMPPT.Count

                        'Anzahl Strings minus Rest / anzahl der Strings je MPPT um Anzahl der Strings zu erhalten
                        AnzahlModuleJeString = CInt((p_AnzahlStings - Rest) / ListStringsJeMPPT.Count)

                        ListAnzahlModuleJeMPPT = Nothing

                        ' Builds one string count per list entry; the first Rest entries get one
                        ' extra string, so the counts sum to p_AnzahlStings.
                        For indexListe As Integer = 0 To ListStringsJeMPPT.Count - 1

                            If ListAnzahlModuleJeMPPT Is Nothing Then
                                ListAnzahlModuleJeMPPT = New List(Of Integer)
                            End If

                            If Rest > 0 Then
                                ListAnzahlModuleJeMPPT.Add(AnzahlModuleJeString + 1)
                                Rest = Rest - 1
                            Else
                                ListAnzahlModuleJeMPPT.Add(AnzahlModuleJeString)
                            End If

                        Next

                        'verteile die Module
                        For mppt As Integer = 0 To Me.Wechselrichter.ListMPPTracker.Count - 1

                            ' Each tracker pass rewrites all matching terminals, whichever tracker
                            ' is current, so the values left after the loop are those computed
                            ' from the last tracker in ListMPPTracker. An empty tracker list
                            ' writes nothing at all.
                            For indexListe As Integer = 0 To ListAnzahlModuleJeMPPT.Count - 1

                                ' The number of inputs of the tracker must be nonzero, because the
                                ' Mod below divides by it.
                                Dim AnzahlEingaenge As Integer = Me.Wechselrichter.ListMPPTracker(mppt).AnzahlAnschlussklemmen

                                Dim RestStrings As Integer = ListAnzahlModuleJeMPPT(indexListe) Mod AnzahlEingaenge

                                ' Subtracting the remainder makes the numerator an exact multiple,
                                ' so the floating division inside CInt yields the integer
                                ' quotient. Example: 7 strings on 3 inputs give RestStrings 1 and
                                ' 2 strings per terminal.
                                AnzahlModuleJeString = CInt((ListAnzahlModuleJeMPPT(indexListe) - RestStrings) / AnzahlEingaenge)

                                ' With fewer strings than inputs the quotient would be 0; instead
                                ' each terminal takes one string until they run out, e.g. 2
                                ' strings on 3 inputs give 1, 1, 0.
                                If ListAnzahlModuleJeMPPT(indexListe) < AnzahlEingaenge Then
                                    RestStrings = 0
                                    AnzahlModuleJeString = 1
                                End If

                                ' VerbleibendeStrings counts the strings not yet placed. With
                                ' fewer matching terminals than inputs some strings stay unplaced,
                                ' e.g. 7 strings, 3 inputs and 2 terminals place only 3 + 2.
                                Dim VerbleibendeStrings As Integer = ListAnzahlModuleJeMPPT(indexListe)

                                'durchlaufe alle ASK
                                For Each objKlemme As Anschlussklemme.Data In Me.m_arrAnschlussklemmen.ArrAnschlussklemmen

                                    If Not objKlemme Is Nothing Then

                                        If objKlemme.InterneVerschaltungsIndex = p_InternerVerschaltungsindex Then

                                            ' Always true once the previous condition holds, since
                                            ' the list entry is the requested index itself.
                                            If ListStringsJeMPPT(indexListe) = objKlemme.InterneVerschaltungsIndex Then

                                                If VerbleibendeStrings > 0 Then

                                                    ' Terminals are served in array order, and the first
                                                    ' RestStrings of them get one extra string. Tracing
                                                    ' 7 strings on 3 inputs gives 3, then 2, then 2,
                                                    ' leaving 0 remaining.
                                                    If RestStrings > 0 Then
                                                        objKlemme.AnzahlStrings = AnzahlModuleJeString + 1
                                                        objKlemme.AnzahlModuleProString = p_AnzahlModuleProStrang
                                                        objKlemme.Neigung = p_neigung
                                                        objKlemme.Ausrichtung = p_ausrichtung
                                                        objKlemme.PVModul = p_PVM
                                                        RestStrings = RestStrings - 1
                                                        VerbleibendeStrings = VerbleibendeStrings - (AnzahlModuleJeString + 1)
                                                    Else
                                                        objKlemme.AnzahlStrings = AnzahlModuleJeString
                                                        objKlemme.AnzahlModuleProString = p_AnzahlModuleProStrang
                                                        objKlemme.Neigung = p_neigung
                                                        objKlemme.Ausrichtung = p_ausrichtung
                                                        objKlemme.PVModul = p_PVM
                                                        VerbleibendeStrings = VerbleibendeStrings - AnzahlModuleJeString
                                                    End If

                                                Else
                                                    ' Terminals reached after all strings are placed get
                                                    ' 0 strings, overwriting any earlier count, but
                                                    ' still receive module count, tilt, orientation and
                                                    ' module like the others.
                                                    objKlemme.AnzahlStrings = 0
                                                    objKlemme.AnzahlModuleProString = p_AnzahlModuleProStrang
                                                    objKlemme.Neigung = p_neigung
                                                    objKlemme.Ausrichtung = p_ausrichtung
                                                    objKlemme.PVModul = p_PVM
                                                End If

                                            End If

                                        End If

                                    End If

                                Next

                            Next

                        Next

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Neigung für diese interne Verschaltung
    ''' </summary>
    ''' <param name="p_InternerVerschaltungsindex">Index der internen Verschaltung</param>
    ''' <returns>Neigungswinkel</returns>
    ''' <remarks></remarks>
    Public Function getNeigungAnInternerVerschaltung(p_InternerVerschaltungsindex As Integer) As Double Implements IVerschaltung.getNeigungAnInternerVerschaltung

        ' Returns the tilt of the first non-Nothing terminal in array order that carries the
        ' index. It returns 0 when none matches or no terminals exist, so a result of 0 cannot be
        ' told apart from a real tilt of 0.
        If Not Me.m_arrAnschlussklemmen Is Nothing Then

            If Not Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then

                If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then

                    Dim ASK As Anschlussklemme.Data()
                    ASK = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen

                    For Each ak In ASK

                        If ak IsNot Nothing Then

                            If ak.InterneVerschaltungsIndex = p_InternerVerschaltungsindex Then

                                Return ak.Neigung
                            End If

                        End If

                    Next

                    Return 0

                End If

            End If

        End If

        Return 0

    End Function

    ''' <summary>
    ''' Gibt die Anzahl ASK zurück die diesem Wechelseinstrich hinzugefügt worden sind
    ''' </summary>
    ''' <param name="p_InternerVerschaltungsindex">Verschaltungsindex</param>
    ''' <returns>Anzahl ASK</returns>
    ''' <remarks></remarks>
    Public Function getAnzahlASKMitInternenVerschaltungsindex(p_InternerVerschaltungsindex As Integer) As Integer Implements IVerschaltung.getAnzahlASKMitInternenVerschaltungsindex

        ' Counts the non-Nothing terminals with the given index; the count stays 0 for a missing
        ' or empty array.
        Dim Anzahl As Integer = 0

        If Not Me.m_arrAnschlussklemmen Is Nothing Then

            If Not Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then

                If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then

                    Dim ASK As Anschlussklemme.Data()
                    ASK = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen

                    For Each ak In ASK

                        If ak IsNot Nothing Then

                            If ak.InterneVerschaltungsIndex = p_InternerVerschaltungsindex Then

                                Anzahl = Anzahl + 1

                            End If

                        End If

                    Next

                End If

            End If

        End If

        Return Anzahl

    End Function

    ''' <summary>
    ''' Ausrichtung für diese interne Verschaltung
    ''' </summary>
    ''' <param name="p_InternerVerschaltungsindex">Index der internen Verschaltung</param>
    ''' <returns>Ausrichtung</returns>
    ''' <remarks></remarks>
    Public Function getAusrichtungAnInternerVerschaltung(p_InternerVerschaltungsindex As Integer) As Double Implements IVerschaltung.getAusrichtungAnInternerVerschaltung

        ' Same lookup as getNeigungAnInternerVerschaltung: the orientation of the first matching
        ' terminal in array order, or 0 when there is none, which is indistinguishable from a real
        ' orientation of 0.
        If Not Me.m_arrAnschlussklemmen Is Nothing Then

            If Not Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then

                If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then

                    Dim ASK As Anschlussklemme.Data()
                    ASK = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen

                    For Each ak In ASK

                        If ak IsNot Nothing Then

                            If ak.InterneVerschaltungsIndex = p_InternerVerschaltungsindex Then

                                Return ak.Ausrichtung()

                            End If

                        End If

                    Next

                    Return 0

                End If

            End If

        End If

        Return 0

    End Function
    ''' <summary>
    ''' Anzahl Leistungsteile je Leistungsteiltyp
    ''' </summary>
    ''' <param name="p_InternerVerschaltungsindex">Intermer verschaltungsindex</param>
    ''' <returns>Anzahl Leistungselektronik</returns>
    ''' <remarks></remarks>
    Public Function getAnzahlLeistungsteileInternerVerschaltung(p_InternerVerschaltungsindex As Integer) As Integer Implements IVerschaltung.getAnzahlLeistungsteileInternerVerschaltung

        If Not Me.m_arrAnschlussklemmen Is Nothing Then

            If Not Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then

                If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then

                    ' The list only ever receives the requested index, so after the first match
                    ' the Contains check blocks any further increment. The result is therefore 1
                    ' if any terminal carries the index and 0 otherwise, however many terminals
                    ' match.
                    Dim IdListeDerLeistungsteile As List(Of Integer) = Nothing
                    Dim Anzahl As Integer = 0

                    Dim ASKArray As Anschlussklemme.Data()
                    ASKArray = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen

                    For Each ak In ASKArray

                        If Not ak Is Nothing Then
                            If ak.InterneVerschaltungsIndex = p_InternerVerschaltungsindex Then
                                'eine neue anschlussklemme und gleicher Leistungsteiltyp hinzugefügt
                                If IdListeDerLeistungsteile Is Nothing Then
                                    IdListeDerLeistungsteile = New List(Of Integer)
                                    IdListeDerLeistungsteile.Add(ak.InterneVerschaltungsIndex)
                                    Anzahl = Anzahl + 1

                                ElseIf Not IdListeDerLeistungsteile.Contains(ak.InterneVerschaltungsIndex) Then
                                    Anzahl = Anzahl + 1
                                    IdListeDerLeistungsteile.Add(ak.InterneVerschaltungsIndex)

                                End If
                            End If
                        End If
                    Next

                    Return Anzahl

                End If

            End If

        End If

        Return 0

    End Function

    ''' <summary>
    ''' Liste der internen Verschaltungsindizes aller Anschlussklemmen, aufsteigend sortiert
    ''' </summary>
    ''' <returns>Verschaltungsindizes als Text ggf. String.Empty</returns>
    ''' <remarks></remarks>
    Public Function getDachVerteilungsstring() As String

        Dim ListIntVerschaltungen As List(Of Integer)

        Dim ASK As Anschlussklemme.Data()

        Dim temp_strnameid_vorhandener_vt_string As String

        If Not Me.m_arrAnschlussklemmen Is Nothing Then

            If Not Me.m_arrAnschlussklemmen.ArrAnschlussklemmen Is Nothing Then

                If Me.m_arrAnschlussklemmen.ArrAnschlussklemmen.GetLength(0) >= 1 Then

                    ' Collects each distinct internal index among the non-Nothing terminals in
                    ' first-seen order; the Sort below puts them in ascending order.
                    ListIntVerschaltungen = New List(Of Integer)

                    ASK = Me.m_arrAnschlussklemmen.ArrAnschlussklemmen

                    For Each ak In ASK

                        If Not ak Is Nothing Then
                            If Not ListIntVerschaltungen.Contains(ak.InterneVerschaltungsIndex) Then
                                ListIntVerschaltungen.Add(ak.InterneVerschaltungsIndex)
                            End If
                        End If

                    Next

                    ListIntVerschaltungen.Sort()

                    temp_strnameid_vorhandener_vt_string = String.Empty

                    ' Joins the indices with ';' between entries and none after the last, e.g.
                    ' terminal indices 2, 1, 2 give "1;2". If every terminal is Nothing the list
                    ' is empty and the result is String.Empty, the same as for a missing array.
                    For indexStrang As Integer = 0 To ListIntVerschaltungen.Count - 1

                        If ListIntVerschaltungen.Count - 1 <> indexStrang Then
                            temp_strnameid_vorhandener_vt_string = temp_strnameid_vorhandener_vt_string & ListIntVerschaltungen(indexStrang) & ";"
                        Else
                            temp_strnameid_vorhandener_vt_string = temp_strnameid_vorhandener_vt_string & ListIntVerschaltungen(indexStrang)
                        End If

                    Next

                    Return temp_strnameid_vorhandener_vt_string

                End If

            End If

        End If

        Return String.Empty

    End Function

End Class
