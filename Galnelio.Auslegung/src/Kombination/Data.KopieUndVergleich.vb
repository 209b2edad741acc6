' Part of the Data class that copies instances, compares them by value and edits or reads the list
' of wirings (m_listVerschaltungen). Copy rebuilds a new Data field by field, copying the storage
' and each wiring through their own Copy methods. Equals works from cheap tests (reference, null,
' runtime type) to field-by-field checks and then matches the wirings after sorting them.
' EqualsOhneVerkabelung looks only at the wirings and the manual-edit flag. The setters replace
' list entries in place, and getWechselrichterbezeichnungen joins the distinct inverter types into
' one text.
Imports System.Xml.Serialization

Namespace Kombination
    Partial Public Class Data
        Implements IXmlSerializable, [Interface].Strangverschaltung.Kombination.IData

        Public Property BezogenNetzOhnePVSpeicher_kWh() As Double
            Get
                Return Me.m_BezogenNetzOhnePVSpeicher_kWh
            End Get
            Set(value As Double)
                Me.m_BezogenNetzOhnePVSpeicher_kWh = value
            End Set
        End Property

        Public Property EingespeisstNetzOhnePVSpeicher_kWh() As Double
            Get
                Return Me.m_EingespeisstNetzOhnePVSpeicher_kWh
            End Get
            Set(value As Double)
                Me.m_EingespeisstNetzOhnePVSpeicher_kWh = value
            End Set
        End Property

        Public Property EigenverbrauchsQuoteOhnePVSpeicher_Absolut() As Double
            Get
                Return Me.m_EigenverbrauchsQuoteOhnePVSpeicher_Absolut
            End Get
            Set(value As Double)
                Me.m_EigenverbrauchsQuoteOhnePVSpeicher_Absolut = value
            End Set
        End Property

        Public Property AutakieGradOhnePVSpeicher_Absolut() As Double
            Get
                Return Me.m_AutakieGradOhnePVSpeicher_Absolut
            End Get
            Set(value As Double)
                Me.m_AutakieGradOhnePVSpeicher_Absolut = value
            End Set
        End Property

        ''' <summary>
        ''' SpeicherVerluste_kWh is carried over by Copy but is not part of Equals, so two objects
        ''' that differ only here compare equal.
        ''' </summary>
        Public Property SpeicherVerluste_kWh() As Double
            Get
                Return Me.m_SpeicherVerluste_kWh
            End Get
            Set(value As Double)
                Me.m_SpeicherVerluste_kWh = value
            End Set
        End Property

        Public Property ModulVariationDurchgefuert() As Boolean
            Get
                Return Me.m_ModulVariationDurchgefuert
            End Get
            Set(value As Boolean)
                Me.m_ModulVariationDurchgefuert = value
            End Set
        End Property

        ''' <summary>
        ''' Scalar fields are assigned directly, while the storage and each wiring are copied
        ''' through their own Copy methods, so the result shares none of those objects with the
        ''' source.
        ''' </summary>
        Public Function Copy() As Data
            Dim tmpKombinationsDaten As New Data
            ' These two are set through their properties rather than their fields, so whatever
            ' those setters do also runs on the copy.
            tmpKombinationsDaten.GesamtErtrag_kWh = m_GesamtErtrag_kWh
            tmpKombinationsDaten.StromGestehungskosten = m_StromGestehungskosten
            tmpKombinationsDaten.m_ManuellBearbeitet = m_ManuellBearbeitet
            tmpKombinationsDaten.m_EingespeistNetz_kWh = m_EingespeistNetz_kWh
            tmpKombinationsDaten.m_BezogenNetz_kWh = m_BezogenNetz_kWh
            tmpKombinationsDaten.m_DirektVerbrauch_kWh = m_DirektVerbrauch_kWh
            tmpKombinationsDaten.m_AutakieGrad_Absolut = m_AutakieGrad_Absolut
            tmpKombinationsDaten.m_EigenverbrauchsQuote_Absolut = m_EigenverbrauchsQuote_Absolut
            ' With no storage present, the copy keeps its default for m_PVSpeicher; the cast turns
            ' the result of Copy back into IPvSpeicher.
            If Not IsNothing(m_PVSpeicher) Then
                tmpKombinationsDaten.m_PVSpeicher = CType(m_PVSpeicher.Copy(), [Interface].Elektrik.IPvSpeicher)
            End If
            tmpKombinationsDaten.m_EingespeisstNetzOhnePVSpeicher_kWh = m_EingespeisstNetzOhnePVSpeicher_kWh
            tmpKombinationsDaten.m_BezogenNetzOhnePVSpeicher_kWh = m_BezogenNetzOhnePVSpeicher_kWh
            tmpKombinationsDaten.m_DirektVerbrauchOhnePVSpeicher_kWh = m_DirektVerbrauchOhnePVSpeicher_kWh
            tmpKombinationsDaten.m_TeilZyklen = m_TeilZyklen
            tmpKombinationsDaten.m_GesamtZyklen = m_GesamtZyklen
            tmpKombinationsDaten.m_AutakieGradOhnePVSpeicher_Absolut = m_AutakieGradOhnePVSpeicher_Absolut
            tmpKombinationsDaten.m_EigenverbrauchsQuoteOhnePVSpeicher_Absolut = m_EigenverbrauchsQuoteOhnePVSpeicher_Absolut
            tmpKombinationsDaten.m_SpeicherVerluste_kWh = m_SpeicherVerluste_kWh
            tmpKombinationsDaten.m_ModulVariationDurchgefuert = m_ModulVariationDurchgefuert
            ' Each copied wiring is handed to addVerschaltung together with its count from
            ' m_listVerschaltungenWieOft at the same index, so that list needs an entry for every
            ' index of m_listVerschaltungen.
            For i = 0 To Me.m_listVerschaltungen.Count - 1
                tmpKombinationsDaten.addVerschaltung(m_listVerschaltungen(i).Copy(), m_listVerschaltungenWieOft(i))
            Next
            Return tmpKombinationsDaten
        End Function


        ''' <summary>
        ''' Shared overload used by the instance Equals below. A shared reference returns True, a
        ''' single Nothing returns False, and different runtime types return False; only then are
        ''' fields compared.
        ''' </summary>
        Public Shared Overloads Function Equals(x1 As Object, x2 As Object) As Boolean
            If x1 Is x2 Then
                Return True
            End If
            If x1 Is Nothing Then
                Return False
            End If
            If x2 Is Nothing Then
                Return False
            End If
            If Not x1.GetType().Equals(x2.GetType()) Then
                Return False
            End If
            ' Reached only for two non-Data objects of the same type, which fall back to their own
            ' Equals.
            If Not TypeOf x1 Is Data Then
                Return x1.Equals(x2)
            End If

            Dim tmpData0 As Data = CType(x1, Data)
            Dim tmpData1 As Data = CType(x2, Data)

            ' When both wiring lists are missing, the result is True before any other field is
            ' looked at. Two objects with no lists but different kWh figures therefore compare
            ' equal.
            If tmpData0.m_listVerschaltungen Is Nothing AndAlso tmpData1.m_listVerschaltungen Is Nothing Then
                Return True
            ElseIf Not tmpData0.m_listVerschaltungen Is Nothing AndAlso tmpData1.m_listVerschaltungen Is Nothing Then
                Return False
            ElseIf tmpData0.m_listVerschaltungen Is Nothing AndAlso Not tmpData1.m_listVerschaltungen Is Nothing Then
                Return False
            End If

            ' Numbers are compared with exact <>, so two doubles that differ only in the last bit
            ' make the objects unequal.
            If tmpData0.m_ManuellBearbeitet <> tmpData1.m_ManuellBearbeitet Then
                Return False
            End If
            If tmpData0.m_EingespeistNetz_kWh <> tmpData1.m_EingespeistNetz_kWh Then
                Return False
            End If
            If tmpData0.m_BezogenNetz_kWh <> tmpData1.m_BezogenNetz_kWh Then
                Return False
            End If
            If tmpData0.m_DirektVerbrauch_kWh <> tmpData1.m_DirektVerbrauch_kWh Then
                Return False
            End If
            If tmpData0.m_AutakieGrad_Absolut <> tmpData1.m_AutakieGrad_Absolut Then
                Return False
            End If
            If tmpData0.m_EigenverbrauchsQuote_Absolut <> tmpData1.m_EigenverbrauchsQuote_Absolut Then
                Return False
            End If

            If tmpData0.m_EingespeisstNetzOhnePVSpeicher_kWh <> tmpData1.m_EingespeisstNetzOhnePVSpeicher_kWh Then
                Return False
            End If
            If tmpData0.m_BezogenNetzOhnePVSpeicher_kWh <> tmpData1.m_BezogenNetzOhnePVSpeicher_kWh Then
                Return False
            End If
            If tmpData0.m_DirektVerbrauchOhnePVSpeicher_kWh <> tmpData1.m_DirektVerbrauchOhnePVSpeicher_kWh Then
                Return False
            End If

            If tmpData0.m_TeilZyklen <> tmpData1.m_TeilZyklen Then
                Return False
            End If
            If tmpData0.m_GesamtZyklen <> tmpData1.m_GesamtZyklen Then
                Return False
            End If

            If tmpData0.m_EigenverbrauchsQuoteOhnePVSpeicher_Absolut <> tmpData1.m_EigenverbrauchsQuoteOhnePVSpeicher_Absolut Then
                Return False
            End If
            If tmpData0.m_AutakieGradOhnePVSpeicher_Absolut <> tmpData1.m_AutakieGradOhnePVSpeicher_Absolut Then
                Return False
            End If
            If tmpData0.m_ModulVariationDurchgefuert <> tmpData1.m_ModulVariationDurchgefuert Then
                Return False
            End If

            ' Two storages count as equal when their Bezeichnung matches, whatever their other
            ' properties hold. Storage present on one side only gives False in either direction.
            If Not tmpData0.PVSpeicher Is Nothing AndAlso Not tmpData1.PVSpeicher Is Nothing Then
                If tmpData0.PVSpeicher.Bezeichnung <> tmpData1.PVSpeicher.Bezeichnung Then
                    Return False
                End If
            End If
            If Not tmpData0.PVSpeicher Is Nothing AndAlso tmpData1.PVSpeicher Is Nothing Then
                Return False
            End If
            If tmpData0.PVSpeicher Is Nothing AndAlso Not tmpData1.PVSpeicher Is Nothing Then
                Return False
            End If

            ' Equal counts are checked first so that tmpList1(i) in the loop below stays in range.
            If tmpData0.m_listVerschaltungen.Count <> tmpData1.m_listVerschaltungen.Count Then
                Return False
            End If

            Dim tmpList0 As List(Of Verschaltung)
            Dim tmpList1 As List(Of Verschaltung)

            ' Both lists are sorted by the same three keys (internal wiring text, multi-roof text,
            ' inverter type), so order of insertion does not matter: [A, B] and [B, A] sort alike
            ' and compare pairwise. The counts in m_listVerschaltungenWieOft are not compared.
            tmpList0 = (From eintrag In tmpData0.m_listVerschaltungen
                            Order By eintrag.getInterneVerschaltungenString(), eintrag.ToStringMehereDaecher(), eintrag.Wechselrichter.Typ
                            Select eintrag).ToList()

            tmpList1 = (From eintrag In tmpData1.m_listVerschaltungen
                            Order By eintrag.getInterneVerschaltungenString(), eintrag.ToStringMehereDaecher(), eintrag.Wechselrichter.Typ
                            Select eintrag).ToList()

            For i = 0 To tmpList0.Count - 1
                If Not Verschaltung.Equals(tmpList0(i), tmpList1(i)) Then
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Delegates to the shared overload, so Nothing and objects of another type give False.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Return Data.Equals(Me, obj)
        End Function

        ''' <summary>
        ''' Only the boolean flag feeds the hash, so there are at most two hash values. Objects that
        ''' are Equal always share one, because Equals compares that flag too.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return m_ModulVariationDurchgefuert.GetHashCode()
        End Function

        ''' <summary>
        ''' Ignores energy figures, cycles and storage. It compares only list presence, list length,
        ''' the manual-edit flag and the sorted wirings. Both arguments Nothing gives True.
        ''' </summary>
        Public Shared Shadows Function EqualsOhneVerkabelung(p_objA As Data, p_objB As Data) As Boolean
            ' The empty branch is the case where both objects exist; execution then goes on to the
            ' list checks.
            If Not (p_objA Is Nothing) AndAlso Not (p_objB Is Nothing) Then

            ElseIf p_objA Is Nothing And Not (p_objB Is Nothing) Then
                Return False
            ElseIf Not (p_objA Is Nothing) AndAlso p_objB Is Nothing Then
                Return False
            Else
                Return True
            End If

            ' Both lists missing skips the Else block and ends in True at the bottom.
            If p_objA.m_listVerschaltungen Is Nothing And p_objB.m_listVerschaltungen Is Nothing Then
            ElseIf Not p_objA.m_listVerschaltungen Is Nothing And p_objB.m_listVerschaltungen Is Nothing Then
                Return False
            ElseIf p_objA.m_listVerschaltungen Is Nothing And Not p_objB.m_listVerschaltungen Is Nothing Then
                Return False
            Else
                If p_objA.m_listVerschaltungen.Count <> p_objB.m_listVerschaltungen.Count Then
                    Return False
                End If

                If p_objA.m_ManuellBearbeitet <> p_objB.m_ManuellBearbeitet Then
                    Return False
                End If

                ' Unlike Equals, the third sort key here is the inverter's Artikelnummer instead
                ' of its Typ.
                Dim tmpAList = (From eintrag In p_objA.m_listVerschaltungen
                                                Order By eintrag.getInterneVerschaltungenString(), eintrag.ToStringMehereDaecher(), eintrag.Wechselrichter.Artikelnummer
                                                Select eintrag).ToList()

                Dim tmpBList = (From eintrag In p_objB.m_listVerschaltungen
                                                Order By eintrag.getInterneVerschaltungenString(), eintrag.ToStringMehereDaecher(), eintrag.Wechselrichter.Artikelnummer
                                                Select eintrag).ToList()

                For i = 0 To tmpAList.Count - 1
                    If Not Verschaltung.Equals(tmpAList(i), tmpBList(i)) Then
                        Return False
                    End If
                Next
            End If

            Return True
        End Function


        ''' <summary>
        ''' Every entry whose wiring has at least one module in group p_GruppenID is replaced by the
        ''' same p_Verschaltung instance, so all matching slots then share one object. The counts in
        ''' m_listVerschaltungenWieOft stay as they were. A missing list makes this do nothing.
        ''' </summary>
        Public Sub setVerschaltungDerSelbenGruppe(p_GruppenID As Integer, p_Verschaltung As Verschaltung)
            If m_listVerschaltungen Is Nothing Then
                Exit Sub
            End If
            For i = 0 To m_listVerschaltungen.Count - 1
                If m_listVerschaltungen(i).getAnzahlModuleAufInternerVerschaltungen(p_GruppenID) > 0 Then m_listVerschaltungen(i) = p_Verschaltung
            Next
        End Sub

        ''' <summary>
        ''' An index at or beyond Count is ignored without notice. A negative index passes both
        ''' checks and makes the List indexer throw ArgumentOutOfRangeException.
        ''' </summary>
        Public Sub setVerschaltung(ByVal p_Index As Integer, ByVal p_Verschaltung As Verschaltung)
            If m_listVerschaltungen Is Nothing Then
                Exit Sub
            End If
            If m_listVerschaltungen.Count <= p_Index Then
                Exit Sub
            End If
            m_listVerschaltungen(p_Index) = p_Verschaltung
        End Sub

        ''' <summary>
        ''' Builds a ", "-separated text of inverter types in order of first appearance, skipping
        ''' repeats. For example, A, B, A gives "A, B".
        ''' </summary>
        Public Function getWechselrichterbezeichnungen() As String
            If m_listVerschaltungen Is Nothing Then
                Return String.Empty
            End If

            Dim tmpString As String = String.Empty
            Dim tmpStringDoppelt As String = String.Empty

            For Each tmpVerschaltung In m_listVerschaltungen
                tmpStringDoppelt = tmpVerschaltung.Wechselrichter.Typ
                ' InStr searches the whole text built so far, case-sensitive, and returns 0 when
                ' nothing is found. Because it matches substrings, a type contained in one already
                ' added is skipped: "X1" after "X10" never appears.
                If InStr(tmpString, tmpStringDoppelt, CompareMethod.Binary) = 0 Then
                    tmpString = tmpString & tmpStringDoppelt & ", "
                End If
            Next
            ' If no type was added the text is empty and String.Empty is returned. Otherwise the
            ' trailing ", " is cut off, so "A, B, " becomes "A, B".
            If tmpString.Length < 2 Then
                Return String.Empty
            End If
            Return tmpString.Substring(0, tmpString.Length - 2)
        End Function


    End Class

End Namespace
