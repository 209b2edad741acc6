' Manages a list of connections together with a parallel list of counts, where the count at index
' i belongs to the connection at index i. Grouping folds equal connections into the count of their
' first occurrence and sets the later ones to zero without removing them. Ungrouping resets the
' counts, and expanding turns the counts back into repeated entries. Inserting or deleting by
' position rebuilds both lists with counts of one, while removeVerschaltung removes one index from
' both lists and leaves the other counts as they are.
Namespace Kombination

    Partial Public Class Data
        Implements Galnelio.Interface.Strangverschaltung.Kombination.IData

#Region "Variablen"

#End Region

#Region "Methods"

        ''' <summary>
        ''' Equality comes from Verschaltung.Equals. For example, [A,B,A] first gets counts [1,1,1];
        ''' at i=0, index 2 is equal, so the counts become [2,1,0]; index 2 is then skipped because
        ''' its count is zero.
        ''' </summary>
        Public Sub gruppieren() Implements [Interface].Strangverschaltung.Kombination.IData.gruppieren
            If m_listVerschaltungen Is Nothing Then
                Exit Sub
            End If

            ' Resetting every count to one first means counts above one that were passed to
            ' addVerschaltung are not kept, and grouping twice gives the same result as grouping
            ' once.
            For b As Integer = 0 To m_listVerschaltungen.Count - 1
                m_listVerschaltungenWieOft(b) = 1
            Next

            For i As Integer = 0 To m_listVerschaltungen.Count - 1
                ' Entries already folded into an earlier equal entry are skipped, so each
                ' duplicate is added into only the first entry it equals.
                If m_listVerschaltungenWieOft(i) <> 0 Then
                    For y As Integer = i + 1 To m_listVerschaltungen.Count - 1
                        If m_listVerschaltungen(i).Equals(m_listVerschaltungen(y)) Then
                            m_listVerschaltungenWieOft(i) = m_listVerschaltungenWieOft(i) + m_listVerschaltungenWieOft(y)
                            m_listVerschaltungenWieOft(y) = 0
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns True as soon as an entry with a nonzero count has an equal entry at a later
        ''' index. Later entries are compared whatever their count.
        ''' </summary>
        Public Function istGruppierbar() As Boolean

            If m_listVerschaltungen Is Nothing Then
                Return False
            End If

            For i = 0 To m_listVerschaltungen.Count - 1
                If m_listVerschaltungenWieOft(i) <> 0 Then

                    For x As Integer = i + 1 To m_listVerschaltungen.Count - 1
                        If m_listVerschaltungen(i).Equals(m_listVerschaltungen(x)) Then Return True

                    Next x
                End If
            Next i
            Return False
        End Function

        ''' <summary>
        ''' A zero count marks an entry that was folded into an earlier one, so any zero counts as
        ''' grouped. An empty list or a list of all ones gives False.
        ''' </summary>
        Public Function isgruppiert() As Boolean

            If ((m_listVerschaltungenWieOft Is Nothing)) Then
                Return False
            End If


            For Each integ As Integer In m_listVerschaltungenWieOft
                If integ = 0 Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Entries are never removed by grouping, so setting each count back to one restores every
        ''' entry as a single occurrence.
        ''' </summary>
        Public Sub ungruppieren()

            If m_listVerschaltungen Is Nothing Then
                Exit Sub
            End If

            For i As Integer = 0 To m_listVerschaltungen.Count - 1
                m_listVerschaltungenWieOft(i) = 1
            Next
        End Sub

        ''' <summary>
        ''' Both lists are created on first use and appended together, which keeps the new
        ''' connection and its count at the same index. A Nothing connection adds nothing to either
        ''' list.
        ''' </summary>
        Public Sub addVerschaltung(ByVal p_neueVerschaltung As Verschaltung,
                                   ByVal p_WieOft As Integer)

            If p_neueVerschaltung Is Nothing Then
                Exit Sub
            End If

            If m_listVerschaltungen Is Nothing Then
                m_listVerschaltungen = New List(Of Auslegung.Verschaltung)
            End If


            m_listVerschaltungen.Add(p_neueVerschaltung)

            If m_listVerschaltungenWieOft Is Nothing Then
                m_listVerschaltungenWieOft = New List(Of Integer)
            End If
            m_listVerschaltungenWieOft.Add(p_WieOft)
        End Sub

        ''' <summary>
        ''' The two lists are appended as given without comparing their lengths, so the caller must
        ''' pass one count per connection to keep the indexes aligned.
        ''' </summary>
        Public Sub addVerschaltungRange(ByVal p_neueVerschaltungen As List(Of Auslegung.Verschaltung),
                                        ByVal p_WieOft As List(Of Integer))

            If p_neueVerschaltungen Is Nothing OrElse
                p_WieOft Is Nothing Then

                Exit Sub
            End If

            If m_listVerschaltungen Is Nothing Then
                m_listVerschaltungen = New List(Of Auslegung.Verschaltung)
            End If

            m_listVerschaltungen.AddRange(p_neueVerschaltungen)

            If m_listVerschaltungenWieOft Is Nothing Then
                m_listVerschaltungenWieOft = New List(Of Integer)
            End If

            m_listVerschaltungenWieOft.AddRange(p_WieOft)
        End Sub

        ''' <summary>
        ''' An index equal to Count appends at the end, and a larger index leaves the list
        ''' unchanged. The list is rebuilt with addVerschaltung, so every count becomes one and any
        ''' grouping is lost. A Nothing argument is dropped during the rebuild.
        ''' </summary>
        Public Sub AddVerschaltungAnBestimmteStelle(ByVal p_Index As Integer, ByVal p_verschaltung As Auslegung.Verschaltung)
            If m_listVerschaltungen Is Nothing Then
                Exit Sub
            End If

            If m_listVerschaltungen.Count < p_Index Then
                Exit Sub
            End If

            Dim neueliste As New List(Of Auslegung.Verschaltung)

            For Each item As Auslegung.Verschaltung In m_listVerschaltungen
                neueliste.Add(item)
            Next

            neueliste.Insert(p_Index, p_verschaltung)

            m_listVerschaltungen = New List(Of Auslegung.Verschaltung)
            ' Setting the counts to Nothing lets addVerschaltung create a fresh counts list that
            ' matches the rebuilt connections one to one.
            m_listVerschaltungenWieOft = Nothing


            For Each item As Auslegung.Verschaltung In neueliste
                addVerschaltung(item, 1)
            Next
        End Sub

        ''' <summary>
        ''' Passing -1 means there is nothing to delete. The same index is removed from both lists,
        ''' so the remaining counts keep their values.
        ''' </summary>
        Public Sub removeVerschaltung(p_ToDeleteVerschaltungIndex As Integer) Implements [Interface].Strangverschaltung.Kombination.IData.removeVerschaltung
            If p_ToDeleteVerschaltungIndex <> -1 Then
                If m_listVerschaltungen IsNot Nothing Then
                    m_listVerschaltungen.RemoveAt(p_ToDeleteVerschaltungIndex)
                    m_listVerschaltungenWieOft.RemoveAt(p_ToDeleteVerschaltungIndex)
                End If
            End If
        End Sub

        ''' <summary>
        ''' For example, [A,B,C] with counts [2,1,1] and index 1 becomes [A,C] with counts [1,1]. An
        ''' index equal to Count matches no entry, so only the counts are reset to one.
        ''' </summary>
        Public Sub loescheVerschaltungByIndex(ByVal p_Index As Integer) Implements [Interface].Strangverschaltung.Kombination.IData.loescheVerschaltungByIndex
            If m_listVerschaltungen Is Nothing Then
                Exit Sub
            End If

            If m_listVerschaltungen.Count < p_Index Then
                Exit Sub
            End If

            Dim neueliste As New List(Of Auslegung.Verschaltung)

            Dim zaehler As Integer = 0
            For Each item As Auslegung.Verschaltung In m_listVerschaltungen
                If zaehler = p_Index Then
                    'ok -> info dass bei index dieses verscahltung raus soll
                Else
                    neueliste.Add(item)
                End If
                zaehler = zaehler + 1
            Next
            m_listVerschaltungen = New List(Of Auslegung.Verschaltung)
            m_listVerschaltungenWieOft = Nothing

            For Each item As Auslegung.Verschaltung In neueliste
                addVerschaltung(item, 1)
            Next
        End Sub

        ''' <summary>
        ''' Both the imbalance and the limit go through the same RoundDown(value / 1000, 2) before
        ''' being compared, and a result equal to the limit counts as kept.
        ''' </summary>
        Public Function PhasenschieflastEingehalten(ByVal p_GrenzeSchieflast_W As Double) As Boolean Implements [Interface].Strangverschaltung.Kombination.IData.PhasenschieflastEingehalten

            If RoundDown(getPhasenschieflast_W(True) / 1000, 2) <= RoundDown(p_GrenzeSchieflast_W / 1000, 2) Then
                Return True
            End If
            Return False
        End Function


        ''' <summary>
        ''' Each entry is repeated as often as its count says, and each copy gets a count of one.
        ''' For example, [A,B,A] with counts [2,1,0] becomes [A,A,B]. Entries with a count of zero
        ''' disappear, because the inner loop does not run for them.
        ''' </summary>
        Public Sub ExpandiereVerschaltungsliste() Implements [Interface].Strangverschaltung.Kombination.IData.ExpandiereVerschaltungsliste

            If m_listVerschaltungen Is Nothing Then
                Exit Sub
            End If

            Dim newListWieoft As New List(Of Integer)
            Dim newListVerschaltungen As New List(Of Auslegung.Verschaltung)

            For i As Integer = 0 To m_listVerschaltungen.Count - 1
                For y As Integer = 0 To m_listVerschaltungenWieOft(i) - 1
                    newListWieoft.Add(1)
                    newListVerschaltungen.Add(m_listVerschaltungen(i))
                Next y
            Next i

            m_listVerschaltungen = newListVerschaltungen
            m_listVerschaltungenWieOft = newListWieoft
        End Sub

        Public Overloads Function ToString(p_VerschiebungsFaktor As Double) As String
            Return ToStringIntern(p_VerschiebungsFaktor)
        End Function

        Public Function hatPvSpeicher() As Boolean Implements [Interface].Strangverschaltung.Kombination.IData.hatPvSpeicher
            If Me.PVSpeicher IsNot Nothing Then
                Return True
            End If
            Return False
        End Function


        ''' <summary>
        ''' Bewertungszahl = Gesamtzyklen / (Teilzyklen / 2)
        ''' </summary>
        Public Function calcBewertungszahl() As Double
            ' A value of zero for m_TeilZyklen returns 0 instead of dividing by zero. For example,
            ' 30 total cycles and 20 partial cycles give 30 / 10 = 3.
            If m_TeilZyklen = 0 Then Return 0
            Return m_GesamtZyklen / (m_TeilZyklen / 2)
        End Function

        ''' <summary>
        ''' Adds up the counts rather than the entries, so a grouped list gives the same total as
        ''' the expanded one. For example, counts [2,1] where only the first inverter matches the
        ''' variant give 2, and entries folded to zero add nothing.
        ''' </summary>
        Public Function GetAnzahlAuslegunsvariantenInKombination(ByVal p_AuslegungsVariantenDic As Dictionary(Of String, Auslegung.[Enum].AuslegungsVariante),
                                                                 ByVal p_AllgemeineMethoden As MehrereDaecher.AllgemeineMethoden,
                                                                 ByVal p_Auslegungsvariante As Auslegung.[Enum].AuslegungsVariante) As Integer

            Dim AnzahlWrVariante As Integer = 0

            If Me.m_listVerschaltungen Is Nothing Then
                Return 0
            End If

            For x As Integer = 0 To Me.m_listVerschaltungen.Count - 1

                '-> anzahl variante raussiuchen (wechselrichter)
                If p_AllgemeineMethoden.getAuselgungsVariante(p_AuslegungsVariantenDic, Me.m_listVerschaltungen(x).Wechselrichter.Artikelnummer) = p_Auslegungsvariante Then
                    AnzahlWrVariante = AnzahlWrVariante + Me.m_listVerschaltungenWieOft(x)
                End If
            Next
            Return AnzahlWrVariante
        End Function

        ''' <summary>
        ''' Returns True as soon as one connection's inverter has a non-empty
        ''' KombinierbarePvSpeicher list. A missing list or missing connections give False.
        ''' </summary>
        Public Function HatKombinationWrMitIntegriertenSpeicher() As Boolean
            If Not Me.getVerschaltungen(False) Is Nothing Then
                For Each item As Verschaltung In Me.getVerschaltungen(False)
                    If item.Wechselrichter.KombinierbarePvSpeicher IsNot Nothing Then
                        If item.Wechselrichter.KombinierbarePvSpeicher.Count > 0 Then
                            Return True
                        End If
                    End If
                Next
            End If
            Return False
        End Function


#End Region

    End Class

End Namespace
