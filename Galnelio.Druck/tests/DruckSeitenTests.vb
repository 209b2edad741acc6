Imports System.IO
Imports Galnelio.Druck

Public Class DruckSeitenTests
    <Fact>
    Public Sub SeitenbilderAufPlatteUndSeitenzahlJeAuftrag()
        ' The folder gets a unique name and a trailing separator, because the check below joins
        ' the folder and the file name by plain concatenation.
        Dim ordner As String = Path.Combine(Path.GetTempPath(), "druck_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(ordner)
        Dim engine As New AufzeichnendeEngine()
        engine.addPrintRage(New PrintRangeBrushes())
        ' Page files are named FileName, separator and page number, so the two pages become
        ' seite_1.png and seite_2.png.
        engine.PrintToImage.BilderAufFestplatteSpeichern = True
        engine.PrintToImage.OutputPath = ordner
        engine.PrintToImage.FileName = "seite"
        engine.PrintToImage.SeperatorFileNameAndNummer = "_"

        engine.Drucke()
        Assert.Equal({"seite_1.png", "seite_2.png"}, Directory.GetFiles(ordner).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Using bild As Image = Image.FromFile(ordner & "seite_2.png")
            ' The saved PNG must have the same size as the matching page image kept in memory.
            Assert.Equal(engine.Bilder(1).Size, bild.Size)
        End Using

        ' ein zweiter Auftrag derselben Engine zählt seine Seiten neu
        engine.Texte.Clear()
        engine.Drucke()
        ' Footers are built from the engine name and version given in the AufzeichnendeEngine
        ' constructor. The second job numbers its pages from 1 again, not from 3.
        Assert.Equal({"Test - 1.2 - 1 / 1 / 2", "Test - 1.2 - 2 / 2 / 2"}, engine.Texte.Where(Function(t) t.StartsWith("Test - ")))
        Directory.Delete(ordner, True)
    End Sub

    <Fact>
    Public Sub DruckOhneBereichWirdAbgelehnt()
        ' Printing with no range added fails, and the exception carries a NullReferenceException
        ' inside it.
        Dim fehler = Assert.ThrowsAny(Of Exception)(Sub() Call New AufzeichnendeEngine().Drucke())
        Assert.IsType(Of NullReferenceException)(fehler.InnerException)
    End Sub

    ' Findet die Vorschau den Druckknopf ihrer Werkzeugleiste nicht (wie unter Mono), gilt er als nicht sichtbar.
    <Fact>
    Public Sub VorschauOhneDruckknopf()
        Using vorschau As New Galnelio.Printing.PrintPreviewDialog(Nothing, "Test", New System.Drawing.Printing.PrintDocument())
            Assert.False(vorschau.ShowCloseButtonOnToolStrip)
        End Using
    End Sub
End Class
