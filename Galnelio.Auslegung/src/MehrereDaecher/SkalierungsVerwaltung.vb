' Groups connection variants by their roof distribution string, so that callers can list the
' distinct distributions, fetch the variants for one of them, and check whether the distributions
' together cover a given number of roofs. The constructor fills the dictionary once, and every
' query afterwards only reads it. All queries return Nothing or False when the constructor got
' Nothing or an empty list, because the dictionary is then never created.
Namespace MehrereDaecher
    Friend Class SkalierungsVerwaltung

#Region " Klassenvariablen "
        ''' <summary>
        ''' Maps each string returned by getDachVerteilungsstring to the variants that share it,
        ''' kept in the order they appeared in the input list.
        ''' </summary>
        Private m_VerschaltungsDicti As Dictionary(Of String, List(Of Verschaltung))
#End Region

#Region " Constructor "
        Public Sub New(ByVal p_Verschaltungsliste As List(Of Verschaltung))
            setVerschaltungssDicti(p_Verschaltungsliste)
        End Sub
#End Region

#Region " Set Methoden, Private Methoden und Funktionen "
        Private Sub setVerschaltungssDicti(ByVal p_Verschaltungsliste As List(Of Verschaltung))
            ' An empty or missing list leaves the dictionary Nothing rather than empty, and the
            ' query methods test for that.
            If p_Verschaltungsliste Is Nothing OrElse p_Verschaltungsliste.Count = 0 Then Return

            If Me.m_VerschaltungsDicti Is Nothing Then m_VerschaltungsDicti = New Dictionary(Of String, List(Of Verschaltung))

            For Each lokaleVerschaltung As Verschaltung In p_Verschaltungsliste
                ' Keys are compared exactly as strings, so "1;2" and "2;1" become separate groups
                ' here; only getVerschaltungsliste normalizes a requested key.
                If m_VerschaltungsDicti.ContainsKey(lokaleVerschaltung.getDachVerteilungsstring) Then
                    m_VerschaltungsDicti.Item(lokaleVerschaltung.getDachVerteilungsstring).Add(lokaleVerschaltung)
                Else
                    Dim tempVerschaltungsliste As New List(Of Verschaltung)
                    tempVerschaltungsliste.Add(lokaleVerschaltung)
                    m_VerschaltungsDicti.Add(lokaleVerschaltung.getDachVerteilungsstring, tempVerschaltungsliste)
                End If
            Next
        End Sub
#End Region

#Region " Get Methoden, Private Methoden und Funktionen "
        ''' <summary>
        ''' Returns a new list holding the keys, so changes to it do not touch the dictionary.
        ''' </summary>
        Public Function getKeys() As List(Of String)
            If m_VerschaltungsDicti Is Nothing Then Return Nothing
            Dim t_Keyliste As New List(Of String)

            For Each lokaleKey As String In Me.m_VerschaltungsDicti.Keys
                t_Keyliste.Add(lokaleKey)
            Next

            Return t_Keyliste
        End Function

        Public Function getVerschaltungsliste(ByVal p_Key As String) As List(Of Verschaltung)
            If Me.m_VerschaltungsDicti Is Nothing Then Return Nothing

            ' An exact match returns the stored list itself, not a copy, so a caller that modifies
            ' it changes the group.
            If Me.m_VerschaltungsDicti.ContainsKey(p_Key) Then Return Me.m_VerschaltungsDicti.Item(p_Key)

            ' Otherwise the requested key is reduced to its distinct values in ascending order, e.g.
            ' "3;1;3" to "1;3". The list stored under that reduced form is returned if present.
            ' Each part must convert to an integer or the conversion throws.
            For Each lokalerVerschaltungsKey As String In Me.m_VerschaltungsDicti.Keys
                Dim t_WertListe As New List(Of Integer)

                For Each lokalerWert As String In p_Key.Split(";"c)
                    If Not t_WertListe.Contains(lokalerWert) Then t_WertListe.Add(lokalerWert)
                Next

                t_WertListe.Sort()

                Dim t_NeuerVerschaltungsKey As String = String.Empty
                ' Joins the sorted values with ";" and no trailing separator, so the values 1 and
                ' 3 give "1;3".
                For i As Integer = 0 To t_WertListe.Count - 1 Step 1
                    If t_WertListe.Count - 1 = i Then
                        t_NeuerVerschaltungsKey &= t_WertListe(i)
                    Else
                        t_NeuerVerschaltungsKey &= t_WertListe(i) & ";"c
                    End If
                Next

                If Me.m_VerschaltungsDicti.ContainsKey(t_NeuerVerschaltungsKey) Then Return Me.m_VerschaltungsDicti.Item(t_NeuerVerschaltungsKey)
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Collects the distinct roof numbers from all keys and compares only their count with
        ''' p_AnzahlDaecher. For keys "1;2" and "3" the set is {1, 2, 3}, so the result is True for
        ''' 3 and False for 2 or 4. Which numbers occur is not checked, and a part that does not
        ''' convert to an integer makes CInt throw.
        ''' </summary>
        Public Function SindAlleDaecherVerschalten(ByVal p_AnzahlDaecher As Integer) As Boolean
            If Me.m_VerschaltungsDicti Is Nothing Then Return False

            Dim t_DachListe As List(Of Integer) = Nothing

            Dim t_LokalerVerschaltungsKeyWerte() As String
            For Each lokalerVerschaltungsKey As String In Me.m_VerschaltungsDicti.Keys

                t_LokalerVerschaltungsKeyWerte = lokalerVerschaltungsKey.Split(";"c)

                For i As Integer = 0 To t_LokalerVerschaltungsKeyWerte.Length - 1 Step 1
                    If t_DachListe Is Nothing Then t_DachListe = New List(Of Integer)

                    If Not t_DachListe.Contains(CInt(t_LokalerVerschaltungsKeyWerte(i))) Then t_DachListe.Add(CInt(t_LokalerVerschaltungsKeyWerte(i)))
                Next

            Next

            ' Ist dies der Fall, ist nicht (mehr oder nicht) alles verschalten, bzw. konnte nicht alles Verschaltet werden.
            If t_DachListe Is Nothing Then Return False

            If t_DachListe.Count = p_AnzahlDaecher Then Return True

            Return False
        End Function

#End Region

    End Class
End Namespace
