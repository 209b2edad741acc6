' Writes the storage article number into every wiring returned by getVerschaltungen: it clears the
' number when no real storage is set, sets it everywhere when
' HatKombinationWrMitIntegriertenSpeicher is false, and otherwise sets it per wiring depending on
' that wiring's inverter.
Namespace Kombination
Partial Public Class Data
    Implements System.Xml.Serialization.IXmlSerializable
    Implements Galnelio.[Interface].Strangverschaltung.Kombination.IData


#Region "Eigene Eigenschaften"


    ''' <summary>
    ''' Trägt die Artikelnummer des Speichers in die Verschaltung ein
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetzePvSpeicherArtikelnummerInVerschaltung()

        ' Without a wiring list there is nothing to update, so the method returns before checking
        ' the storage.
        If Me.getVerschaltungen(False) Is Nothing Then Exit Sub

        Dim b As Boolean = Me.HatKombinationWrMitIntegriertenSpeicher()

        ' A missing storage and the empty-article placeholder are treated alike: every wiring gets
        ' an empty number.
        If Me.PVSpeicher Is Nothing OrElse Me.PVSpeicher.Artikelnummer = Typ.Allgemein.EmptyArtikel.Artikelnummer Then
            For Each v As Verschaltung In Me.getVerschaltungen(False)
                v.ArtikelnummerPvSpeicher = String.Empty
            Next
        ElseIf Not b Then
            For Each v As Verschaltung In Me.getVerschaltungen(False)
                v.ArtikelnummerPvSpeicher = Me.PVSpeicher.Artikelnummer
            Next
        Else
            For Each v As Verschaltung In Me.getVerschaltungen(False)
                ' The number is kept only when the inverter's KombinierbarePvSpeicher list exists
                ' and has entries; a null or empty list clears it.
                If CType(v.Wechselrichter, [Interface].Elektrik.IWechselrichter).KombinierbarePvSpeicher IsNot Nothing AndAlso
                    CType(v.Wechselrichter, [Interface].Elektrik.IWechselrichter).KombinierbarePvSpeicher.Count > 0 Then
                    v.ArtikelnummerPvSpeicher = Me.PVSpeicher.Artikelnummer
                Else
                    v.ArtikelnummerPvSpeicher = String.Empty
                End If
            Next
        End If
    End Sub


#End Region

End Class
End Namespace
