' Prints roof drawings: items are given as GraphicsPaths in centimetres relative to a start point,
' are converted to page coordinates (x to the right, y upwards, scaled by a factor), optionally
' clipped to the roof outline, and then filled, outlined, labelled or covered with images. The
' item-list methods pass each item to one of the drucke_Dachzeichnung_Objekt overloads. Each
' overload first rewrites the path in place through drucke_Dachzeichnung_convertPts and then hands
' fills, outlines, images and text to the shared PrintEngine. Dimensioning collects coordinate
' values before drawing, because drawing turns every item path into page coordinates. It then
' draws either one dimension per item through drucke_Dachzeichnung_Bemassung or outer dimension
' chains along the left and bottom edges. Several steps translate and rotate the PrintEngine
' transform for a moment and must undo each change in reverse order.
Imports Microsoft.VisualBasic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.IO
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Galnelio.Druck.PrintEngine

''' <summary>
''' die Klasse <see cref="PrintRangeDachzeichnung"/> stellt eine Teilklasse (<see cref="PrintRange"/>) dar,
''' die die Logik zum Drucken von Dachzeichnungen (Items, Bilder, Bemassungen) enthält
''' </summary>
Public MustInherit Class PrintRangeDachzeichnung
    Inherits PrintRange

    ''' <summary>
    ''' Protected, so only derived classes can create instances; those classes also supply texts,
    ''' colours, brushes and pens through the MustOverride members.
    ''' </summary>
    Protected Sub New()
    End Sub


    ''' <summary>
    ''' anhand des p_TextKey kann ein Text aus der Sprachdatei geholt werden
    ''' </summary>
    ''' <param name="p_TextKey"></param>
    ''' <returns></returns>
    Protected MustOverride Function getText(p_TextKey As String) As String

    ''' <summary>
    ''' anhand einer TextNr kann ein Text aus der Sprachdatei eingelesen werden
    ''' </summary>
    ''' <param name="p_TextNummer"></param>
    ''' <returns></returns>
    Protected MustOverride Function getText(p_TextNummer As Integer) As String

    ''' <summary>
    ''' erstellt/initialisiert alle Farben, die beim Druck eingesetzt werden können
    ''' </summary>
    Protected MustOverride Sub initFarben()

    ''' <summary>
    ''' erstellt/initialisiert alle <see cref="Brush"/>es die beim Druck eingesetzt werden können
    ''' </summary>
    Protected MustOverride Sub initPinsel()

    ''' <summary>
    ''' erstellt/initialisiert alle Pens, die beim Druck eingesetzt werden können
    ''' </summary>
    Protected MustOverride Sub initStifte()

    ''' <summary>
    ''' Checks whether the list already holds a value whose distance to p_Value is strictly less
    ''' than the tolerance, using a linear scan. Example: with the default 0.001, 2.0005 matches a
    ''' stored 2.0, but 2.001 does not. This lets coordinates from floating-point bounds that differ
    ''' only by rounding count as one dimension position.
    ''' </summary>
    Protected Overridable Function istWertMitToleranzInListeVorhanden(p_arr As List(Of Single), p_Value As Single, Optional p_toleranz As Single = 0.001F) As Boolean
        ' A missing or empty list can contain nothing, so the answer is False without scanning.
        If p_arr Is Nothing Then
            Return False
        End If
        If p_arr.Count <= 0 Then
            Return False
        End If
        For Each tempWert As Single In p_arr
            If Math.Abs(tempWert - p_Value) < p_toleranz Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Moves a region from centimetre coordinates to page coordinates by transforming it in place
    ''' and returning the same instance. The Matrix calls prepend by default, so a point is first
    ''' scaled by the factor, then mirrored in y, then shifted to the start point. Example: (2, 3)
    ''' with start (100, 200) and factor 10 becomes (120, 170), the same mapping the other
    ''' convertPts overloads use.
    ''' </summary>
    Protected Overridable Function drucke_Dachzeichnung_convertPts(ByVal p_startPT As PointF, ByVal p_faktor As Single, p_reg_cm As Region) As Region

        ' das Koordinaten-System verändern: Verschiebung zum Startpunkt,
        ' umgekehrter Y-Wert (Werte wachsen nach oben) und Faktor anwenden
        Dim myMatrix As Matrix

        ' The order Translate, Scale(1, -1), Scale(faktor) matters. Because each call is
        ' prepended, reordering it would shift by an amount that gets scaled, or mirror the
        ' offset.
        myMatrix = New Matrix()
        ' Verschiebung 
        myMatrix.Translate(p_startPT.X, p_startPT.Y)
        ' x, -y
        myMatrix.Scale(1, -1)
        ' cm in pixel umrechnen
        myMatrix.Scale(p_faktor, p_faktor)

        p_reg_cm.Transform(myMatrix)

        Return p_reg_cm

    End Function

    ''' <summary>
    ''' Rewrites the path in place: each point maps to (startX + x·faktor, startY − y·faktor). Every
    ''' later step (regions, bounds, text placement) relies on the path being in page units after
    ''' this call. A path must therefore go through it only once, or it gets scaled and offset a
    ''' second time.
    ''' </summary>
    Protected Overridable Sub drucke_Dachzeichnung_convertPts(ByVal p_startPT As PointF, ByVal p_faktor As Single, p_path As GraphicsPath)

        Dim lstPts As New List(Of PointF)

        Dim pts() As PointF

        Dim iZaehl As Integer

        Dim el As PointF

        '-----------------------------------------------------------------
        ' die Punkte des Paths einzeln holen und umrechnen
        '
        pts = p_path.PathPoints

        iZaehl = 0

        Do While (iZaehl < pts.Length)
            el = pts(iZaehl)
            ' The y value is subtracted so that larger centimetre y values appear higher on the
            ' page, matching the mirrored Matrix of the region overload.
            lstPts.Add(New PointF(p_startPT.X + el.X * p_faktor, p_startPT.Y - el.Y * p_faktor))
            iZaehl += 1
        Loop

        ' und konvertierte Punkte zurück in path
        '
        p_path.Reset()
        ' The path is rebuilt as one closed polygon from all its former points, so several figures
        ' or curve segments collapse into a single polygon of straight edges.
        p_path.AddPolygon(lstPts.ToArray)

    End Sub

    ''' <summary>
    ''' Converts a point array with the same mapping as the path overload and replaces the caller's
    ''' array with a new one through ByRef. The original array object is left untouched.
    ''' </summary>
    Protected Overridable Sub drucke_Dachzeichnung_convertPts(ByVal p_startPT As PointF, ByVal p_faktor As Single, ByRef p_arrPTS() As PointF)

        Dim lstPtsEinzel As List(Of PointF)

        Dim pts() As PointF

        Dim iZaehl As Integer

        Dim el As PointF

        ' A Nothing array is left as Nothing and the caller's reference does not change.
        If (p_arrPTS Is Nothing) Then
            Exit Sub
        End If

        lstPtsEinzel = New List(Of PointF)

        '-----------------------------------------------------------------
        ' die Punkte einzeln holen und umrechnen
        '
        pts = p_arrPTS

        iZaehl = 0

        Do While (iZaehl < pts.Length)

            el = pts(iZaehl)

            Call lstPtsEinzel.Add(New PointF(p_startPT.X + el.X * p_faktor, p_startPT.Y - el.Y * p_faktor))
            iZaehl += 1
        Loop

        p_arrPTS = lstPtsEinzel.ToArray

    End Sub

    ''' <summary>
    ''' Draws one item in plain colours. In clip mode only the part inside the roof outline is
    ''' filled and no border is drawn. Otherwise the whole converted polygon is filled and then
    ''' outlined with a one-pixel pen in the border colour.
    ''' </summary>
    Protected Overridable Sub drucke_Dachzeichnung_Objekt(ByVal p_startPT As PointF, ByVal p_faktor As Single, ByVal p_pathObjekt As GraphicsPath, ByVal p_fillColor As Color, ByVal p_borderColor As Color, ByVal p_arrDachpunkte() As PointF, ByVal p_checkSchnittmenge As Boolean)

        ' den umgerechneten rectangle Path noch in cm umrechnen, sonst druckt er 1 pixel = 1 cm
        Call drucke_Dachzeichnung_convertPts(p_startPT, p_faktor, p_pathObjekt)

        ' The roof points arrive in centimetres like the item, so they go through the same
        ' conversion before the intersection; otherwise the two shapes would be in different
        ' units.
        If (p_checkSchnittmenge) Then
            ' innerhalb der Schnittmenge (innnerhalb der Dachpunkte) zeichnen
            '
            Dim reg_schnittmenge = New Region(p_pathObjekt)

            Dim path_DachPunkte As New GraphicsPath
            path_DachPunkte.AddPolygon(p_arrDachpunkte)
            Call drucke_Dachzeichnung_convertPts(p_startPT, p_faktor, path_DachPunkte)
            Call reg_schnittmenge.Intersect(path_DachPunkte)

            ' An empty fill colour skips the clipped fill completely, so in clip mode such an item
            ' leaves nothing on the page.
            If (Not p_fillColor.IsEmpty) Then
                Call Me.PrintEngine.doPrintRegion(New SolidBrush(p_fillColor), reg_schnittmenge)
            End If
        Else
            Call Me.PrintEngine.doPrintPolygon(New SolidBrush(p_fillColor), p_pathObjekt)

            ' mit Rand
            Call Me.PrintEngine.doPrintPolygon(New Pen(p_borderColor), p_pathObjekt)
        End If

    End Sub

    ''' <summary>
    ''' Like the plain overload, but it takes a brush and pen and can print a name centred in the
    ''' item. The fill is drawn only when a brush is given. The name is tried at font size 6 and
    ''' then shrunk in 0.5 steps until its measured size fits the item's page bounds. If it still
    ''' does not fit at size 1.0, no text is printed.
    ''' </summary>
    Protected Overridable Sub drucke_Dachzeichnung_Objekt(ByVal p_startPT As PointF, ByVal p_faktor As Single, ByVal p_pathObjekt As GraphicsPath, ByVal p_nameObject As String, ByVal p_brushFillRegion As Brush, ByVal p_penBorder As Pen, ByVal p_arrDachpunkte() As PointF, ByVal p_checkSchnittmenge As Boolean)

        ' den umgerechneten rectangle Path noch in cm umrechnen, sonst druckt er 1 pixel = 1 cm
        Call drucke_Dachzeichnung_convertPts(p_startPT, p_faktor, p_pathObjekt)

        If (p_checkSchnittmenge) Then
            ' nur die Teile drucken, die innerhalb der Dachpunkte sind
            '
            Dim reg_schnittmenge = New Region(p_pathObjekt)

            Dim path_DachPunkte As New GraphicsPath
            path_DachPunkte.AddPolygon(p_arrDachpunkte)
            Call drucke_Dachzeichnung_convertPts(p_startPT, p_faktor, path_DachPunkte)
            Call reg_schnittmenge.Intersect(path_DachPunkte)

            ' A Nothing brush means no fill; in clip mode the outline is never drawn, so nothing
            ' is printed for the item in that case.
            If (Not p_brushFillRegion Is Nothing) Then
                Call Me.PrintEngine.doPrintRegion(p_brushFillRegion, reg_schnittmenge)
            End If
        Else
            If (Not p_brushFillRegion Is Nothing) Then
                Call Me.PrintEngine.doPrintPolygon(p_brushFillRegion, p_pathObjekt)
            End If

            Call Me.PrintEngine.doPrintPolygon(p_penBorder, p_pathObjekt)
        End If

        ' drucke Text in der Mitte
        If (Not (String.IsNullOrEmpty(p_nameObject))) Then
            ' The border width is read here but does not enter the text fitting below.
            Dim breiteRand As Integer = 0
            If (Not p_penBorder Is Nothing) Then
                breiteRand = CInt(p_penBorder.Width)
            End If

            ' Size 6 is the start and largest size of the fitting loop.
            Dim fontAkt As Font = New Font("Arial", 6, FontStyle.Regular)

            Dim rectf_Text As RectangleF = New RectangleF()
            Dim sizeNameObjekt As SizeF

            ' The measurement is limited to the item's width, so long names wrap. The resulting
            ' width then serves as the layout width for every smaller trial size.
            sizeNameObjekt = Me.PrintEngine.MeasureString(p_nameObject, fontAkt, p_pathObjekt.GetBounds().Width)
            rectf_Text.Width = sizeNameObjekt.Width
            sizeNameObjekt = Me.PrintEngine.MeasureString(p_nameObject, fontAkt, p_pathObjekt.GetBounds().Width)
            rectf_Text.Height = sizeNameObjekt.Height

            ' Text im Pfad zentrieren
            rectf_Text.X = p_pathObjekt.GetBounds().X + p_pathObjekt.GetBounds().Width / 2 - rectf_Text.Width / 2
            ' Centres the measurement rectangle on the item. The final print uses the whole object
            ' bounds with CenterMiddle alignment, which centres the text as well.
            rectf_Text.Y = p_pathObjekt.GetBounds().Y + p_pathObjekt.GetBounds().Height / 2 - rectf_Text.Height / 2

            Dim textPasst As Boolean = False

            Dim rectf_ObjektBounds As RectangleF = p_pathObjekt.GetBounds()

            Dim sizeText As SizeF = New SizeF(rectf_Text.Width, rectf_Text.Height)

            Dim fontDruck As Font = fontAkt

            Dim fontsize As Single = fontAkt.Size

            ' wenn der Text groesser ist als ein Item, muss der Text kleiner gedruckt werden
            Do While (fontsize >= 1.0)
                ' On the first pass fontDruck still refers to fontAkt, which must survive until
                ' the end. Only the trial fonts built inside the loop are disposed before the next
                ' one replaces them.
                If (Not fontDruck Is fontAkt) Then
                    fontDruck.Dispose()
                End If
                fontDruck = New Font(fontAkt.FontFamily, fontsize, fontAkt.Style)
                sizeText = Me.PrintEngine.MeasureString(p_nameObject, fontDruck, rectf_Text.Width)

                ' nur wenn der ganze Text in den Pfad passt, wird er gedruckt
                If (rectf_ObjektBounds.Width >= sizeText.Width) AndAlso (rectf_ObjektBounds.Height >= sizeText.Height) Then
                    textPasst = True
                    Exit Do
                End If

                ' Steps are 6, 5.5, … down to 1.0, which gives eleven attempts at most.
                fontsize -= 0.5F
            Loop

            If (textPasst) Then
                Call Me.PrintEngine.doPrintText(p_nameObject, fontDruck, Brushes.Black, rectf_ObjektBounds, Galnelio.Druck.PrintEngine.Alignment.CenterMiddle)
            End If

            ' The last trial font is disposed whether or not the text was printed; fontAkt is
            ' disposed separately because it was never replaced.
            If (Not fontDruck Is fontAkt) Then
                fontDruck.Dispose()
            End If
            fontAkt.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' The same fill-and-outline logic as the named overload, but without any text; the name-less
    ''' branch of drucke_Dachzeichnung_Items uses it.
    ''' </summary>
    Protected Overridable Sub drucke_Dachzeichnung_Objekt(ByVal p_startPT As PointF, ByVal p_faktor As Single, ByVal p_pathObjekt As GraphicsPath, ByVal p_brushFillRegion As Brush, ByVal p_penBorder As Pen, ByVal p_arrDachpunkte() As PointF, ByVal p_checkSchnittmenge As Boolean)

        ' den umgerechneten rectangle Path noch in cm umrechnen, sonst druckt er 1 pixel = 1 cm
        Call drucke_Dachzeichnung_convertPts(p_startPT, p_faktor, p_pathObjekt)

        If (p_checkSchnittmenge) Then
            ' nur die Teile drucken, die innerhalb der Dachpunkte sind
            '
            Dim reg_schnittmenge = New Region(p_pathObjekt)

            Dim path_DachPunkte As New GraphicsPath
            path_DachPunkte.AddPolygon(p_arrDachpunkte)

            Call drucke_Dachzeichnung_convertPts(p_startPT, p_faktor, path_DachPunkte)

            Call reg_schnittmenge.Intersect(path_DachPunkte)

            If Not p_brushFillRegion Is Nothing Then
                Call Me.PrintEngine.doPrintRegion(p_brushFillRegion, reg_schnittmenge)
            End If
        Else
            If (Not p_brushFillRegion Is Nothing) Then
                Call Me.PrintEngine.doPrintPolygon(p_brushFillRegion, p_pathObjekt)
            End If

            Call Me.PrintEngine.doPrintPolygon(p_penBorder, p_pathObjekt)
        End If

    End Sub

    ''' <summary>
    ''' Prints an image for the item. In clip mode the image goes into the intersection of item and
    ''' roof outline. Otherwise it goes into the rectangular bounds of the converted path, so a
    ''' non-rectangular item is covered over its bounding box. A Nothing image prints nothing.
    ''' </summary>
    Protected Overridable Sub drucke_Dachzeichnung_Objekt(ByVal p_startPT As PointF, ByVal p_faktor As Single, ByVal p_pathObjekt As GraphicsPath, ByVal p_picture As Bitmap, ByVal p_arrDachpunkte() As PointF, ByVal p_checkSchnittmenge As Boolean)

        ' den umgerechneten rectangle Path noch in cm umrechnen, sonst druckt er 1 pixel = 1 cm
        Call drucke_Dachzeichnung_convertPts(p_startPT, p_faktor, p_pathObjekt)

        ' innerhalb der Schnittmenge (innnerhalb der Dachpunkte) zeichnen
        If (p_checkSchnittmenge) Then

            Dim reg_schnittmenge = New Region(p_pathObjekt)

            Dim path_DachPunkte As New GraphicsPath
            path_DachPunkte.AddPolygon(p_arrDachpunkte)
            Call drucke_Dachzeichnung_convertPts(p_startPT, p_faktor, path_DachPunkte)

            Call reg_schnittmenge.Intersect(path_DachPunkte)

            If (Not p_picture Is Nothing) Then
                Call Me.PrintEngine.doPrintImage(p_picture, reg_schnittmenge)
            End If
        Else
            If (Not p_picture Is Nothing) Then
                Call Me.PrintEngine.doPrintImage(p_picture, p_pathObjekt.GetBounds)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Image overload used by drucke_Dachzeichnung_Items when a list of item images is given. In
    ''' clip mode it behaves like the simpler image overload, and the brush and pen are not used.
    ''' Without clipping, a path of exactly five points is split: the image fills the bounds of
    ''' points 0, 1, 3 and 4, and the triangle 1-2-3 is filled and outlined instead of being covered
    ''' by the image.
    ''' </summary>
    Protected Overridable Sub drucke_Dachzeichnung_Objekt(ByVal p_startPT As PointF, ByVal p_faktor As Single, ByVal p_pathObjekt As GraphicsPath, ByVal p_picture As Bitmap, ByVal p_arrDachpunkte() As PointF, ByVal p_checkSchnittmenge As Boolean, ByVal p_brushFillRegion As Brush, ByVal p_penBorder As Pen)

        Dim path_DachPunkte, path_Rechteck, path_dreiPunkte As GraphicsPath

        Dim reg_schnittmenge As Region

        ' innerhalb der Schnittmenge (innnerhalb der Dachpunkte) zeichnen
        If (p_checkSchnittmenge) Then

            ' den umgerechneten rectangle Path noch in cm umrechnen, sonst druckt er 1 pixel = 1 cm
            Call drucke_Dachzeichnung_convertPts(p_startPT, p_faktor, p_pathObjekt)

            reg_schnittmenge = New Region(p_pathObjekt)

            path_DachPunkte = New GraphicsPath()
            path_DachPunkte.AddPolygon(p_arrDachpunkte)
            Call drucke_Dachzeichnung_convertPts(p_startPT, p_faktor, path_DachPunkte)

            Call reg_schnittmenge.Intersect(path_DachPunkte)

            If (Not p_picture Is Nothing) Then
                Call Me.PrintEngine.doPrintImage(p_picture, reg_schnittmenge)
            End If
        Else
            ' den umgerechneten rectangle Path noch in cm umrechnen, sonst druckt er 1 pixel = 1 cm
            Call drucke_Dachzeichnung_convertPts(p_startPT, p_faktor, p_pathObjekt)

            If (Not p_picture Is Nothing) Then
                ' PathPoints is read after the conversion, which rebuilt the path as one polygon,
                ' so the count reflects the polygon's vertices. Any other count falls back to
                ' printing the image over the whole bounds.
                If (p_pathObjekt.PathPoints.GetLength(0) = 5) Then
                    ' -> das Bild nur im Rechteck aus den Punkten 0, 1, 3 und 4 drucken
                    path_Rechteck = New GraphicsPath()
                    ' Points 0, 1, 3 and 4 span the rectangular part; point 2 is left out so the
                    ' image stops before the triangular tip.
                    path_Rechteck.AddPolygon(New PointF() {p_pathObjekt.PathPoints(0), p_pathObjekt.PathPoints(1), p_pathObjekt.PathPoints(3), p_pathObjekt.PathPoints(4)})

                    Call Me.PrintEngine.doPrintImage(p_picture, path_Rechteck.GetBounds)

                    ' -> das Dreieck aus den Punkten 1, 2 und 3 fuellen und umranden
                    path_dreiPunkte = New GraphicsPath()
                    path_dreiPunkte.AddPolygon(New PointF() {p_pathObjekt.PathPoints(1), p_pathObjekt.PathPoints(2), p_pathObjekt.PathPoints(3)})

                    If (Not p_brushFillRegion Is Nothing) Then
                        Call Me.PrintEngine.doPrintPolygon(p_brushFillRegion, path_dreiPunkte)
                    End If

                    ' The triangle's outline is drawn even without a fill brush.
                    Call Me.PrintEngine.doPrintPolygon(p_penBorder, path_dreiPunkte)
                Else
                    Call Me.PrintEngine.doPrintImage(p_picture, p_pathObjekt.GetBounds)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Prints items with one colour per item from p_arrFarben and an optional name per item from
    ''' p_arrBezeichnungen. Both lists are read by the same index as p_arrItempunkte, so each needs
    ''' at least as many entries as there are item slots; a shorter list throws
    ''' ArgumentOutOfRangeException. Nothing slots are skipped but still use up their index.
    ''' </summary>
    Protected Overridable Sub drucke_Dachzeichnung_ItemsDerStrangverschaltung(ByVal p_startPT As PointF, ByVal p_arrDachpunkte() As PointF, ByVal p_arrItempunkte() As GraphicsPath, ByVal p_arrFarben As List(Of Color), ByVal p_arrBezeichnungen As List(Of String), ByVal p_faktor As Single, ByVal p_checkSchnittmenge As Boolean)

        If p_arrItempunkte Is Nothing Then
            Exit Sub
        End If

        Dim iZaehl As Integer

        Dim path_item As GraphicsPath

        Dim nameObjekt As String

        For iZaehl = 0 To p_arrItempunkte.GetLength(0) - 1
            path_item = p_arrItempunkte(iZaehl)
            If (path_item Is Nothing) Then
                Continue For
            End If

            nameObjekt = ""
            If (Not p_arrBezeichnungen Is Nothing) Then
                If (Not (String.IsNullOrEmpty(p_arrBezeichnungen.Item(iZaehl)))) Then
                    nameObjekt = p_arrBezeichnungen.Item(iZaehl)
                End If
            End If

            ' The brush and pen exist only for this one item and are disposed by Using as soon as
            ' the item has been drawn; a black 0.5 pen outlines every item.
            Using brushItem As New SolidBrush(p_arrFarben.Item(iZaehl)), penItem As New Pen(Color.Black, 0.5F)
                Call drucke_Dachzeichnung_Objekt(p_startPT, p_faktor, path_item, nameObjekt, brushItem, penItem, p_arrDachpunkte, p_checkSchnittmenge)
            End Using
        Next

    End Sub

    ''' <summary>
    ''' Prints every non-Nothing item with the same fill and border colour by passing each one to
    ''' the colour overload of drucke_Dachzeichnung_Objekt.
    ''' </summary>
    Protected Overridable Sub drucke_Dachzeichnung_Items(ByVal p_startPT As PointF, ByVal p_arrDachpunkte() As PointF, ByVal p_arrItempunkte() As GraphicsPath, ByVal p_colItemFill As Color, ByVal p_colItemBorder As Color, ByVal p_faktor As Single, ByVal p_checkSchnittmenge As Boolean)

        If (p_arrItempunkte Is Nothing) Then
            Exit Sub
        End If
        Dim path_item As GraphicsPath
        For Each path_item In p_arrItempunkte
            If (path_item Is Nothing) Then
                Continue For
            End If
            Call drucke_Dachzeichnung_Objekt(p_startPT, p_faktor, path_item, p_colItemFill, p_colItemBorder, p_arrDachpunkte, p_checkSchnittmenge)

        Next

    End Sub

    ''' <summary>
    ''' Forwards to the full overload without names or images, so every item is drawn with the brush
    ''' and pen and the dimensioning options still apply.
    ''' </summary>
    Protected Overridable Sub drucke_Dachzeichnung_Items(ByVal p_startPT As PointF, ByVal p_arrDachpunkte() As PointF, ByVal p_arrItempunkte() As GraphicsPath, ByVal p_SolidBrushItemFill As Brush, ByVal p_PenItemBorder As Pen, ByVal p_faktor As Single, ByVal p_checkSchnittmenge As Boolean, ByVal p_Bemassung As Boolean, Optional ByVal p_BemassungsArt As BemassungsArtenDachzeichnung = BemassungsArtenDachzeichnung.KeineBemassung)

        drucke_Dachzeichnung_Items(p_startPT, p_arrDachpunkte, p_arrItempunkte, Nothing, Nothing, p_SolidBrushItemFill, p_PenItemBorder, p_faktor, p_checkSchnittmenge, p_Bemassung, p_BemassungsArt)

    End Sub

    ''' <summary>
    ''' The main item routine. It first collects the item coordinates needed for dimensioning, then
    ''' draws each item (image before name before plain fill), and finally draws the chosen kind of
    ''' dimensioning. The order is required: drawing rewrites each item path into page coordinates,
    ''' so the centimetre values must be read beforehand. The dimensioning code afterwards relies on
    ''' the paths already being in page coordinates.
    ''' </summary>
    Protected Overridable Sub drucke_Dachzeichnung_Items(ByVal p_startPT As PointF, ByVal p_arrDachpunkte() As PointF, ByVal p_arrItempunkte() As GraphicsPath, ByVal p_arrItemNamen As List(Of String), ByVal p_arrItemBild As List(Of Image), ByVal p_SolidBrushItemFill As Brush, ByVal p_PenItemBorder As Pen, ByVal p_faktor As Single, ByVal p_checkSchnittmenge As Boolean, ByVal p_Bemassung As Boolean, Optional ByVal p_BemassungsArt As BemassungsArtenDachzeichnung = BemassungsArtenDachzeichnung.KeineBemassung)

        Dim iZaehl As Integer

        ' wenn Bemassung angehakt, aber keine Bemassungsart ausgewaehlt, nimm die Standard Bemassungsart
        If (p_Bemassung AndAlso p_BemassungsArt = BemassungsArtenDachzeichnung.KeineBemassung) Then
            ' A caller that asks for dimensions but names no kind gets per-item absolute
            ' dimensions.
            p_BemassungsArt = BemassungsArtenDachzeichnung.AbsoluteBemassungInnen
        End If


        ' wenn p_arrItempunkte Nothing ist, also noch gar nicht erzeugt ist, abbrechen
        '
        If p_arrItempunkte Is Nothing Then
            ' The mode defaulting above still happens, but without items nothing is drawn or
            ' dimensioned.
            Exit Sub
        End If

        ' ok decides whether the text from getText is appended to the dimension labels; it is
        ' False for both outer dimension-chain kinds.
        Dim ok As Boolean = True

        If (p_BemassungsArt = BemassungsArtenDachzeichnung.AbsoluteBemassungAussen OrElse p_BemassungsArt = BemassungsArtenDachzeichnung.RelativeBemassungAussen) Then
            ok = False
        End If

        ' alle X-Werte der Items
        Dim lstXitems As List(Of Single) = Nothing
        ' die unterschiedlichen X-Werte (sortiert)
        Dim lstXkoordinaten As List(Of Single) = Nothing
        Dim lstbeginnendeY_JeXKoordinate As Hashtable = Nothing
        ' alle Y-Werte der Items
        Dim lstYitems As List(Of Single) = Nothing
        ' die unterschiedlichen Y-Werte (sortiert)
        Dim lstYkoordinaten As List(Of Single) = Nothing
        Dim lstbeginnendeX_JeYKoordinate As Hashtable = Nothing

        ' alle Punkte sammeln, damit die Masspfeile zugewiesen werden koennen
        '
        If (p_Bemassung) Then
            lstXitems = New List(Of Single)
            lstXkoordinaten = New List(Of Single)
            lstbeginnendeY_JeXKoordinate = New Hashtable
            lstYitems = New List(Of Single)
            lstYkoordinaten = New List(Of Single)
            lstbeginnendeX_JeYKoordinate = New Hashtable


            ' zuerst alle Werte sammeln und den Wert sammeln, wo der groesste Y-Wert im Rectangle des Items steht
            '
            Dim X, X_Aussenmass, Y, Y_Aussenmass As Single
            Dim pathAussenmass As GraphicsPath


            ' This loop runs before the drawing loop, while the paths are still in centimetres, so
            ' every value collected here is a centimetre value.
            For Each item As GraphicsPath In p_arrItempunkte
                If (item Is Nothing) Then
                    ' Platzhalter, damit lstXitems/lstYitems im Takt mit p_arrItempunkte bleiben
                    lstXitems.Add(0)
                    lstYitems.Add(0)
                    Continue For
                End If

                Dim rectf = item.GetBounds
                X = rectf.X

                ' da es Werte in der Liste mit erlaubter Ungenauigkeit sind,
                ' nur die Werte in die liste aufnehmen, die nicht wirklich gleich sind
                '
                lstXitems.Add(X)
                ' The distinct lists hold each position only once within the 0.001 tolerance, so
                ' several items starting at the same x produce a single dimension tick.
                If (Not istWertMitToleranzInListeVorhanden(lstXkoordinaten, X)) Then
                    lstXkoordinaten.Add(X)
                End If
                ' Records the largest bottom value seen for this x position. The key is matched
                ' exactly, not with the tolerance used for the distinct list.
                Call addMaxValueToReferenzCoordinate(lstbeginnendeY_JeXKoordinate, X, rectf.Bottom)

                ' For relative outer dimensions the right edge of each item and the right edge of
                ' the roof outline also become ticks, so the chain covers the item widths and ends
                ' at the roof's extent.
                If (p_BemassungsArt = BemassungsArtenDachzeichnung.RelativeBemassungAussen) Then
                    X_Aussenmass = rectf.Right

                    If (Not istWertMitToleranzInListeVorhanden(lstXkoordinaten, X_Aussenmass)) Then
                        lstXkoordinaten.Add(X_Aussenmass)
                    End If
                    Call addMaxValueToReferenzCoordinate(lstbeginnendeY_JeXKoordinate, X_Aussenmass, rectf.Bottom)

                    ' Bereich mit Aussenmassen (Dachpunkte) erzeugen

                    pathAussenmass = New GraphicsPath()
                    ' The roof points are taken unconverted, so the outline bounds are in
                    ' centimetres like the item bounds.
                    Call pathAussenmass.AddPolygon(p_arrDachpunkte)

                    X_Aussenmass = pathAussenmass.GetBounds.Right
                    If (Not istWertMitToleranzInListeVorhanden(lstXkoordinaten, X_Aussenmass)) Then
                        lstXkoordinaten.Add(X_Aussenmass)
                    End If
                    Call addMaxValueToReferenzCoordinate(lstbeginnendeY_JeXKoordinate, X_Aussenmass, pathAussenmass.GetBounds.Bottom)

                End If


                ' rectf.Y is the smallest centimetre y of the item, which after the y-mirror
                ' becomes its lower edge on the page.
                Y = rectf.Y

                ' da es Werte in der Liste mit erlaubter Ungenauigkeit sind,
                ' nur die Werte in die liste aufnehmen, die nicht wirklich gleich sind
                '
                lstYitems.Add(Y)
                If (Not istWertMitToleranzInListeVorhanden(lstYkoordinaten, Y)) Then
                    lstYkoordinaten.Add(Y)
                End If
                Call addMaxValueToReferenzCoordinate(lstbeginnendeX_JeYKoordinate, Y, rectf.Right)

                ' As for x: item tops and the roof's top extent become additional ticks on the
                ' vertical chain in relative outer mode.
                If (p_BemassungsArt = BemassungsArtenDachzeichnung.RelativeBemassungAussen) Then
                    Y_Aussenmass = rectf.Bottom

                    If (Not istWertMitToleranzInListeVorhanden(lstYkoordinaten, Y_Aussenmass)) Then
                        lstYkoordinaten.Add(Y_Aussenmass)
                    End If
                    Call addMaxValueToReferenzCoordinate(lstbeginnendeX_JeYKoordinate, Y_Aussenmass, rectf.Right)


                    ' Bereich mit Aussenmassen (Dachpunkte) erzeugen

                    pathAussenmass = New GraphicsPath()
                    Call pathAussenmass.AddPolygon(p_arrDachpunkte)

                    Y_Aussenmass = pathAussenmass.GetBounds.Bottom
                    If (Not istWertMitToleranzInListeVorhanden(lstYkoordinaten, Y_Aussenmass)) Then
                        lstYkoordinaten.Add(Y_Aussenmass)
                    End If
                    Call addMaxValueToReferenzCoordinate(lstbeginnendeX_JeYKoordinate, Y_Aussenmass, pathAussenmass.GetBounds.Left)

                End If

            Next

            ' danach die Werte sortieren
            '
            lstXkoordinaten.Sort()
            lstYkoordinaten.Sort()

        End If


        ' Passes each item to the drawing overload by priority: an image wins over a name, and a
        ' name wins over a plain fill. Each call converts the item path in place.
        For iZaehl = 0 To p_arrItempunkte.GetLength(0) - 1
            If (p_arrItempunkte(iZaehl) Is Nothing) Then
                Continue For
            End If
            ' The entry must really be a Bitmap, because CType on any other Image type throws
            ' InvalidCastException. An image list must be index-aligned with the items.
            If ((Not p_arrItemBild Is Nothing) AndAlso (Not p_arrItemBild(iZaehl) Is Nothing)) Then
                Call drucke_Dachzeichnung_Objekt(p_startPT, p_faktor, p_arrItempunkte(iZaehl), CType(p_arrItemBild(iZaehl), Bitmap), p_arrDachpunkte, p_checkSchnittmenge, p_SolidBrushItemFill, p_PenItemBorder)
            ElseIf ((Not p_arrItemNamen Is Nothing) AndAlso (Not (String.IsNullOrEmpty(p_arrItemNamen(iZaehl))))) Then
                Call drucke_Dachzeichnung_Objekt(p_startPT, p_faktor, p_arrItempunkte(iZaehl), p_arrItemNamen(iZaehl), p_SolidBrushItemFill, p_PenItemBorder, p_arrDachpunkte, p_checkSchnittmenge)
            Else
                Call drucke_Dachzeichnung_Objekt(p_startPT, p_faktor, p_arrItempunkte(iZaehl), p_SolidBrushItemFill, p_PenItemBorder, p_arrDachpunkte, p_checkSchnittmenge)
            End If

        Next


        If (p_Bemassung) Then
            Select Case p_BemassungsArt


                ' Draws one x/y dimension per item from the start point to the item's lower-left
                ' corner. Because the paths are already converted, GetBounds returns page values
                ' here. Example: start (100, 200), factor 10 and an item spanning (2, 3)-(5, 7) cm
                ' give page bounds Left 120 and Bottom 170, labelled "2.00" and "3.00".
                Case BemassungsArtenDachzeichnung.AbsoluteBemassungInnen
                    ' absolute Masse der Items
                    '
                    Dim infoString As String = ""
                    If (ok) Then
                        ' The extra text comes from getText with a resource-table entry and is
                        ' placed after a space behind each value.
                        infoString = " " & getText(ResourceStrings.StringTable.U8IPZoo1I(8066))
                    End If

                    For iZaehl = 0 To p_arrItempunkte.GetLength(0) - 1
                        If (p_arrItempunkte(iZaehl) Is Nothing) Then
                            Continue For
                        End If

                        ' lstXitems and lstYitems still hold the centimetre values from before
                        ' conversion, so the labels show centimetres while the geometry uses page
                        ' points.
                        Call drucke_Dachzeichnung_Bemassung(p_startPT, New PointF(p_arrItempunkte(iZaehl).GetBounds.Left, p_arrItempunkte(iZaehl).GetBounds.Bottom), lstXitems(iZaehl).ToString("0.00") & infoString, lstYitems(iZaehl).ToString("0.00") & infoString)
                    Next


                ' Draws dimension chains: a vertical one left of the start point and a horizontal
                ' one below it. Both lines sit offset_TextBL_Aussenmass page units away from the
                ' start point. Ticks alternate sides so that neighbouring labels do not overlap.
                ' In absolute mode each label is the coordinate itself; in relative mode it is the
                ' distance to the previous tick and is centred in that segment.
                Case BemassungsArtenDachzeichnung.AbsoluteBemassungAussen, BemassungsArtenDachzeichnung.RelativeBemassungAussen
                    ' absolute oder relative Masse der Items als Masskette

                    Dim item_bounds_Aussen As New GraphicsPath
                    Call item_bounds_Aussen.AddPolygon(p_arrDachpunkte)

                    Dim penHilfslinien As New Pen(Color.Black, 0.2F)
                    penHilfslinien.DashStyle = DashStyle.Dot

                    ' flagHilfslinien is True here, so every item gets a cross at its corner.
                    Dim flagHilfslinien As Boolean = True

                    Dim penSchnittpunktzeichen_XY, penMasshaken_XY As Pen
                    Dim brushSchnittpunktzeichen_XY As SolidBrush
                    Dim fontMasslinien_XY As Font

                    Dim item_bounds As RectangleF

                    penSchnittpunktzeichen_XY = New Pen(Color.Black, 0.2F)

                    ' Linien fuer die Masshaken
                    penMasshaken_XY = New Pen(Color.Black, 0.2F)

                    brushSchnittpunktzeichen_XY = New SolidBrush(Color.Black)
                    fontMasslinien_XY = New Font("Arial", 8.0!, FontStyle.Regular)

                    Dim text_Item_bounds_aussen_X As String = ""

                    Dim start_X, start_Y, ende_X, ende_Y As Single
                    Dim rectf_Item_Aussenmass_X As RectangleF

                    Dim alterWert_Item_Aussenmass_X As Single

                    Dim x_min_item, x_max_item, y_min_item, y_max_item As Single

                    Dim istUngerade As Boolean

                    ' The tick half-length is 3, the short overhang of a tick is 1, and together
                    ' they set the offset: 2·3 + 1 = 7 page units from the start point to each
                    ' dimension line.
                    Dim einrueckungsAbstand_Aussenmass As Single = 3


                    Dim durchschnittsLinienAbstand As Single = 1

                    ' Abstand der Masslinien vom Startpunkt
                    Dim offset_TextBL_Aussenmass As Single = 2 * einrueckungsAbstand_Aussenmass + durchschnittsLinienAbstand

                    ' ---------------------------------------
                    ' Schnittpunktzeichen und Hilfslinien je Item

                    For iZaehl = 0 To p_arrItempunkte.GetLength(0) - 1
                        If (p_arrItempunkte(iZaehl) Is Nothing) Then
                            Continue For
                        End If
                        ' The bounds are already in page coordinates because the drawing loop
                        ' converted the paths; Left/Bottom is the item's lower-left corner.
                        item_bounds = p_arrItempunkte(iZaehl).GetBounds

                        If (flagHilfslinien) Then

                            ' Kreuz am Punkt
                            Call Me.PrintEngine.doPrintLine(penSchnittpunktzeichen_XY, item_bounds.Left - 2, item_bounds.Bottom - 2, item_bounds.Left + 2, item_bounds.Bottom + 2)
                            Call Me.PrintEngine.doPrintLine(penSchnittpunktzeichen_XY, item_bounds.Left - 2, item_bounds.Bottom + 2, item_bounds.Left + 2, item_bounds.Bottom - 2)

                        End If

                        ' waagerechte Hilfslinie bis zur senkrechten Masslinie
                        Call Me.PrintEngine.doPrintLine(penHilfslinien, item_bounds.Left, item_bounds.Bottom, p_startPT.X - (offset_TextBL_Aussenmass), item_bounds.Bottom)

                        ' senkrechte Hilfslinie bis zur waagerechten Masslinie
                        Call Me.PrintEngine.doPrintLine(penHilfslinien, item_bounds.Left, item_bounds.Bottom, item_bounds.Left, p_startPT.Y + offset_TextBL_Aussenmass)

                    Next

                    ' die senkrechte Masslinie zeichnen
                    '
                    Call Me.PrintEngine.doPrintLine(penMasshaken_XY, p_startPT.X - (offset_TextBL_Aussenmass), p_startPT.Y,
                                    p_startPT.X - (offset_TextBL_Aussenmass), p_startPT.Y - lstYkoordinaten(lstYkoordinaten.Count - 1) * p_faktor)

                    ' den ersten Masshaken zeichnen (der wird immer gezeichnet)
                    x_min_item = p_startPT.X - (offset_TextBL_Aussenmass) - einrueckungsAbstand_Aussenmass
                    ' The tick at the origin spans 3 units on each side of the line and always
                    ' gets a downward arrowhead, as the base of the chain.
                    x_max_item = p_startPT.X - (offset_TextBL_Aussenmass) + einrueckungsAbstand_Aussenmass

                    Call Me.PrintEngine.doPrintLine(penMasshaken_XY, x_min_item, p_startPT.Y, x_max_item, p_startPT.Y)
                    Call Dimensioning.printDimensionArrowHead(Me.PrintEngine, New PointF(p_startPT.X - (offset_TextBL_Aussenmass), p_startPT.Y), Dimensioning.DimensionArrowHeadDirection.ArrowHeadToBottom)

                    alterWert_Item_Aussenmass_X = 0

                    For iZaehl = 0 To lstYkoordinaten.Count - 1

                        If (p_BemassungsArt = BemassungsArtenDachzeichnung.RelativeBemassungAussen) Then
                            If (iZaehl > 0) Then
                                ' Relative labels are differences of neighbours in the sorted
                                ' list. Example: y values 2, 5 and 9 cm give the labels "2.00",
                                ' "3.00" and "4.00".
                                text_Item_bounds_aussen_X = (lstYkoordinaten(iZaehl) - lstYkoordinaten(iZaehl - 1)).ToString("0.00")
                            Else
                                text_Item_bounds_aussen_X = lstYkoordinaten(iZaehl).ToString("0.00")
                            End If
                        Else
                            text_Item_bounds_aussen_X = lstYkoordinaten(iZaehl).ToString("0.00")
                        End If


                        If (ok) Then
                            text_Item_bounds_aussen_X = text_Item_bounds_aussen_X & " " & getText(ResourceStrings.StringTable.U8IPZoo1I(8066))
                        End If

                        start_Y = p_startPT.Y - lstYkoordinaten(iZaehl) * p_faktor
                        ende_Y = start_Y
                        ' The label rectangle is anchored at the local origin; the transforms
                        ' below move the origin so that the rectangle lands beside the tick.
                        rectf_Item_Aussenmass_X = New RectangleF(New PointF(0, 0), Me.PrintEngine.MeasureString(text_Item_bounds_aussen_X, fontMasslinien_XY))


                        ' den naechsten Masshaken und den naechsten text auf die andere Seite setzen, also seite "drehen"
                        If (iZaehl Mod 2 = 0) Then
                            istUngerade = False
                            x_min_item = p_startPT.X - (offset_TextBL_Aussenmass) - einrueckungsAbstand_Aussenmass
                            x_max_item = p_startPT.X - (offset_TextBL_Aussenmass) + durchschnittsLinienAbstand
                        Else
                            istUngerade = True
                            x_min_item = p_startPT.X - (offset_TextBL_Aussenmass) + einrueckungsAbstand_Aussenmass
                            x_max_item = p_startPT.X - (offset_TextBL_Aussenmass) - durchschnittsLinienAbstand

                        End If
                        Call Me.PrintEngine.doPrintLine(penMasshaken_XY, x_min_item, start_Y, x_max_item, ende_Y)
                        Call Dimensioning.printDimensionArrowHead(Me.PrintEngine, New PointF(p_startPT.X - (offset_TextBL_Aussenmass), start_Y), Dimensioning.DimensionArrowHeadDirection.ArrowHeadToTop)

                        ' In relative mode every tick except the last also starts the next
                        ' segment, so it gets a second arrowhead pointing the other way.
                        If (iZaehl <> lstYkoordinaten.Count - 1 AndAlso p_BemassungsArt = BemassungsArtenDachzeichnung.RelativeBemassungAussen) Then
                            Call Dimensioning.printDimensionArrowHead(Me.PrintEngine, New PointF(p_startPT.X - (offset_TextBL_Aussenmass), start_Y), Dimensioning.DimensionArrowHeadDirection.ArrowHeadToBottom)
                        End If

                        ' Text placement works by moving the engine's transform: to the tick, then
                        ' a −90° turn so the text runs upward. After the turn, local +x points up
                        ' the page and local +y points right. Every step is undone below in
                        ' reverse order; a step added here needs its matching inverse there.
                        Call Me.PrintEngine.TranslateTransform(p_startPT.X - (offset_TextBL_Aussenmass), start_Y)

                        ' Text um 90-Grad drehen

                        Call Me.PrintEngine.RotateTransform(-90)

                        ' Shifts back by half the label width so the label is centred on the tick
                        ' along the line.
                        Call Me.PrintEngine.TranslateTransform(-rectf_Item_Aussenmass_X.Width / 2, 0)

                        If (p_BemassungsArt = BemassungsArtenDachzeichnung.RelativeBemassungAussen) Then
                            ' relativ: in die Mitte des Abschnitts verschieben
                            Call Me.PrintEngine.TranslateTransform(-((lstYkoordinaten(iZaehl) * p_faktor) - alterWert_Item_Aussenmass_X) / 2, 0)
                        End If

                        If (istUngerade) Then
                            ' Odd labels move to the left of the line (minus height minus 1), even
                            ' ones just to the right, matching the side of their tick.
                            Call Me.PrintEngine.TranslateTransform(0, -rectf_Item_Aussenmass_X.Height - durchschnittsLinienAbstand)
                        Else
                            Call Me.PrintEngine.TranslateTransform(0, +durchschnittsLinienAbstand)
                        End If

                        ' The white rectangle blanks the dotted helper lines under the label
                        ' before the text is printed.
                        Call Me.PrintEngine.doPrintRectangle(Brushes.White, rectf_Item_Aussenmass_X)

                        ' Text drucken: leftmiddle
                        Call Me.PrintEngine.doPrintText(text_Item_bounds_aussen_X, fontMasslinien_XY, brushSchnittpunktzeichen_XY, rectf_Item_Aussenmass_X, Galnelio.Druck.PrintEngine.Alignment.LeftMiddle)

                        If (istUngerade) Then
                            Call Me.PrintEngine.TranslateTransform(0, rectf_Item_Aussenmass_X.Height + durchschnittsLinienAbstand)
                        Else
                            Call Me.PrintEngine.TranslateTransform(0, -durchschnittsLinienAbstand)
                        End If

                        If (p_BemassungsArt = BemassungsArtenDachzeichnung.RelativeBemassungAussen) Then
                            Call Me.PrintEngine.TranslateTransform(((lstYkoordinaten(iZaehl) * p_faktor) - alterWert_Item_Aussenmass_X) / 2, 0)
                        End If

                        Call Me.PrintEngine.TranslateTransform(+rectf_Item_Aussenmass_X.Width / 2, 0)

                        Call Me.PrintEngine.RotateTransform(90)


                        ' The last inverse step restores the transform the engine had before this
                        ' label; alterWert then holds this tick's page offset for the next
                        ' relative segment.
                        Call Me.PrintEngine.TranslateTransform(-(p_startPT.X - (offset_TextBL_Aussenmass)), -start_Y)

                        ' fuer relative masse den alten Wert merken
                        alterWert_Item_Aussenmass_X = lstYkoordinaten(iZaehl) * p_faktor

                    Next


                    ' die waagerechte Masslinie zeichnen
                    '
                    Call Me.PrintEngine.doPrintLine(penMasshaken_XY, p_startPT.X, p_startPT.Y + offset_TextBL_Aussenmass,
                                    p_startPT.X + lstXkoordinaten(lstXkoordinaten.Count - 1) * p_faktor, p_startPT.Y + offset_TextBL_Aussenmass)


                    ' den Mass-Haken links zeichnen ( der wird immer gezeichnet)
                    '
                    y_min_item = (p_startPT.Y + offset_TextBL_Aussenmass) - einrueckungsAbstand_Aussenmass
                    y_max_item = (p_startPT.Y + offset_TextBL_Aussenmass) + einrueckungsAbstand_Aussenmass

                    ' The tick at the origin is always drawn and gets a left-pointing arrowhead as
                    ' the start of the chain.
                    Call Me.PrintEngine.doPrintLine(penMasshaken_XY, p_startPT.X, y_min_item, p_startPT.X, y_max_item)
                    Call Dimensioning.printDimensionArrowHead(Me.PrintEngine, New PointF(p_startPT.X, p_startPT.Y + offset_TextBL_Aussenmass), Dimensioning.DimensionArrowHeadDirection.ArrowHeadToLeft)

                    alterWert_Item_Aussenmass_X = 0

                    For iZaehl = 0 To lstXkoordinaten.Count - 1

                        If (p_BemassungsArt = BemassungsArtenDachzeichnung.RelativeBemassungAussen) Then
                            If (iZaehl > 0) Then
                                text_Item_bounds_aussen_X = (lstXkoordinaten(iZaehl) - lstXkoordinaten(iZaehl - 1)).ToString("0.00")
                            Else
                                text_Item_bounds_aussen_X = lstXkoordinaten(iZaehl).ToString("0.00")
                            End If
                        Else
                            text_Item_bounds_aussen_X = lstXkoordinaten(iZaehl).ToString("0.00")
                        End If

                        If (ok) Then
                            text_Item_bounds_aussen_X = text_Item_bounds_aussen_X & " " & getText(ResourceStrings.StringTable.U8IPZoo1I(8066))
                        End If

                        start_X = p_startPT.X + lstXkoordinaten(iZaehl) * p_faktor
                        ende_X = start_X
                        rectf_Item_Aussenmass_X = New RectangleF(New PointF(0, 0), Me.PrintEngine.MeasureString(text_Item_bounds_aussen_X, fontMasslinien_XY))


                        ' den naechsten Masshaken und den naechsten text auf die andere Seite setzen, also seite "drehen"
                        '
                        If (iZaehl Mod 2 = 0) Then
                            istUngerade = False
                            y_min_item = (p_startPT.Y + offset_TextBL_Aussenmass) - einrueckungsAbstand_Aussenmass
                            y_max_item = (p_startPT.Y + offset_TextBL_Aussenmass) + durchschnittsLinienAbstand
                        Else
                            istUngerade = True
                            y_min_item = (p_startPT.Y + offset_TextBL_Aussenmass) + einrueckungsAbstand_Aussenmass
                            y_max_item = (p_startPT.Y + offset_TextBL_Aussenmass) - durchschnittsLinienAbstand
                        End If
                        Call Me.PrintEngine.doPrintLine(penMasshaken_XY, start_X, y_min_item, ende_X, y_max_item)
                        Call Dimensioning.printDimensionArrowHead(Me.PrintEngine, New PointF(start_X, p_startPT.Y + offset_TextBL_Aussenmass), Dimensioning.DimensionArrowHeadDirection.ArrowHeadToRigth)

                        If (iZaehl <> lstXkoordinaten.Count - 1 AndAlso p_BemassungsArt = BemassungsArtenDachzeichnung.RelativeBemassungAussen) Then
                            Call Dimensioning.printDimensionArrowHead(Me.PrintEngine, New PointF(start_X, p_startPT.Y + offset_TextBL_Aussenmass), Dimensioning.DimensionArrowHeadDirection.ArrowHeadToLeft)
                        End If


                        ' No rotation here: the origin moves to the tick, already shifted by half
                        ' the label width so the text is centred on it.
                        Call Me.PrintEngine.TranslateTransform(start_X - rectf_Item_Aussenmass_X.Width / 2, p_startPT.Y + offset_TextBL_Aussenmass)

                        If (p_BemassungsArt = BemassungsArtenDachzeichnung.RelativeBemassungAussen) Then
                            ' relativ: in die Mitte des Abschnitts verschieben
                            Call Me.PrintEngine.TranslateTransform(-((lstXkoordinaten(iZaehl) * p_faktor) - alterWert_Item_Aussenmass_X) / 2, 0)
                        End If

                        ' Odd labels move above the line by their height plus 1, even labels 1
                        ' unit below it.
                        If (istUngerade) Then
                            Call Me.PrintEngine.TranslateTransform(0, -rectf_Item_Aussenmass_X.Height - durchschnittsLinienAbstand)
                        Else
                            Call Me.PrintEngine.TranslateTransform(0, +durchschnittsLinienAbstand)
                        End If

                        Call Me.PrintEngine.doPrintRectangle(Brushes.White, rectf_Item_Aussenmass_X)

                        ' Text drucken: leftmiddle
                        Call Me.PrintEngine.doPrintText(text_Item_bounds_aussen_X, fontMasslinien_XY, brushSchnittpunktzeichen_XY, rectf_Item_Aussenmass_X, Galnelio.Druck.PrintEngine.Alignment.LeftMiddle)

                        If (p_BemassungsArt = BemassungsArtenDachzeichnung.RelativeBemassungAussen) Then
                            ' The inverse steps restore the relative shift and the side shift, and
                            ' then the anchor translation below, in reverse order of application.
                            Call Me.PrintEngine.TranslateTransform(((lstXkoordinaten(iZaehl) * p_faktor) - alterWert_Item_Aussenmass_X) / 2, 0)
                        End If

                        If (istUngerade) Then
                            Call Me.PrintEngine.TranslateTransform(0, rectf_Item_Aussenmass_X.Height + durchschnittsLinienAbstand)
                        Else
                            Call Me.PrintEngine.TranslateTransform(0, -durchschnittsLinienAbstand)
                        End If

                        ' reset
                        Call Me.PrintEngine.TranslateTransform(-(start_X - rectf_Item_Aussenmass_X.Width / 2), -(p_startPT.Y + offset_TextBL_Aussenmass))

                        ' fuer relative Masse den alten Wert merken
                        alterWert_Item_Aussenmass_X = lstXkoordinaten(iZaehl) * p_faktor

                    Next

                ' Any other kind reaching here (relative inner, cross-rail and lengthwise-rail
                ' dimensioning) only writes a resource-table message to the console and draws no
                ' dimensions.
                Case Else
                    Console.WriteLine(ResourceStrings.StringTable.U8IPZoo1I(8108))

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Prints the same image on every non-Nothing item, using the six-argument image overload, so
    ''' without clipping each image fills its item's bounds.
    ''' </summary>
    Protected Overridable Sub drucke_Dachzeichnung_Items(ByVal p_startPT As PointF, ByVal p_arrDachpunkte() As PointF, ByVal p_arrItempunkte() As GraphicsPath, ByVal p_picture As Bitmap, ByVal p_faktor As Single, ByVal p_checkSchnittmenge As Boolean)

        If (p_arrItempunkte Is Nothing) Then
            Exit Sub
        End If
        Dim path_item As GraphicsPath

        For Each path_item In p_arrItempunkte
            If (path_item Is Nothing) Then
                Continue For
            End If

            Call drucke_Dachzeichnung_Objekt(p_startPT, p_faktor, path_item, p_picture, p_arrDachpunkte, p_checkSchnittmenge)
        Next

    End Sub

    ''' <summary>
    ''' in p_strXKoordinate und p_strYKoordinate stehen die Masstexte, die an der Bemassung gedruckt werden
    ''' p_ptUrsprung ist der gemeinsame Startpunkt der Masslinien, p_ptZiel der Punkt des Items
    ''' </summary>
    ''' <param name="p_ptUrsprung"></param>
    ''' <param name="p_ptZiel"></param>
    ''' <param name="p_strXKoordinate"></param>
    ''' <param name="p_strYKoordinate"></param>
    Protected Overridable Sub drucke_Dachzeichnung_Bemassung(ByVal p_ptUrsprung As PointF, ByVal p_ptZiel As PointF, ByVal p_strXKoordinate As String, ByVal p_strYKoordinate As String)

        ' Draws one horizontal and one vertical dimension from p_ptUrsprung to p_ptZiel in page
        ' coordinates. The horizontal line lies at Ziel.Y with its label above; the vertical line
        ' lies at Ziel.X with a rotated label to its left. If a span is shorter than its label,
        ' the label moves outside the origin and the line is extended to it. If a span is shorter
        ' than two arrow lengths, the arrows point outward.
        Dim penMasslinien As Pen

        Dim mitGefuelltenPfeilen As Boolean

        ' die Pinsel, um die Pfeile, den Masstext und den Hintergrund zu zeichnen
        Dim brushSchnittpunktzeichen, brushMasstext, brushHintergrundfarbe As SolidBrush

        Dim fontMasstext As Font

        Dim strFormat As StringFormat

        Dim pfeilBreite, pfeilLaenge As Single

        Dim strX, strY As String

        Dim sizeText As SizeF

        Dim breite_X, hoehe_X, breite_Y, hoehe_Y As Single

        ' Richtung der Pfeile: 1 = nach innen, -1 = nach aussen
        Dim richtungX, richtungY As Integer

        Dim verschiebungX, verschiebungY As Single

        Dim path_PfeilUrsprungX, path_PfeilZielX, path_PfeilZielY, path_PfeilUrsprungY As GraphicsPath


        penMasslinien = New Pen(Color.Black, 0.2F)

        ' Set to True here, so filled arrow regions are drawn; the open two-line arrows apply only
        ' if this is changed.
        mitGefuelltenPfeilen = True

        brushSchnittpunktzeichen = New SolidBrush(Color.Black)
        brushMasstext = New SolidBrush(Color.Black)
        brushHintergrundfarbe = New SolidBrush(Color.White)

        fontMasstext = New Font("Arial", 8, FontStyle.Regular)

        strFormat = New StringFormat()
        strFormat.Alignment = StringAlignment.Center
        strFormat.LineAlignment = StringAlignment.Center

        ' Page units: arrowheads are 2.5 long and spread 0.6 to each side of the line.
        pfeilBreite = 0.6F
        pfeilLaenge = 2.5F

        strX = p_strXKoordinate
        sizeText = Me.PrintEngine.MeasureString(strX, fontMasstext)
        hoehe_X = sizeText.Height
        sizeText = Me.PrintEngine.MeasureString(strX, fontMasstext)
        breite_X = sizeText.Width

        strY = p_strYKoordinate
        sizeText = Me.PrintEngine.MeasureString(strY, fontMasstext)
        hoehe_Y = sizeText.Height
        sizeText = Me.PrintEngine.MeasureString(strY, fontMasstext)
        breite_Y = sizeText.Width

        ' ------------------------------------------------------------------
        ' waagerechte Bemassung (X)

        If (p_ptZiel.X - p_ptUrsprung.X >= breite_X) Then
            ' Text mittig ueber der Masslinie
            Call Me.PrintEngine.doPrintRectangle(brushHintergrundfarbe, New RectangleF(p_ptUrsprung.X + (p_ptZiel.X - p_ptUrsprung.X) / 2 - breite_X / 2, p_ptZiel.Y - hoehe_X, breite_X, CSng(hoehe_X - 0.2)))
            Call Me.PrintEngine.doPrintText(strX, fontMasstext, brushMasstext, New RectangleF(p_ptUrsprung.X, p_ptZiel.Y - hoehe_X, p_ptZiel.X - p_ptUrsprung.X, hoehe_X), strFormat)
        Else
            ' Text links neben dem Ursprung
            Call Me.PrintEngine.doPrintRectangle(brushHintergrundfarbe, New RectangleF(p_ptUrsprung.X - breite_X, p_ptZiel.Y - hoehe_X, breite_X, CSng(hoehe_X - 0.2)))
            Call Me.PrintEngine.doPrintText(strX, fontMasstext, brushMasstext, New RectangleF(p_ptUrsprung.X - breite_X, p_ptZiel.Y - hoehe_X, breite_X, hoehe_X), strFormat)
        End If

        If (p_ptZiel.X - p_ptUrsprung.X >= breite_X) Then
            Call Me.PrintEngine.doPrintLine(penMasslinien, p_ptUrsprung.X, p_ptZiel.Y, p_ptZiel.X, p_ptZiel.Y)
        Else
            ' In the short case the line starts at the label's left edge, so it runs under the
            ' moved label to the target.
            Call Me.PrintEngine.doPrintLine(penMasslinien, p_ptUrsprung.X - breite_X, p_ptZiel.Y, p_ptZiel.X, p_ptZiel.Y)
        End If

        richtungX = 1

        ' ist die Strecke zu kurz, werden die Pfeile nach aussen gezeichnet
        If (2 * pfeilLaenge > p_ptZiel.X - p_ptUrsprung.X) Then
            richtungX = -1
        End If

        If (mitGefuelltenPfeilen) Then
            path_PfeilUrsprungX = New GraphicsPath()
            path_PfeilUrsprungX.AddPolygon(New PointF() {New PointF(p_ptUrsprung.X + richtungX * pfeilLaenge, p_ptZiel.Y - pfeilBreite), New PointF(p_ptUrsprung.X, p_ptZiel.Y), New PointF(p_ptUrsprung.X + richtungX * pfeilLaenge, p_ptZiel.Y + pfeilBreite)})
            Using regPfeil As New Region(path_PfeilUrsprungX)
                Call Me.PrintEngine.doPrintRegion(brushSchnittpunktzeichen, regPfeil)
            End Using
            path_PfeilUrsprungX.Dispose()

            path_PfeilZielX = New GraphicsPath()
            path_PfeilZielX.AddPolygon(New PointF() {New PointF(p_ptZiel.X - richtungX * pfeilLaenge, p_ptZiel.Y - pfeilBreite), New PointF(p_ptZiel.X, p_ptZiel.Y), New PointF(p_ptZiel.X - richtungX * pfeilLaenge, p_ptZiel.Y + pfeilBreite)})

            ' With outward arrows a short extension line of 1.5 × 2.5 = 3.75 continues beyond the
            ' target, giving the outside arrow a line to sit on.
            If (richtungX = -1) Then
                Call Me.PrintEngine.doPrintLine(penMasslinien, p_ptZiel.X, p_ptZiel.Y, CSng(p_ptZiel.X + 1.5 * pfeilLaenge), p_ptZiel.Y)
            End If

            Using regPfeil As New Region(path_PfeilZielX)
                Call Me.PrintEngine.doPrintRegion(brushSchnittpunktzeichen, regPfeil)
            End Using
            path_PfeilZielX.Dispose()
        Else
            Call Me.PrintEngine.doPrintLine(penMasslinien, p_ptUrsprung.X + richtungX * pfeilLaenge, p_ptZiel.Y - pfeilBreite, p_ptUrsprung.X, p_ptZiel.Y)
            Call Me.PrintEngine.doPrintLine(penMasslinien, p_ptUrsprung.X + richtungX * pfeilLaenge, p_ptZiel.Y + pfeilBreite, p_ptUrsprung.X, p_ptZiel.Y)
            Call Me.PrintEngine.doPrintLine(penMasslinien, p_ptZiel.X - richtungX * pfeilLaenge, p_ptZiel.Y - pfeilBreite, p_ptZiel.X, p_ptZiel.Y)
            Call Me.PrintEngine.doPrintLine(penMasslinien, p_ptZiel.X - richtungX * pfeilLaenge, p_ptZiel.Y + pfeilBreite, p_ptZiel.X, p_ptZiel.Y)
        End If

        ' ------------------------------------------------------------------
        ' senkrechte Bemassung (Y): Text um 90 Grad gedreht drucken

        verschiebungX = p_ptZiel.X - hoehe_Y
        verschiebungY = p_ptUrsprung.Y

        Call Me.PrintEngine.TranslateTransform(verschiebungX, verschiebungY)
        Call Me.PrintEngine.RotateTransform(-90)

        ' Here the vertical span is Ursprung.Y − Ziel.Y, because the target lies higher, that is
        ' at a smaller page y. The label centres in the span if it fits.
        If (p_ptUrsprung.Y - p_ptZiel.Y >= breite_Y) Then
            Call Me.PrintEngine.doPrintRectangle(brushHintergrundfarbe, New RectangleF((p_ptUrsprung.Y - p_ptZiel.Y) / 2 - breite_Y / 2, 0, breite_Y, CSng(hoehe_Y - 0.2)))
            Call Me.PrintEngine.doPrintText(strY, fontMasstext, brushMasstext, New RectangleF(0, 0, p_ptUrsprung.Y - p_ptZiel.Y, hoehe_Y), strFormat)
        Else
            ' Negative local x is below the origin on the page, so a label that does not fit is
            ' printed under the start point.
            Call Me.PrintEngine.doPrintRectangle(brushHintergrundfarbe, New RectangleF(0 - breite_Y, 0, breite_Y, CSng(hoehe_Y - 0.2)))
            Call Me.PrintEngine.doPrintText(strY, fontMasstext, brushMasstext, New RectangleF(0 - breite_Y, 0, breite_Y, hoehe_Y), strFormat)
        End If

        ' Undo the turn first and then the shift, the reverse of the order above, so the engine's
        ' transform is as before.
        Call Me.PrintEngine.RotateTransform(90)
        Call Me.PrintEngine.TranslateTransform(-verschiebungX, -verschiebungY)

        If (p_ptUrsprung.Y - p_ptZiel.Y >= breite_Y) Then
            Call Me.PrintEngine.doPrintLine(penMasslinien, p_ptZiel.X, p_ptUrsprung.Y, p_ptZiel.X, p_ptZiel.Y)
        Else
            ' The line is extended downward by the label width to reach the label placed below the
            ' origin.
            Call Me.PrintEngine.doPrintLine(penMasslinien, p_ptZiel.X, p_ptUrsprung.Y + breite_Y, p_ptZiel.X, p_ptZiel.Y)
        End If

        richtungY = 1

        ' ist die Strecke zu kurz, werden die Pfeile nach aussen gezeichnet
        If (2 * pfeilLaenge > p_ptUrsprung.Y - p_ptZiel.Y) Then
            richtungY = -1
        End If

        If (mitGefuelltenPfeilen) Then
            path_PfeilZielY = New GraphicsPath()
            ' With inward direction the target arrow's base lies 2.5 below its tip, and the origin
            ' arrow's base lies 2.5 above the origin.
            path_PfeilZielY.AddPolygon(New PointF() {New PointF(p_ptZiel.X - pfeilBreite, p_ptZiel.Y + richtungY * pfeilLaenge), New PointF(p_ptZiel.X, p_ptZiel.Y), New PointF(p_ptZiel.X + pfeilBreite, p_ptZiel.Y + richtungY * pfeilLaenge)})

            If (richtungY = -1) Then
                ' Outward arrows get a 3.75 extension above the target, mirroring the horizontal
                ' case.
                Call Me.PrintEngine.doPrintLine(penMasslinien, p_ptZiel.X, p_ptZiel.Y, p_ptZiel.X, CSng(p_ptZiel.Y - 1.5 * pfeilLaenge))
            End If

            Using regPfeil As New Region(path_PfeilZielY)
                Call Me.PrintEngine.doPrintRegion(brushSchnittpunktzeichen, regPfeil)
            End Using
            path_PfeilZielY.Dispose()

            path_PfeilUrsprungY = New GraphicsPath()
            path_PfeilUrsprungY.AddPolygon(New PointF() {New PointF(p_ptZiel.X - pfeilBreite, p_ptUrsprung.Y - richtungY * pfeilLaenge), New PointF(p_ptZiel.X, p_ptUrsprung.Y), New PointF(p_ptZiel.X + pfeilBreite, p_ptUrsprung.Y - richtungY * pfeilLaenge)})
            Using regPfeil As New Region(path_PfeilUrsprungY)
                Call Me.PrintEngine.doPrintRegion(brushSchnittpunktzeichen, regPfeil)
            End Using
            path_PfeilUrsprungY.Dispose()
        Else
            Call Me.PrintEngine.doPrintLine(penMasslinien, p_ptZiel.X, p_ptZiel.Y, p_ptZiel.X - pfeilBreite, p_ptZiel.Y + richtungY * pfeilLaenge)
            Call Me.PrintEngine.doPrintLine(penMasslinien, p_ptZiel.X, p_ptZiel.Y, p_ptZiel.X + pfeilBreite, p_ptZiel.Y + richtungY * pfeilLaenge)
            Call Me.PrintEngine.doPrintLine(penMasslinien, p_ptZiel.X, p_ptUrsprung.Y, p_ptZiel.X - pfeilBreite, p_ptUrsprung.Y - richtungY * pfeilLaenge)
            Call Me.PrintEngine.doPrintLine(penMasslinien, p_ptZiel.X, p_ptUrsprung.Y, p_ptZiel.X + pfeilBreite, p_ptUrsprung.Y - richtungY * pfeilLaenge)
        End If

        ' All pens, brushes, the font and the StringFormat are created per call and released here.
        penMasslinien.Dispose()
        brushSchnittpunktzeichen.Dispose()
        brushMasstext.Dispose()
        brushHintergrundfarbe.Dispose()
        fontMasstext.Dispose()
        strFormat.Dispose()

    End Sub

    ''' <summary>
    ''' Labels every edge of a closed polygon given in centimetres with its length, including the
    ''' closing edge from the last point back to the first. Points are converted with the same
    ''' start-point and factor mapping as convertPts, so each label sits at the midpoint of its
    ''' drawn edge. The font and brushes belong to the caller and are not disposed.
    ''' </summary>
    Protected Overridable Sub drucke_Dachzeichnung_Bemassung(ByVal p_ursprung As PointF, ByVal p_faktor As Single, ByVal p_arrPunkte() As PointF, ByVal p_fontMasspfeil As Font, ByVal p_brushMasspfeilTextBackground As Brush, ByVal p_brushMasspfeilTextForeground As Brush, ByVal p_MasspfeilTextEinheit As String)

        Dim index As Integer

        Dim pt1, pt2 As PointF
        ' der Rand der in Höhe und Breite hinzugefügt wird
        Dim zentrierUngleichmaessigerRand As Single
        Dim rect_Masspfeil As RectangleF
        Dim rect_TextBackground As RectangleF
        Dim sizeMasspfeilbezeichnung As SizeF
        Dim strMasspfeilbezeichnung As String

        If (p_arrPunkte Is Nothing) Then
            Exit Sub
        End If

        ' A single point has no edge, so only arrays with at least two points get labels.
        If (p_arrPunkte.GetLength(0) > 1) Then

            ' fuer jede Strecke zwischen zwei Punkten (auch vom letzten zum ersten Punkt) die Laenge drucken
            For index = 0 To p_arrPunkte.GetLength(0) - 1

                ' Index 0 pairs the last point with the first, closing the polygon.
                If (index = 0) Then
                    pt1 = New PointF(p_ursprung.X + p_arrPunkte(p_arrPunkte.GetLength(0) - 1).X * p_faktor, p_ursprung.Y - p_arrPunkte(p_arrPunkte.GetLength(0) - 1).Y * p_faktor)
                Else
                    pt1 = New PointF(p_ursprung.X + p_arrPunkte(index - 1).X * p_faktor, p_ursprung.Y - p_arrPunkte(index - 1).Y * p_faktor)
                End If

                pt2 = New PointF(p_ursprung.X + p_arrPunkte(index).X * p_faktor, p_ursprung.Y - p_arrPunkte(index).Y * p_faktor)

                ' The rectangle is the bounding box of the edge: its corner is the smaller x and
                ' the smaller y of the two points, and its size is the absolute difference. Its
                ' centre is the edge's midpoint.
                rect_Masspfeil = New RectangleF(New PointF(CSng(pt1.X - IIf(pt2.X > pt1.X, 0, Math.Abs(pt2.X - pt1.X))), CSng(pt1.Y - IIf(pt2.Y > pt1.Y, 0, Math.Abs(pt2.Y - pt1.Y)))), New SizeF(Math.Abs(pt2.X - pt1.X), Math.Abs(pt2.Y - pt1.Y)))

                strMasspfeilbezeichnung = String.Empty

                ' A factor of 0 would divide by zero, so the label then stays empty and only an
                ' empty background box is printed.
                If (p_faktor <> 0) Then
                    ' Laenge der Strecke (Pythagoras)
                    strMasspfeilbezeichnung = String.Format(ResourceStrings.StringTable.U8IPZoo1I(8242), Math.Sqrt(Math.Pow(rect_Masspfeil.Width / p_faktor, 2) + Math.Pow(rect_Masspfeil.Height / p_faktor, 2)))

                    If Not String.IsNullOrEmpty(p_MasspfeilTextEinheit) Then
                        strMasspfeilbezeichnung = strMasspfeilbezeichnung & " " & p_MasspfeilTextEinheit
                        ' Trim removes the joining space when the formatted value itself is empty.
                        strMasspfeilbezeichnung = Trim(strMasspfeilbezeichnung)
                    End If
                End If

                ' A 1.5 margin is added on every side of the measured text, and the box is shifted
                ' by the same amount so the text stays centred on the edge midpoint.
                zentrierUngleichmaessigerRand = 1.5

                sizeMasspfeilbezeichnung = Me.PrintEngine.MeasureString(strMasspfeilbezeichnung, p_fontMasspfeil)

                ' den Text mittig in die Strecke setzen
                rect_TextBackground = New RectangleF(New PointF(rect_Masspfeil.X - zentrierUngleichmaessigerRand + rect_Masspfeil.Width / 2 - sizeMasspfeilbezeichnung.Width / 2, rect_Masspfeil.Y - zentrierUngleichmaessigerRand + rect_Masspfeil.Height / 2 - sizeMasspfeilbezeichnung.Height / 2), New SizeF(sizeMasspfeilbezeichnung.Width + 2 * zentrierUngleichmaessigerRand, sizeMasspfeilbezeichnung.Height + 2 * zentrierUngleichmaessigerRand))

                Call Me.PrintEngine.doPrintRectangle(p_brushMasspfeilTextBackground, rect_TextBackground)

                Call Me.PrintEngine.doPrintText(strMasspfeilbezeichnung, p_fontMasspfeil, p_brushMasspfeilTextForeground, rect_TextBackground, Galnelio.Druck.PrintEngine.Alignment.CenterMiddle)

            Next
        End If

    End Sub

    ''' <summary>
    ''' Keeps, for each reference coordinate, the largest value passed in. Keys are boxed Singles
    ''' compared exactly, so 2.0 and 2.0001 are separate keys. A Nothing table is created and handed
    ''' back through ByRef. Example: (2, 5) then (2, 3) keeps 5, and a later (2, 8) replaces it with
    ''' 8.
    ''' </summary>
    Public Overridable Sub addMaxValueToReferenzCoordinate(ByRef r_hash As Hashtable, p_ReferenzCoordinate As Single, p_value As Single)

        If (r_hash Is Nothing) Then
            r_hash = New Hashtable()
        End If

        ' Überprüfen, ob für diese Koordinate bereits ein Wert vorhanden ist
        '
        If ((r_hash.ContainsKey(p_ReferenzCoordinate))) Then
            ' nur den größeren Wert behalten
            If (r_hash(p_ReferenzCoordinate) < p_value) Then
                r_hash(p_ReferenzCoordinate) = p_value
            End If
        Else
            r_hash.Add(p_ReferenzCoordinate, p_value)
        End If
    End Sub

    ''' <summary>
    ''' Kinds of dimensioning for drucke_Dachzeichnung_Items: 0 switches dimensions off, 1 draws
    ''' per-item dimensions, and 2 and 4 draw outer chains, absolute or relative. The values 3, 5
    ''' and 6 reach the Case Else branch there and only produce a console message.
    ''' </summary>
    Public Enum BemassungsArtenDachzeichnung As Integer
        KeineBemassung = 0
        AbsoluteBemassungInnen = 1
        AbsoluteBemassungAussen = 2
        RelativeBemassungInnen = 3
        RelativeBemassungAussen = 4
        QuerschienenBemassung = 5
        LaengsschienenBemassung = 6
    End Enum

End Class
