' Shared helpers for the Data class that take loosely typed Object arguments, cast each one with
' DirectCast to Verschaltung, String, a List or Data, and forward to exactly one member or library
' call. Each helper is marked NoInlining, so the JIT keeps it as its own call. The helpers share
' no state, and none depends on another being called first.
Option Strict Off
Imports System.Runtime.CompilerServices
Imports Galnelio
Imports Galnelio.Auslegung.Strangverschaltung
Imports Galnelio.Interface.Strangverschaltung

Namespace Kombination

    Partial Public Class Data
        Implements Galnelio.Interface.Strangverschaltung.Kombination.IData, System.Xml.Serialization.IXmlSerializable

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function VerschaltungToString(ByVal b As Object, ByVal p_zeigeWRTyp As Boolean, ByVal p_VerschiebungsFaktor As Double) As Object
            ' An object of another type makes DirectCast throw InvalidCastException; Nothing
            ' passes the cast and then fails when the member is called.
            Return DirectCast(b, Galnelio.Auslegung.Verschaltung).ToString(p_zeigeWRTyp, p_VerschiebungsFaktor)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function VerbindeTexte(ByVal b As Object, ByVal o As Object) As Object
            ' String.Concat treats Nothing as an empty string, so Nothing and "kWh" give "kWh".
            Return String.Concat(DirectCast(b, String), DirectCast(o, String))
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetEnergieErtrag_kWh(ByVal b As Object) As Double
            Return DirectCast(b, Galnelio.Auslegung.Verschaltung).EnergieErtrag_kWh
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetPerformanceRatio_prozent(ByVal b As Object) As Double
            Return DirectCast(b, Galnelio.Auslegung.Verschaltung).PerformanceRatio_prozent
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub EntferneVerschaltungAt(ByVal b As Object, ByVal o As Integer)
            ' Later items move down one index; an index outside 0 to Count-1 throws
            ' ArgumentOutOfRangeException.
            DirectCast(b, List(Of Galnelio.Auslegung.Verschaltung)).RemoveAt(o)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub EntferneAusrichtungsIdAt(ByVal b As Object, ByVal o As Integer)
            DirectCast(b, List(Of Integer)).RemoveAt(o)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function RundeAufNachkommastellen(ByVal p_Wert As Double, ByVal p_Nachkommastellen As Integer) As Double
            ' Math.Round rounds halves to the even neighbour by default, so 2.5 with 0 digits
            ' gives 2; a digit count outside 0 to 15 throws.
            Return Math.Round(p_Wert, p_Nachkommastellen)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetInformationVon(ByVal b As Object, ByVal p_VerschiebungsFaktor As Double) As Object
            Return DirectCast(b, Data).getInformation(p_VerschiebungsFaktor)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function HatKombinationWrMitIntegriertenSpeicherVon(ByVal b As Object) As Boolean
            Return DirectCast(b, Data).HatKombinationWrMitIntegriertenSpeicher()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Sub SetzeArtikelnummerPvSpeicher(ByVal b As Object, ByVal o As Object)
            ' Passing Nothing for o stores Nothing, because the cast lets Nothing through.
            DirectCast(b, Galnelio.Auslegung.Verschaltung).ArtikelnummerPvSpeicher = DirectCast(o, String)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Shared Function GetInterneVerschaltungenString(ByVal b As Object) As Object
            Return DirectCast(b, Galnelio.Auslegung.Verschaltung).getInterneVerschaltungenString()
        End Function

    End Class

End Namespace
