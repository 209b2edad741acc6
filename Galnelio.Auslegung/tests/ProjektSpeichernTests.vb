Imports System.IO
Imports System.Xml
Imports Galnelio.Auslegung

Public Class ProjektSpeichernTests

    ''' <summary>
    ''' Writes the design inside a Kombination element that this helper opens and closes, since
    ''' WriteXml writes only the content.
    ''' </summary>
    Private Shared Function Schreibe(ByVal p_Kombination As Kombination.Data) As String
        Dim l_Text As New StringWriter
        Using l_Writer As XmlWriter = XmlWriter.Create(l_Text)
            l_Writer.WriteStartElement("Kombination")
            p_Kombination.WriteXml(l_Writer)
            l_Writer.WriteEndElement()
        End Using
        Return l_Text.ToString()
    End Function

    ''' <summary>
    ''' Reads into a fresh Kombination.Data; MoveToContent puts the reader on the root element
    ''' before ReadXml consumes it.
    ''' </summary>
    Private Shared Function Lies(ByVal p_Xml As String) As Kombination.Data
        Dim l_Gelesen As New Kombination.Data
        Using l_Reader As XmlReader = XmlReader.Create(New StringReader(p_Xml))
            l_Reader.MoveToContent()
            l_Gelesen.ReadXml(l_Reader)
        End Using
        Return l_Gelesen
    End Function

    Private Shared Function Auslegung() As Kombination.Data
        ' A design with one wiring: terminals on two trackers, module distributor and Y-plug stages, cabling.
        Dim l_WR As TestWechselrichter = AuslegungTests.Wechselrichter("WR-8000-2", 2, 8000D)
        ' 7650.5 and 180.25 carry fractional parts, which the culture test below relies on to show
        ' the decimal separator survives.
        Dim l_Verschaltung As New Verschaltung With {.Wechselrichter = l_WR, .PVModul = AuslegungTests.Modul(), .ArrAnschlussklemmen = New Anschlussklemme.DataList,
            .ModulverteilerBenoetigt = True, .TechnischOK = True, .EnergieErtrag_kWh = 7650.5, .LeistungsPeak_WproQm = 180.25,
            .ModulverteilerStufe1 = New Stufe.Modulverteiler(Nothing, 2), .StufeYStecker1 = New Stufe.YStecker With {.Anzahl = 1, .YSteckerStecker = New TestVerbinder With {.Artikelnummer = "Y-ST"}, .YSteckerBuchse = New TestVerbinder With {.Artikelnummer = "Y-BU"}}}
        ' Terminals 0 and 2 of 4 are filled, for trackers 0 and 1; terminals 1 and 3 stay empty
        ' and read back with no strings.
        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(4, 0, 16, 1, 0, 0, 30, 0, AuslegungTests.Modul())
        l_Verschaltung.ArrAnschlussklemmen.setAnschlussklemme(4, 2, 10, 1, 1, 1, 15, -90, AuslegungTests.Modul())
        ' A cable run list from index 2 to 5 whose run array is replaced by a single 12.5 m run.
        Dim l_Strecken As New Verkabelung.StreckeList(2, 5)
        l_Strecken.m_arrVerkableungStreckeListe = {New Verkabelung.Strecke(Nothing, 12.5D, Nothing, Nothing, Nothing, 1)}
        l_Verschaltung.Verkabelung = New Verkabelung.Data With {.KabelStreckeListeArr = New Verkabelung.StreckeListeArray}
        l_Verschaltung.Verkabelung.KabelStreckeListeArr.addStreckeliste(l_Strecken)
        Dim l_Kombination As New Kombination.Data
        ' The wiring is added with count 3, which comes back as m_listVerschaltungenWieOft.
        l_Kombination.addVerschaltung(l_Verschaltung, 3)
        Return l_Kombination
    End Function

    <Fact>
    Public Sub AuslegungWirdInXmlGeschriebenUndGleichGelesen()
        Dim l_Kombination As Kombination.Data = Auslegung()
        Dim l_Gelesen As Kombination.Data = Lies(Schreibe(l_Kombination))

        ' The shared Kombination.Data.Equals compares the written and read designs as a whole; the
        ' asserts below check single values directly.
        Assert.True(Kombination.Data.Equals(l_Kombination, l_Gelesen))
        Dim l_V As Verschaltung = l_Gelesen.getVerschaltungen(False).Single()
        Assert.Equal("WR-8000-2", l_V.Wechselrichter.Artikelnummer)
        Assert.Equal(3, l_Gelesen.m_listVerschaltungenWieOft.Single())
        Assert.Equal(7650.5, l_V.EnergieErtrag_kWh)
        Assert.Equal(2, l_V.ModulverteilerStufe1.Anzahl)
        ' CObj puts the integer and the string into one Object array so both compare in one
        ' assert.
        Assert.Equal({1, "Y-BU"}, {CObj(l_V.StufeYStecker1.Anzahl), l_V.StufeYStecker1.YSteckerBuchse.Artikelnummer})
        Assert.Equal({1, 0, 1, 0}, l_V.ArrAnschlussklemmen.getAnschlussklemmen().Select(Function(k) k.AnzahlStrings).ToArray())
        Assert.Equal(-90.0, l_V.ArrAnschlussklemmen.getAnschlussklemme(2).Ausrichtung)
        Dim l_Liste As Verkabelung.StreckeList = l_V.Verkabelung.KabelStreckeListeArr.getkabelstreckenlistenarr().Single()
        Assert.Equal({2, 5}, {l_Liste.StartIndex, l_Liste.EndIndex})
        Assert.Equal(12.5, l_Liste.m_arrVerkableungStreckeListe.Single().EinfacheLaenge_m)
    End Sub

    <Fact>
    Public Sub VerschaltungMitUnbekanntemWechselrichtertypWirdBeimLesenVerworfen()
        Dim l_Kombination As New Kombination.Data
        l_Kombination.addVerschaltung(New Verschaltung With {.Wechselrichter = AuslegungTests.Wechselrichter("WR-5000-1", 1, 5000D), .PVModul = AuslegungTests.Modul()}, 1)
        ' This second wiring, added with count 2, has an inverter with only an article number and
        ' no trackers.
        l_Kombination.addVerschaltung(New Verschaltung With {.Wechselrichter = New TestWechselrichter With {.Artikelnummer = "WR-X"}, .PVModul = AuslegungTests.Modul()}, 2)
        ' A file from a program with an inverter class this one does not know: the type name no longer resolves.
        Dim l_Xml As String = Schreibe(l_Kombination)
        Dim l_Typ As String = GetType(TestWechselrichter).AssemblyQualifiedName
        ' LastIndexOf hits the type name of the second wiring's inverter, written after the first,
        ' so only that wiring loses its type.
        Dim l_Stelle As Integer = l_Xml.LastIndexOf(l_Typ)
        l_Xml = l_Xml.Substring(0, l_Stelle) & "Unbekannt.Wechselrichter, Unbekannt" & l_Xml.Substring(l_Stelle + l_Typ.Length)

        Dim l_Gelesen As Kombination.Data = Lies(l_Xml)
        ' Single also proves the wiring with the unresolvable type is dropped rather than read in
        ' part.
        Assert.Equal("WR-5000-1", l_Gelesen.getVerschaltungen(False).Single().Wechselrichter.Artikelnummer)
    End Sub

    <Fact>
    Public Sub AuslegungMitUnbekanntemModulUndKabelUndYSteckerOhneBuchseWirdGelesen()
        Dim l_Kombination As Kombination.Data = Auslegung()
        ' The Y-plug stage now has a plug but no socket, which writing and reading must both
        ' handle.
        l_Kombination.getVerschaltungen(False).Single().StufeYStecker1.YSteckerBuchse = Nothing
        ' A file from a program with a module and a cable class this one does not know.
        Dim l_Xml As String = Schreibe(l_Kombination)
        Dim l_Typ As String = GetType(TestPVModul).AssemblyQualifiedName
        ' The search starts at the first IdmAnschlussklemmeValue, so the module type replaced is
        ' the first one written inside the terminal data.
        Dim l_Stelle As Integer = l_Xml.IndexOf(l_Typ, l_Xml.IndexOf("IdmAnschlussklemmeValue"))
        l_Xml = l_Xml.Substring(0, l_Stelle) & "Unbekannt.Modul, Unbekannt" & l_Xml.Substring(l_Stelle + l_Typ.Length)
        ' Puts a Kabel element of an unknown type before every run length, so each run carries
        ' one.
        l_Xml = l_Xml.Replace("<EinfacheLaenge_m>", "<Kabel Typ=""Unbekannt.Kabel, Unbekannt""><Artikelnummer>K</Artikelnummer></Kabel><EinfacheLaenge_m>")

        ' Reading runs on a task and waits at most 30 seconds, so a reader that never returns
        ' fails the test instead of blocking the run.
        Dim l_Lesen = Threading.Tasks.Task.Run(Function() Lies(l_Xml))
        Assert.True(l_Lesen.Wait(TimeSpan.FromSeconds(30)), "no end")
        Dim l_V As Verschaltung = l_Lesen.Result.getVerschaltungen(False).Single()
        Assert.Equal(16, l_V.ArrAnschlussklemmen.getAnschlussklemme(0).AnzahlModuleProString)
        Assert.Equal(12.5, l_V.Verkabelung.KabelStreckeListeArr.getkabelstreckenlistenarr().Single().m_arrVerkableungStreckeListe.Single().EinfacheLaenge_m)
        ' The changed design, socket removed, still compares equal after a plain round trip.
        Assert.True(Kombination.Data.Equals(l_Kombination, Lies(Schreibe(l_Kombination))))
    End Sub

    <Fact>
    Public Sub OptimiererAdapterUndStrangkoppelleitungBehaltenIhreAnzahl()
        Dim l_Kombination As Kombination.Data = Auslegung()
        Dim l_Geschrieben As Verschaltung = l_Kombination.getVerschaltungen(False).Single()
        ' 26 optimizers of one article; the counts 26, 2 and 3 differ, so each assert identifies
        ' its own field.
        l_Geschrieben.DCOptimierer = New Stufe.DCOptimierer(New TestDCOptimierer With {.Artikelnummer = "DCO-350"}, 26)
        l_Geschrieben.AdapterStufe = New Stufe.Adapter With {.Anzahl = 2}
        l_Geschrieben.Strangkoppelleitung = New Stufe.StrangkoppelleitungStufe With {.Anzahl = 3}

        Dim l_V As Verschaltung = Lies(Schreibe(l_Kombination)).getVerschaltungen(False).Single()
        Assert.Equal({26, 2, 3}, {l_V.DCOptimierer.Anzahl, l_V.AdapterStufe.Anzahl, l_V.Strangkoppelleitung.Anzahl})
        Assert.Equal("DCO-350", l_V.DCOptimierer.Optimierer.Artikelnummer)
    End Sub

    <Fact>
    Public Sub AuslegungAusDeutscherKulturWirdInAndererGleichGelesen()
        ' The thread's culture is kept and restored in Finally so later tests on this thread do
        ' not run under de-DE.
        Dim l_Kultur As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Dim l_Deutsch As New Globalization.CultureInfo("de-DE")
            Threading.Thread.CurrentThread.CurrentCulture = l_Deutsch
            ' Under de-DE the decimal separator is a comma; the read value must still be 7650.5
            ' under the invariant culture, which uses a point.
            Dim l_Xml As String = Schreibe(Auslegung())
            ' Read on a machine with a point, and on the same machine.
            For Each l_Lesen In {Globalization.CultureInfo.InvariantCulture, l_Deutsch}
                Threading.Thread.CurrentThread.CurrentCulture = l_Lesen
                Assert.Equal(7650.5, Lies(l_Xml).getVerschaltungen(False).Single().EnergieErtrag_kWh)
            Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = l_Kultur
        End Try
    End Sub

    <Fact>
    Public Sub GeaenderteStreckenlisteErsetztDieAlteUndIndizesZaehlenBeimVergleich()
        ' Taken from a fresh design, whose list runs from 2 to 5 with one 12.5 m run.
        Dim l_Listen As Verkabelung.StreckeListeArray = Auslegung().getVerschaltungen(False).Single().Verkabelung.KabelStreckeListeArr
        ' Same start and end index and as many runs as before, but a longer run.
        Dim l_Neu As New Verkabelung.StreckeList(2, 5)
        l_Neu.m_arrVerkableungStreckeListe = {New Verkabelung.Strecke(Nothing, 20D, Nothing, Nothing, Nothing, 1)}
        ' True means the list with equal indices and run count replaced the stored one; the length
        ' then reads 20 m.
        Assert.True(l_Listen.addStreckeliste(l_Neu))
        Assert.Equal(20.0, l_Listen.getkabelstreckenlistenarr().Single().m_arrVerkableungStreckeListe.Single().EinfacheLaenge_m)
        ' Adding the same list again returns False.
        Assert.False(l_Listen.addStreckeliste(l_Neu))
        ' Two lists with no runs and different start indices are not equal, so the indices take
        ' part in the comparison.
        Assert.False(Verkabelung.StreckeList.Equals(New Verkabelung.StreckeList(2, 5), New Verkabelung.StreckeList(3, 5)))
    End Sub

End Class
