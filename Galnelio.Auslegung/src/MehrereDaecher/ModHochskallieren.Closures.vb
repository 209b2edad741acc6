' Predicates over a Verschaltung that return True when a candidate interconnection fits a roof
' side. The classes z, aa, ab and ad keep their comparison values in public fields. The caller
' must fill these fields before calling any method, because the methods read them without checks.
' z, ab and ad each offer three variants of one test: one also requires a matching inverter type,
' one a matching manufacturer, and one has no inverter condition. Their module-count rules differ:
' z and aa need at least one full set to fit, ad needs an exact multiple, and ab and ad also bound
' the power ratio.
Imports Galnelio.Interface.Artikel
Imports Galnelio.Auslegung.Hilfsfunktionen
Imports System.Math
Imports Galnelio.Berechnung.Berechnungshelfer


Namespace MehrereDaecher
Partial Public Module ModHochskallieren

    Partial Friend Class t

        Partial Friend Class u

            Partial Friend Class v

                Partial Friend Class w

                    Partial Friend Class z
                        ''' <summary>
                        ''' The same index selects the value read from en.ei and the entry of em.ee
                        ''' whose DachID is passed to the Verschaltung.
                        ''' </summary>
                        Public el As Integer
                        Public em As t
                        Public en As u.v
                        Public eo As v.w

                        ''' <summary>
                        ''' Passes when both en.ei(el) and the modules wired on that roof are
                        ''' positive and at least one full set fits, or when both are zero, and in
                        ''' either case the inverter type matches. Example: 10 and 4 give Floor(2.5)
                        ''' = 2 and pass, while 3 and 4 give 0 and fail. A positive count with zero
                        ''' wired modules fails at the second test before any division by zero.
                        ''' </summary>
                        Public Function ep(bal As Verschaltung) As Boolean
                            If (en.ei(el) > 0 AndAlso
                                    bal.getAnzahlModuleAufInternerVerschaltungen(em.ee(el).DachID) > 0 AndAlso
                                    CInt(Floor(en.ei(el) / bal.getAnzahlModuleAufInternerVerschaltungen(em.ee(el).DachID))) > 0 OrElse
                                    en.ei(el) = 0 AndAlso
                                    bal.getAnzahlModuleAufInternerVerschaltungen(em.ee(el).DachID) = 0) AndAlso
                                    bal.Wechselrichter.Typ = eo.ek Then

                                Return True
                            End If

                            Return False
                        End Function

                        ''' <summary>
                        ''' Same count rule as ep, but the inverter manufacturer must equal eo.ej
                        ''' instead of the type.
                        ''' </summary>
                        Public Function eq(bal As Verschaltung) As Boolean
                            If (en.ei(el) > 0 AndAlso
                                    bal.getAnzahlModuleAufInternerVerschaltungen(em.ee(el).DachID) > 0 AndAlso
                                    CInt(Floor(en.ei(el) / bal.getAnzahlModuleAufInternerVerschaltungen(em.ee(el).DachID))) > 0 OrElse
                                    en.ei(el) = 0 AndAlso
                                    bal.getAnzahlModuleAufInternerVerschaltungen(em.ee(el).DachID) = 0) AndAlso
                                    bal.Wechselrichter.Hersteller = eo.ej Then

                                Return True
                            End If

                            Return False
                        End Function

                        ''' <summary>
                        ''' Count rule of ep alone; without parentheses, AndAlso still binds tighter
                        ''' than OrElse, so the two alternatives group the same way.
                        ''' </summary>
                        Public Function er(bal As Verschaltung) As Boolean
                            If en.ei(el) > 0 AndAlso
                                    bal.getAnzahlModuleAufInternerVerschaltungen(em.ee(el).DachID) > 0 AndAlso
                                    CInt(Floor(en.ei(el) / bal.getAnzahlModuleAufInternerVerschaltungen(em.ee(el).DachID))) > 0 OrElse
                                    en.ei(el) = 0 AndAlso
                                    bal.getAnzahlModuleAufInternerVerschaltungen(em.ee(el).DachID) = 0 Then

                                Return True
                            End If

                            Return False
                        End Function
                    End Class

                End Class

            End Class

        End Class

    End Class

    Friend Class aa


        ''' <summary>
        ''' Index into et selecting the roof entry whose DachID and AnzahlModule are checked; it
        ''' must be within the range of et.
        ''' </summary>
        Public es As Integer
        Public et As List(Of UebergabeParameter.DachInfo)
        ''' <summary>
        ''' eu is the allowed absolute deviation in the power-ratio checks of ab.
        ''' </summary>
        Public eu As Double
        ''' <summary>
        ''' Passed through as the third argument of getLeistungsverhaeltnis_prozent.
        ''' </summary>
        Public ev As Double


        ''' <summary>
        ''' prueft, ob auf der dachseite module verschaltet sind und mindestens ein voller satz davon auf die dachseite passt
        ''' </summary>
        ''' <returns>true, wenn die berechnung ok ist</returns>
        ''' <remarks></remarks>
        Public Function ew(bal As Verschaltung) As Boolean
            ' The AndAlso order skips the division when no modules are wired on the roof. Example:
            ' AnzahlModule 20 with 6 wired gives Floor(3.33) = 3, so True; 5 with 6 gives 0, so
            ' False.
            If Not (0 < bal.getAnzahlModuleAufInternerVerschaltungen(et(es).DachID) AndAlso
                        0 < CInt(Floor(et(es).AnzahlModule / bal.getAnzahlModuleAufInternerVerschaltungen(et(es).DachID)))) Then

                Return False
            End If
            Return True
        End Function


        Friend Class ab
            Public ex As String
            Public ey As Double
            Public ez As String

            ''' <summary>
            ''' Supplies index, roof list, tolerance and ratio argument; it must be set before any
            ''' check runs.
            ''' </summary>
            Public fa As aa


            ''' <summary>
            ''' Rejects first when the power ratio in percent lies more than fa.eu from ey, so ey
            ''' 100, ratio 104 and eu 5 pass. It then requires modules wired on the selected roof,
            ''' then an inverter type equal to ez. Unlike ew, it makes no full-set check.
            ''' </summary>
            Public Function fb(bal As Verschaltung) As Boolean
                If Not (Abs(ey - bal.getLeistungsverhaeltnis_prozent(True, False, fa.ev)) <= fa.eu) Then
                    Return False
                End If

                If bal.getAnzahlModuleAufInternerVerschaltungen(fa.et(fa.es).DachID) <= 0 Then
                    Return False
                End If

                If bal.Wechselrichter.Typ <> ez Then
                    Return False
                End If

                Return True
            End Function


            ''' <summary>
            ''' As fb, but the inverter manufacturer is matched against ex.
            ''' </summary>
            Public Function fc(bal As Verschaltung) As Boolean
                If Not (Abs(ey - bal.getLeistungsverhaeltnis_prozent(True, False, fa.ev)) <= fa.eu) Then
                    Return False
                End If

                If bal.getAnzahlModuleAufInternerVerschaltungen(fa.et(fa.es).DachID) <= 0 Then
                    Return False
                End If

                If bal.Wechselrichter.Hersteller <> ex Then
                    Return False
                End If

                Return True
            End Function

            ''' <summary>
            ''' As fb without any inverter condition.
            ''' </summary>
            Public Function fd(bal As Verschaltung) As Boolean
                If Not (Abs(ey - bal.getLeistungsverhaeltnis_prozent(True, False, fa.ev)) <= fa.eu) Then
                    Return False
                End If

                If bal.getAnzahlModuleAufInternerVerschaltungen(fa.et(fa.es).DachID) <= 0 Then
                    Return False
                End If

                Return True
            End Function

        End Class

    End Class


    Partial Friend Class ac
        ''' <summary>
        ''' fe is the target power ratio, ff the allowed deviation from it, and fh the third
        ''' argument of getLeistungsverhaeltnis_prozent; fi and fj are the manufacturer and type
        ''' matched by ad.
        ''' </summary>
        Public fe As Double
        Public ff As Double
        ''' <summary>
        ''' Module counts indexed by ad.fl.
        ''' </summary>
        Public fg As List(Of Integer)
        Public fh As Double
        Public fi As String
        Public fj As String

        Partial Friend Class ad
            ''' <summary>
            ''' Passed directly as the roof key to getAnzahlModuleAufInternerVerschaltungen.
            ''' </summary>
            Public fk As Integer
            Public fl As Integer
            Public fm As ac

            ''' <summary>
            ''' Copies only fk and fl, so fm stays Nothing and must be assigned before a check runs;
            ''' a Nothing argument leaves both at zero.
            ''' </summary>
            Public Sub New(other As ad)
                If other IsNot Nothing Then
                    fk = other.fk
                    fl = other.fl
                End If
            End Sub

            ''' <summary>
            ''' Requires fg(fl) to be an exact multiple of the modules wired under fk, or both to be
            ''' zero: 12 and 4 pass, 10 and 4 fail. The power ratio must then lie within ff of fe,
            ''' and the type must equal fj. A positive count with zero wired modules fails before
            ''' Mod can divide by zero.
            ''' </summary>
            Public Function fn(bal As Verschaltung) As Boolean
                If (fm.fg(fl) > 0 AndAlso
                        bal.getAnzahlModuleAufInternerVerschaltungen(fk) > 0 AndAlso
                        fm.fg(fl) Mod bal.getAnzahlModuleAufInternerVerschaltungen(fk) = 0 OrElse
                        fm.fg(fl) = 0 AndAlso
                        bal.getAnzahlModuleAufInternerVerschaltungen(fk) = 0) AndAlso
                        Abs(fm.fe - bal.getLeistungsverhaeltnis_prozent(True, False, fm.fh)) <= fm.ff AndAlso
                        bal.Wechselrichter.Typ = fm.fj Then

                    Return True
                End If

                Return False
            End Function

            ''' <summary>
            ''' As fn, but the manufacturer must equal fi.
            ''' </summary>
            Public Function fo(bal As Verschaltung) As Boolean
                If (fm.fg(fl) > 0 AndAlso
                        bal.getAnzahlModuleAufInternerVerschaltungen(fk) > 0 AndAlso
                        fm.fg(fl) Mod bal.getAnzahlModuleAufInternerVerschaltungen(fk) = 0 OrElse
                        fm.fg(fl) = 0 AndAlso
                        bal.getAnzahlModuleAufInternerVerschaltungen(fk) = 0) AndAlso
                        Abs(fm.fe - bal.getLeistungsverhaeltnis_prozent(True, False, fm.fh)) <= fm.ff AndAlso
                        bal.Wechselrichter.Hersteller = fm.fi Then

                    Return True
                End If

                Return False
            End Function

            ''' <summary>
            ''' As fn without an inverter condition.
            ''' </summary>
            Public Function fp(bal As Verschaltung) As Boolean
                If (fm.fg(fl) > 0 AndAlso
                        bal.getAnzahlModuleAufInternerVerschaltungen(fk) > 0 AndAlso
                        fm.fg(fl) Mod bal.getAnzahlModuleAufInternerVerschaltungen(fk) = 0 OrElse
                        fm.fg(fl) = 0 AndAlso
                        bal.getAnzahlModuleAufInternerVerschaltungen(fk) = 0) AndAlso
                        Abs(fm.fe - bal.getLeistungsverhaeltnis_prozent(True, False, fm.fh)) <= fm.ff Then

                    Return True
                End If

                Return False
            End Function
        End Class

    End Class

End Module

End Namespace
