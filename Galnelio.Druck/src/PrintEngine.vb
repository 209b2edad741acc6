' Prints a list of PrintRange objects through System.Drawing.Printing. The ranges draw themselves
' through this engine's helpers in millimetres. startPrinting and startPrintingPDF build a
' PrintDocument and hook BeginPrint, QueryPageSettings and PrintPage. They can show the print
' dialog and a preview, and they return the printer name that was used. During a job, the
' PrintDocument raises BeginPrint once, then QueryPageSettings and PrintPage for each sheet.
' BeginPrint resets counters and ranges, QueryPageSettings takes each sheet's orientation from the
' first range that still has pages, and PrintPage first runs a silent counting pass over all
' ranges before letting a range print on each sheet. The shared state is m_g (the current
' Graphics), the m_PrintInProgess flag that gates every drawing helper, the three page counters,
' and the paper and border sizes that PrintingArea is derived from.
Option Explicit On 
Option Strict On

Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Derived classes can change the defaults through the Overridable members: DefaultBorder_mm, the
''' doPrintText and doPrintTextAndMeasure overloads, doPrintFrame, getDefaultInformationOnLeftBottom
''' and printInformationOnLeftBottom. Every drawing helper uses the current m_g, so it only produces
''' output while PrintPage is handling a sheet.
''' </summary>
Public Class PrintEngine
    ''' <summary>
    ''' The values form three groups of three. 0–2 are left, 3–5 are center and 6–8 are right, and
    ''' inside each group the order is top, middle, bottom. For example RightMiddle is 7, the second
    ''' entry of the third group. doPrintText and doPrintTextAndMeasure turn each value into one of
    ''' the nine preset StringFormats, and doPrintImage uses the same values to place a scaled
    ''' bitmap.
    ''' </summary>
    Public Enum Alignment
        LeftTop = 0
        LeftMiddle = 1
        LeftBottom = 2
        CenterTop = 3
        CenterMiddle = 4
        CenterBottom = 5
        RightTop = 6
        RightMiddle = 7
        RightBottom = 8
        ' Kurzformen für Text, der oben im Rechteck beginnt (omron.druck)
        Left = LeftTop
        ''' <summary>
        ''' Left has the same number as LeftTop (0) and Center the same as CenterTop (3). The Select
        ''' Case branches for LeftTop and CenterTop therefore also handle these short forms, and
        ''' they never reach a Case Else.
        ''' </summary>
        Center = CenterTop
    End Enum

    ''' <summary>
    ''' Converts paper sizes given in hundredths of an inch to millimetres in QueryPageSettings. It
    ''' also converts millimetres back to pixels at 96 per inch when a sheet is drawn into a bitmap,
    ''' and converts bitmap pixels to millimetres in doPrintImage.
    ''' </summary>
    Public Const MM_PER_INCH As Single = 25.4F
    ''' <summary>
    ''' Starts False in the constructor and is set to True each time PrintPage handles a sheet.
    ''' </summary>
    Public m_Printing As Boolean
    ''' <summary>
    ''' Holds the preview dialog opened by startPrintingPDF. It is kept in a field so that
    ''' exitPrintPrevDlg, called from PrintPage after the last sheet, can close and dispose it.
    ''' </summary>
    Private dlgPrintPreviewPDF As Galnelio.Printing.PrintPreviewDialog
    ''' <summary>
    ''' The printer preselected in the next PrintDocument. Both start methods overwrite it with the
    ''' printer name the dialog ends up with and return that name.
    ''' </summary>
    Public DefaultPrinter As String
    ''' <summary>
    ''' Gates every drawing helper: while it is False they return without drawing. BeginPrint clears
    ''' it, and PrintPage sets it only after the counting pass, so output produced during the
    ''' counting pass never reaches the page.
    ''' </summary>
    Private m_PrintInProgess As Boolean

    ''' <summary>
    ''' DAS EIGENTLICHE GRAFIKOBJEKT
    ''' </summary>
    Protected m_g As System.Drawing.Graphics
    ''' <summary>
    ''' The product name is used as the document name when none is given. Together with
    ''' m_ProduktVersion it also starts the information line printed along the left edge.
    ''' </summary>
    Private m_ProduktName As String
    Private m_ProduktVersion As System.Version
    ' Werte im milimeter
    Private m_real_maxX As Single
    Private m_real_maxY As Single

    ''' <summary>
    ''' Borders in millimetres, filled by DefaultBorder_mm in the constructor. They define
    ''' PrintingArea, place the information strip in the left border and are handed to each range
    ''' before it prints.
    ''' </summary>
    Protected m_borderRight_mm As Single
    Protected m_borderLeft_mm As Single
    Protected m_borderTop_mm As Single
    Protected m_borderBottom_mm As Single

    'die Druckbereiche, die bedruckt werden sollen
    Private m_listPageRages As List(Of PrintRange)

    ''' <summary>
    ''' Total number of pages over all ranges, summed during the counting pass. It is the last of
    ''' the three numbers in the default information line.
    ''' </summary>
    Protected m_countPages As Integer
    ''' <summary>
    ''' Sheet number within the job. It is 1 on the first sheet printed, and it appears in the
    ''' information line and in the file names of saved images.
    ''' </summary>
    Protected m_currentPage As Integer
    ''' <summary>
    ''' Page number inside the range currently printing. It is 1 on a range's first sheet and is set
    ''' back to 0 when that range runs out, so the next range's first sheet counts 1 again.
    ''' </summary>
    Protected m_currentPageInRange As Integer
    ''' <summary>
    ''' Paper size after orientation. The Landscape setter copies m_real_maxX/m_real_maxY straight
    ''' across for portrait and swaps them for landscape.
    ''' </summary>
    Protected m_PaperSizeHorizontal_mm As Single
    Protected m_PaperSizeVertical_mm As Single
    Private m_Landscape As Boolean
    Private m_LicensedVersion As Boolean

    ''' <summary>
    ''' When active, each sheet is drawn into a bitmap that PrintPage collects and can save to disk.
    ''' </summary>
    Private m_PrintToImage As PrintToImage

    ''' <summary>
    ''' Nine preset formats, built once by initDefaultStringFormats and picked by Alignment value.
    ''' The same instances are reused for every text call.
    ''' </summary>
    Private m_sfLeftTop As StringFormat
    Private m_sfLeftMiddle As StringFormat
    Private m_sfLeftBottom As StringFormat
    Private m_sfCenterTop As StringFormat
    Private m_sfCenterMiddle As StringFormat
    Private m_sfCenterBottom As StringFormat
    Private m_sfRightTop As StringFormat
    Private m_sfRightMiddle As StringFormat
    Private m_sfRightBottom As StringFormat

    ''' <summary>
    ''' Drucken über den PDF-Vorschaudialog
    ''' </summary>
    ''' <param name="p_icon"></param>
    ''' <param name="p_DocumentName"></param>
    ''' <param name="p_PrintDialog"></param>
    ''' <param name="p_Preview"></param>
    ''' <param name="p_DefaultPrinter"></param>
    ''' <param name="p_ScrollrichtungInvertieren"></param>
    ''' <param name="p_ShowCloseButtonOnToolStrip"></param>
    ''' <returns></returns>
    Public Function startPrintingPDF(ByVal p_icon As System.Drawing.Icon, ByVal p_DocumentName As String, ByVal p_PrintDialog As Boolean, ByVal p_Preview As Boolean, ByVal p_DefaultPrinter As String, Optional ByVal p_ScrollrichtungInvertieren As Boolean = False, Optional ByVal p_ShowCloseButtonOnToolStrip As Boolean = True) As String
        ' Stores the printer name before delegating. The called overload reads DefaultPrinter when
        ' it sets up the new PrintDocument.
        DefaultPrinter = p_DefaultPrinter
        Return startPrintingPDF(p_icon, p_DocumentName, p_PrintDialog, p_Preview, p_ScrollrichtungInvertieren, p_ShowCloseButtonOnToolStrip)

    End Function
    Public Function startPrinting(ByVal p_icon As System.Drawing.Icon, ByVal p_DocumentName As String, ByVal p_PrintDialog As Boolean, ByVal p_Preview As Boolean, ByVal p_DefaultPrinter As String, Optional ByVal p_ScrollrichtungInvertieren As Boolean = False, Optional ByVal p_ShowCloseButtonOnToolStrip As Boolean = True) As String
        ' Stores the printer name first, because the delegated overload copies DefaultPrinter into
        ' the new document's printer settings.
        DefaultPrinter = p_DefaultPrinter
        Return startPrinting(p_icon, p_DocumentName, p_PrintDialog, p_Preview, p_ScrollrichtungInvertieren, p_ShowCloseButtonOnToolStrip)

    End Function
    ''' <summary>
    ''' Unlike startPrinting, this method never calls Print itself. The preview dialog receives the
    ''' document, and exitPrintPrevDlg closes that dialog once PrintPage reports no further sheets.
    ''' The return value is the dialog's printer name when it is not empty, and an empty string
    ''' otherwise.
    ''' </summary>
    Public Function startPrintingPDF(ByVal p_icon As System.Drawing.Icon, ByVal p_DocumentName As String, ByVal p_PrintDialog As Boolean, ByVal p_Preview As Boolean, Optional ByVal p_ScrollrichtungInvertieren As Boolean = False, Optional ByVal p_ShowCloseButtonOnToolStrip As Boolean = True) As String
        Dim oPrintDialog As System.Windows.Forms.PrintDialog
        ' Erzeugt ein neues Objekt, welches den Druck übernimmt
        Dim oPrintDocument As New System.Drawing.Printing.PrintDocument

        ' Setzt den Default Printer
        oPrintDocument.PrinterSettings.PrinterName = DefaultPrinter
        ' Setzt den Dokumentnamen
        If String.IsNullOrEmpty(p_DocumentName) Then
            ' An empty or Nothing document name falls back to the product name passed to the
            ' constructor.
            p_DocumentName = m_ProduktName
        End If
        oPrintDocument.DocumentName = p_DocumentName

        'damit es kein doppeltes Feststellen gibt...
        oPrintDocument.PrinterSettings.PrintToFile = True

        ' Zuweisung der Ereignisprozeduren
        AddHandler oPrintDocument.BeginPrint, AddressOf Me.BeginPrint
        ' The three handlers are instance methods of this engine. Every job started from the same
        ' engine shares m_g, the counters and the range list, so only one job should run at a
        ' time.
        AddHandler oPrintDocument.QueryPageSettings, AddressOf Me.QueryPageSettings
        ' PrintPage does the drawing. The PrintDocument keeps calling it, once per sheet, until it
        ' sets HasMorePages to False.
        AddHandler oPrintDocument.PrintPage, AddressOf Me.PrintPage

        ' Printdialog setup
        oPrintDialog = New System.Windows.Forms.PrintDialog
        ' Print to file is offered, but selection and page-range choices are hidden. What gets
        ' printed is decided only by the registered ranges, not by a page range entered by the
        ' user.
        oPrintDialog.AllowPrintToFile = True
        oPrintDialog.AllowSelection = False
        oPrintDialog.AllowSomePages = False
        oPrintDialog.ShowNetwork = True
        ' Documentname in die Dialogdocumentdaten gesetzt, wirkt sich auf Printjob aus
        oPrintDialog.Document = oPrintDocument
        ' Also ticks print to file in the dialog itself, matching the PrintToFile already set on
        ' the document's printer settings.
        oPrintDialog.PrintToFile = True

        ' Printdialog? Return ist OK wenn Print erfolgreich durchgeführt wurde
        If (Not p_PrintDialog) OrElse (oPrintDialog.ShowDialog = DialogResult.OK) Then
            ' The margins are set to zero on the dialog's settings and then copied field by field
            ' into the document. All four document margins become 0, and only the engine's own
            ' millimetre borders (PrintingArea) decide where content goes.
            oPrintDialog.PrinterSettings.DefaultPageSettings.Margins = New System.Drawing.Printing.Margins(0, 0, 0, 0)
            oPrintDocument.DefaultPageSettings.Margins.Left = oPrintDialog.PrinterSettings.DefaultPageSettings.Margins.Left
            oPrintDocument.DefaultPageSettings.Margins.Top = oPrintDialog.PrinterSettings.DefaultPageSettings.Margins.Top
            oPrintDocument.DefaultPageSettings.Margins.Right = oPrintDialog.PrinterSettings.DefaultPageSettings.Margins.Right
            oPrintDocument.DefaultPageSettings.Margins.Bottom = oPrintDialog.PrinterSettings.DefaultPageSettings.Margins.Bottom

            ' Definiere neuen PrintPreviewDialog, spezieller Icon, Produktname
            dlgPrintPreviewPDF = New Galnelio.Printing.PrintPreviewDialog(p_icon, m_ProduktName, oPrintDocument)
            ' Shown modally. It returns when the user closes it, or when exitPrintPrevDlg closes
            ' it after the last sheet of a job.
            dlgPrintPreviewPDF.ShowDialog()
        End If

        ' Because the dialog was given the document, its PrinterSettings are the document's. The
        ' name is the printer chosen in the dialog, or the preset DefaultPrinter when no dialog
        ' was shown. Storing it here makes it the preselected printer for the next call.
        If oPrintDialog.PrinterSettings.PrinterName <> String.Empty Then
            DefaultPrinter = CStr(oPrintDialog.PrinterSettings.PrinterName)
            Return DefaultPrinter
        End If

        ' Detaches the three handlers before disposing the document, so the disposed document
        ' keeps no delegates pointing at this engine.
        oPrintDialog.Dispose()
        oPrintDialog = Nothing
        RemoveHandler oPrintDocument.BeginPrint, AddressOf Me.BeginPrint
        RemoveHandler oPrintDocument.QueryPageSettings, AddressOf Me.QueryPageSettings
        RemoveHandler oPrintDocument.PrintPage, AddressOf Me.PrintPage
        oPrintDocument.Dispose()
        Return String.Empty

    End Function

    ''' <summary>
    ''' Klassische Vorgehensweise zum Drucken
    ''' </summary>
    ''' <param name="p_icon"></param>
    ''' <param name="p_DocumentName"></param>
    ''' <param name="p_PrintDialog"></param>
    ''' <param name="p_Preview"></param>
    ''' <param name="p_ScrollrichtungInvertieren"></param>
    ''' <param name="p_ShowCloseButtonOnToolStrip"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function startPrinting(ByVal p_icon As System.Drawing.Icon, ByVal p_DocumentName As String, ByVal p_PrintDialog As Boolean, ByVal p_Preview As Boolean, Optional ByVal p_ScrollrichtungInvertieren As Boolean = False, Optional ByVal p_ShowCloseButtonOnToolStrip As Boolean = True) As String
        ' Same setup as startPrintingPDF, but without forcing print to file. Here p_Preview
        ' chooses between a maximized preview and a direct Print call. When p_PrintDialog is False
        ' and the dialog is not shown, the job runs right away on DefaultPrinter.
        Dim oPrintDialog As PrintDialog
        Dim oPrintDocument As System.Drawing.Printing.PrintDocument = Nothing
        Dim oPrintPreviewDialog As Galnelio.Printing.PrintPreviewDialog = Nothing
        ' Erzeugt ein neues Objekt, welches den Druck übernimmt
        oPrintDocument = New System.Drawing.Printing.PrintDocument

        ' Setzt den Default Printer
        oPrintDocument.PrinterSettings.PrinterName = DefaultPrinter
        ' Setzt den Dokumentnamen
        If String.IsNullOrEmpty(p_DocumentName) Then
            p_DocumentName = m_ProduktName
        End If
        oPrintDocument.DocumentName = p_DocumentName

        ' Zuweisung der Ereignisprozeduren
        AddHandler oPrintDocument.BeginPrint, AddressOf Me.BeginPrint
        AddHandler oPrintDocument.QueryPageSettings, AddressOf Me.QueryPageSettings
        AddHandler oPrintDocument.PrintPage, AddressOf Me.PrintPage

        ' Printdialog setup
        oPrintDialog = New System.Windows.Forms.PrintDialog
        oPrintDialog.AllowPrintToFile = True
        oPrintDialog.AllowSelection = False
        oPrintDialog.AllowSomePages = False
        oPrintDialog.ShowNetwork = True
        ' Documentname in die Dialogdocumentdaten gesetzt, wirkt sich auf Printjob aus
        oPrintDialog.Document = oPrintDocument

        ' Printdialog? Return ist OK wenn Print erfolgreich durchgeführt wurde
        If (Not p_PrintDialog) OrElse (oPrintDialog.ShowDialog = DialogResult.OK) Then
            ' As in startPrintingPDF, the document's four margins end up as 0, so layout depends
            ' only on the engine's borders.
            oPrintDialog.PrinterSettings.DefaultPageSettings.Margins = New System.Drawing.Printing.Margins(0, 0, 0, 0)
            oPrintDocument.DefaultPageSettings.Margins.Left = oPrintDialog.PrinterSettings.DefaultPageSettings.Margins.Left
            oPrintDocument.DefaultPageSettings.Margins.Top = oPrintDialog.PrinterSettings.DefaultPageSettings.Margins.Top
            oPrintDocument.DefaultPageSettings.Margins.Right = oPrintDialog.PrinterSettings.DefaultPageSettings.Margins.Right
            oPrintDocument.DefaultPageSettings.Margins.Bottom = oPrintDialog.PrinterSettings.DefaultPageSettings.Margins.Bottom

            ' Wird eine PrintPreviewDialog benötigt
            If p_Preview Then
                ' Ja, Definiere neuen PrintPreviewDialog , Startmaximiert, spezieller Icon, Produktname
                oPrintPreviewDialog = New Galnelio.Printing.PrintPreviewDialog(p_icon, m_ProduktName, oPrintDocument)
                ' The scroll direction and close-button settings go straight to the preview dialog
                ' and affect nothing else in the engine.
                oPrintPreviewDialog.ScrollrichtungInvertieren = p_ScrollrichtungInvertieren
                oPrintPreviewDialog.ShowCloseButtonOnToolStrip = p_ShowCloseButtonOnToolStrip

                ' The preview opens maximized. Only a DialogResult.OK from it starts the real
                ' print job, and that job begins again at BeginPrint, so every range is reset and
                ' counted once more.
                oPrintPreviewDialog.WindowState = System.Windows.Forms.FormWindowState.Maximized
                ' Holt den Focus
                oPrintPreviewDialog.BringToFront()

                ' Anzeigen
                If oPrintPreviewDialog.ShowDialog = DialogResult.OK Then
                    ' Wenn der User 'Drucken' aktiviert hat, Druck starten
                    oPrintDocument.Print()
                End If
                ' The preview is disposed as soon as it closes. If the user chose to print, Print
                ' has already finished by this point, because Print runs the whole job before
                ' returning.
                oPrintPreviewDialog.Dispose()
                oPrintPreviewDialog = Nothing
            Else
                ' kein Printpreview, drucken mit oder ohne Printdialog
                oPrintDocument.Print()
            End If
        End If

        ' Returns the dialog's printer name and remembers it in DefaultPrinter, the same way as in
        ' startPrintingPDF.
        If oPrintDialog.PrinterSettings.PrinterName <> String.Empty Then
            DefaultPrinter = CStr(oPrintDialog.PrinterSettings.PrinterName)
            Return DefaultPrinter
        End If

        ' Detaches the handlers and disposes the dialog and document before returning an empty
        ' string.
        oPrintDialog.Dispose()
        oPrintDialog = Nothing
        RemoveHandler oPrintDocument.BeginPrint, AddressOf Me.BeginPrint
        RemoveHandler oPrintDocument.QueryPageSettings, AddressOf Me.QueryPageSettings
        RemoveHandler oPrintDocument.PrintPage, AddressOf Me.PrintPage
        oPrintDocument.Dispose()
        Return String.Empty

    End Function
    ''' <summary>
    ''' Registers every element in array order, and that order is the print order. A Nothing array
    ''' is ignored, and each element goes through the single-range overload, which skips Nothing
    ''' entries.
    ''' </summary>
    Public Shadows Sub addPrintRage(ByVal p_arrRange() As PrintRange)
        If Not (p_arrRange Is Nothing) Then
            Dim i As Integer
            For i = 0 To p_arrRange.Length - 1 Step 1

                Me.addPrintRage(p_arrRange(i))

            Next i
        End If

    End Sub
    ''' <summary>
    ''' Appends the range and hands it a reference to this engine through setPrintEngine, so the
    ''' range can call the drawing helpers. List order decides which range prints first and whose
    ''' orientation applies to each sheet. Adding the same instance twice stores it twice.
    ''' </summary>
    Public Shadows Sub addPrintRage(ByVal p_range As PrintRange)
        If Not (p_range Is Nothing) Then
            ' The constructor already creates the list; this only matters if the list is Nothing
            ' at this point.
            If m_listPageRages Is Nothing Then
                m_listPageRages = New List(Of PrintRange)
            End If
            p_range.setPrintEngine(Me)
            m_listPageRages.Add(p_range)
        End If
    End Sub

    ''' <summary>
    ''' True only when the list exists and holds at least one entry. PrintPage throws when this
    ''' would be False, so starting a job requires at least one registered range.
    ''' </summary>
    Public Shadows Function hasPrintRanges() As Boolean
        If m_listPageRages Is Nothing Then Return False
        If m_listPageRages.Count <= 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Returns the live list, not a copy. Entries a caller adds or removes through it take part
    ''' directly in the next BeginPrint and PrintPage.
    ''' </summary>
    Public ReadOnly Property ListPageRages() As List(Of PrintRange)
        Get
            Return m_listPageRages
        End Get
    End Property

    Public ReadOnly Property PrintInProgess() As Boolean
        Get
            Return m_PrintInProgess
        End Get
    End Property


    ''' <summary>
    ''' Lets outside code set the drawing gate. Setting it to True before the first sheet makes
    ''' PrintPage skip the counting pass. Setting it to False makes every drawing helper silent.
    ''' </summary>
    Public Overloads Sub setPrintInProgess(ByVal p_PrintInProgress As Boolean)
        m_PrintInProgess = p_PrintInProgress
    End Sub

    ''' <summary>
    ''' The setter derives the oriented paper size from the unrotated values, so those must be
    ''' current when it runs. For A4 (about 210.06 × 296.93 mm), True gives horizontal 296.93 and
    ''' vertical 210.06.
    ''' </summary>
    Public Shadows Property Landscape() As Boolean
        Get
            Return m_Landscape
        End Get
        Set(ByVal value As Boolean)
            m_Landscape = value
            If m_Landscape Then
                m_PaperSizeHorizontal_mm = m_real_maxY
                m_PaperSizeVertical_mm = m_real_maxX
            Else
                m_PaperSizeHorizontal_mm = m_real_maxX
                m_PaperSizeVertical_mm = m_real_maxY
            End If

        End Set
    End Property

    Protected ReadOnly Property ProduktName() As String
        Get
            Return m_ProduktName
        End Get
    End Property
    Protected ReadOnly Property ProduktVersion() As System.Version
        Get
            Return m_ProduktVersion
        End Get
    End Property
    ''' <summary>
    ''' The whole sheet in millimetres, with its origin at the top-left corner and its size
    ''' following the current orientation.
    ''' </summary>
    Public ReadOnly Property PaperArea() As System.Drawing.RectangleF
        Get

            Dim rectPaper As System.Drawing.RectangleF
            rectPaper = New System.Drawing.RectangleF(0, _
                                                      0, _
                                                      m_PaperSizeHorizontal_mm, _
                                                      m_PaperSizeVertical_mm)
            Return rectPaper
        End Get

    End Property
    ''' <summary>
    ''' The sheet minus the borders. With the defaults 20/17/20/20 on portrait A4, the area is (20,
    ''' 17, 170.06, 259.93). In landscape the bottom border becomes the left offset and the left
    ''' border the top offset, giving (20, 20, 259.93, 170.06).
    ''' </summary>
    Public ReadOnly Property PrintingArea() As System.Drawing.RectangleF
        Get
            Dim rectPrintArea As System.Drawing.RectangleF
            If Me.Landscape Then
                rectPrintArea = New System.Drawing.RectangleF(m_borderBottom_mm, _
                                                              m_borderLeft_mm, _
                                                              m_PaperSizeHorizontal_mm - m_borderTop_mm - m_borderBottom_mm, _
                                                              m_PaperSizeVertical_mm - m_borderLeft_mm - m_borderRight_mm)
            Else
                rectPrintArea = New System.Drawing.RectangleF(m_borderLeft_mm, _
                                                              m_borderTop_mm, _
                                                              m_PaperSizeHorizontal_mm - m_borderLeft_mm - m_borderRight_mm, _
                                                              m_PaperSizeVertical_mm - m_borderTop_mm - m_borderBottom_mm)
            End If
            Return rectPrintArea
        End Get
    End Property
    ''' <summary>
    ''' Nothing from BeginPrint until the first PrintPage. While a sheet is being drawn into an
    ''' image, this is the bitmap's Graphics rather than the printer's.
    ''' </summary>
    Public ReadOnly Property Graphics() As System.Drawing.Graphics
        Get
            Return m_g
        End Get
    End Property
    Public ReadOnly Property LicensedVersion() As Boolean
        Get
            Return Me.m_LicensedVersion
        End Get
    End Property
    ''' <summary>
    ''' PrintPage checks this on every sheet, so assigning it between jobs switches image output on
    ''' or off for the next job.
    ''' </summary>
    Public Property PrintToImage() As PrintToImage
        Get
            Return m_PrintToImage
        End Get
        Set(ByVal value As PrintToImage)
            m_PrintToImage = value
        End Set
    End Property
    '
    <Obsolete("Bitte New() ohne GUID verwenden, die GUID hat keine Bedeutung mehr bei der Druck.dll.")> _
    Public Sub New(ByVal p_ProduktName As String, ByVal p_ProduktVersion As System.Version, ByVal p_ProduktGUID As String, ByVal p_LicensedVersion As Boolean)
        ' The GUID argument is dropped; everything else goes to the three-argument constructor.
        Me.New(p_ProduktName, p_ProduktVersion, p_LicensedVersion)
    End Sub
    ''' <summary>
    ''' Throws ArgumentNullException when the version is Nothing. The product name is stored as
    ''' given, even if it is Nothing.
    ''' </summary>
    Public Sub New(ByVal p_ProduktName As String, ByVal p_ProduktVersion As System.Version, ByVal p_LicensedVersion As Boolean)
        MyBase.New()
        m_Printing = False

        DefaultPrinter = String.Empty
        If p_ProduktVersion Is Nothing Then
            Throw New ArgumentNullException("p_ProduktVersion")
        Else
            m_ProduktName = p_ProduktName
        End If
        m_ProduktVersion = p_ProduktVersion
        m_LicensedVersion = p_LicensedVersion
        m_listPageRages = New List(Of PrintRange)
        ' This Overridable call runs from the base constructor. An override in a derived class
        ' therefore executes before that class's own constructor body and field initializers, and
        ' should only assign values that do not depend on them.
        Me.DefaultBorder_mm(m_borderLeft_mm, m_borderTop_mm, m_borderRight_mm, m_borderBottom_mm)
        ' The formats have to exist before any doPrintText overload that takes an Alignment is
        ' used.
        Call Me.initDefaultStringFormats()

    End Sub

    ''' <summary>
    ''' Kann in einer davon abgeleiteten Klasse überschrieben werden, um die Grundeinstellung abzuändern
    ''' </summary>
    ''' <param name="r_borderLeft_mm"></param>
    ''' <param name="r_borderTop_mm"></param>
    ''' <param name="r_borderRight_mm"></param>
    ''' <param name="r_borderBottom_mm"></param>
    ''' <remarks></remarks>
    Public Overridable Sub DefaultBorder_mm(ByRef r_borderLeft_mm As Single, ByRef r_borderTop_mm As Single, ByRef r_borderRight_mm As Single, ByRef r_borderBottom_mm As Single)
        ' Durch den Ausdruck mit PDF kann zu 100% ausgedruckt werden (da kein Drucker eingestellt oder angeschlossen werden muss) um einen 
        ' Rand auf dem Papier zu erhalten die Randverschiebung einstellen

        ' Rand links
        r_borderLeft_mm = 20
        ' Rand oben
        r_borderTop_mm = 17

        ' Rand rechts
        r_borderRight_mm = 20
        ' Rand unten
        r_borderBottom_mm = 20
    End Sub
    ''' <summary>
    ''' Alignment sets the horizontal position and LineAlignment the vertical one. Near, Center and
    ''' Far stand for left, center and right (or top, middle and bottom) for left-to-right text,
    ''' matching the nine Alignment values.
    ''' </summary>
    Private Sub initDefaultStringFormats()
        ' Grundformat für das Drucken messages
        m_sfLeftTop = New System.Drawing.StringFormat
        m_sfLeftMiddle = New System.Drawing.StringFormat
        m_sfLeftBottom = New System.Drawing.StringFormat
        m_sfCenterTop = New System.Drawing.StringFormat
        m_sfCenterMiddle = New System.Drawing.StringFormat
        m_sfCenterBottom = New System.Drawing.StringFormat
        m_sfRightTop = New System.Drawing.StringFormat
        m_sfRightMiddle = New System.Drawing.StringFormat
        m_sfRightBottom = New System.Drawing.StringFormat

        m_sfLeftTop.Alignment = StringAlignment.Near
        m_sfLeftTop.LineAlignment = StringAlignment.Near
        m_sfLeftMiddle.Alignment = StringAlignment.Near
        m_sfLeftMiddle.LineAlignment = StringAlignment.Center
        m_sfLeftBottom.Alignment = StringAlignment.Near
        m_sfLeftBottom.LineAlignment = StringAlignment.Far
        m_sfCenterTop.Alignment = StringAlignment.Center
        m_sfCenterTop.LineAlignment = StringAlignment.Near
        m_sfCenterMiddle.Alignment = StringAlignment.Center
        m_sfCenterMiddle.LineAlignment = StringAlignment.Center
        m_sfCenterBottom.Alignment = StringAlignment.Center
        m_sfCenterBottom.LineAlignment = StringAlignment.Far
        m_sfRightTop.Alignment = StringAlignment.Far
        m_sfRightTop.LineAlignment = StringAlignment.Near
        m_sfRightMiddle.Alignment = StringAlignment.Far
        m_sfRightMiddle.LineAlignment = StringAlignment.Center
        m_sfRightBottom.Alignment = StringAlignment.Far
        m_sfRightBottom.LineAlignment = StringAlignment.Far

    End Sub

    ''' <summary>
    ''' Each job starts here: no Graphics yet, the counting pass is pending, and the counters and
    ''' ranges are reset. m_countPages is cleared by the counting pass on the first page.
    ''' </summary>
    Private Sub BeginPrint(ByVal sender As Object, ByVal ev As System.Drawing.Printing.PrintEventArgs)
        m_g = Nothing
        ' Clearing the flag makes the next PrintPage run the counting pass again. This also
        ' happens when Print is called a second time on the same document after a preview.
        m_PrintInProgess = False
        ' Seitenzähler auf 0
        Call Me.resetPageCounter()
        ' Each range is reset so that a repeated job, for example a preview followed by a real
        ' print, starts every range at its first page again.
        If Not m_listPageRages Is Nothing Then
            If m_listPageRages.Count > 0 Then

                Dim oPrintRange As PrintRange

                For Each oPrintRange In m_listPageRages

                    If Not oPrintRange Is Nothing Then
                        Call oPrintRange.reset()
                    End If
                Next oPrintRange

            End If
        End If
    End Sub
    ''' <summary>
    ''' Raised by the PrintDocument before each PrintPage. It fixes the paper size and orientation
    ''' for the coming sheet.
    ''' </summary>
    Private Sub QueryPageSettings(ByVal p_sender As System.Object, ByVal p_ev As System.Drawing.Printing.QueryPageSettingsEventArgs)
        Dim oPrintRange As PrintRange
        '
        m_real_maxX = CSng(p_ev.PageSettings.PaperSize.Width * MM_PER_INCH / 100)
        m_real_maxY = CSng(p_ev.PageSettings.PaperSize.Height * MM_PER_INCH / 100)
        If Not m_listPageRages Is Nothing Then
            If m_listPageRages.Count > 0 Then
                ' The first range that still has pages decides the orientation of this sheet. When
                ' no range has pages left, the page settings keep the orientation they already
                ' had.
                For Each oPrintRange In m_listPageRages

                    If Not oPrintRange Is Nothing Then

                        If oPrintRange.hasMorePages() Then
                            p_ev.PageSettings.Landscape = oPrintRange.Landscape()
                            Exit For
                        End If

                    End If

                Next oPrintRange
            End If
        End If
        ' Runs after the m_real values are updated, so the setter swaps this sheet's actual paper
        ' size.
        Me.Landscape = p_ev.PageSettings.Landscape

    End Sub ' QueryPageSettings

    ' PrintPage ruft die eigentlichen Ausgaberoutinen auf.
    Private Sub PrintPage(ByVal p_sender As System.Object, ByVal p_ev As System.Drawing.Printing.PrintPageEventArgs)
        Dim hasMorePages As Boolean
        Dim imageSize As System.Drawing.Size
        Dim imageBitmap As System.Drawing.Bitmap
        Dim oPrintRange As PrintRange

        m_Printing = True
        ' A job with no registered ranges is rejected with an exception on its first sheet.
        If m_listPageRages Is Nothing OrElse m_listPageRages.Count <= 0 Then
            Throw New System.Exception("Event ev ist null.", New System.NullReferenceException)
        End If

        ' A cancelled sheet draws nothing and ends the job.
        If Not p_ev.Cancel Then

            ' Erhalten der Ausgabeoberfläche
            m_g = p_ev.Graphics
            ' die Grafik ist in Pixeln, wir wollen die Ausgabe aber in Milimetern
            m_g.PageUnit = GraphicsUnit.Millimeter

            ' Counting pass on the first sheet of a job. Each range's init() returns its page
            ' count while m_PrintInProgess is still False. During this pass the drawing helpers
            ' stay silent but MeasureString works on the real Graphics, and the page-in-range
            ' counter is 1, so isCurrentPageFirstPageInRage returns True. For example, ranges with
            ' 3 and 4 pages give m_countPages = 7.
            If Not m_PrintInProgess Then
                ' Seitenanzahl aller Druckbereiche bestimmen; die Summe gilt nur für diesen Druckauftrag
                Call Me.resetCountPages()
                For Each oPrintRange In m_listPageRages
                    Call Me.resetCurrentPageInRage()
                    Call Me.incrementCurrentPageInRange()
                    If Not oPrintRange Is Nothing Then
                        ' Stores the counted total on the range and resets it, so the real pass
                        ' starts that range at its first page.
                        oPrintRange.setTotalPages(oPrintRange.init())
                        m_countPages += oPrintRange.TotalPages
                        oPrintRange.reset()
                    End If
                Next oPrintRange
                m_PrintInProgess = True
                ' Both counters go back to 0 so that the increments below make the first real
                ' sheet 1 / 1.
                Call Me.resetPageCounter()
            End If

            ' Each sheet advances both counters by one. On the first sheet of the second range,
            ' the page-in-range counter was reset to 0 when the first range ran out, so it now
            ' reads 1.
            Call Me.incrementCurrentPage()
            Call Me.incrementCurrentPageInRange()

            'Alle Druckbereiche durchlaufen
            For Each oPrintRange In m_listPageRages

                ' The first range that has pages left and whose print call returns True gets this
                ' sheet. A range whose print returns False leaves the sheet to the next range that
                ' still has pages.
                If oPrintRange.hasMorePages() Then

                    ' A 1 × 1 placeholder so the variable is always set. It is replaced by a
                    ' full-size bitmap only when image output is active.
                    imageBitmap = New System.Drawing.Bitmap(1, 1)

                    If Global.Galnelio.Druck.PrintToImage.IstPrintToImageAktiv(m_PrintToImage) Then
                        ' Bestimmung des Bilderbereiches
                        imageSize = New System.Drawing.Size(CInt(m_real_maxX / MM_PER_INCH * 96), CInt(m_real_maxY / MM_PER_INCH * 96))
                        If Me.Landscape Then
                            imageSize = New System.Drawing.Size(imageSize.Height, imageSize.Width)
                        End If
                        imageBitmap = New System.Drawing.Bitmap(imageSize.Width, imageSize.Height)
                        ' From here on m_g is the bitmap's Graphics, so everything drawn on this
                        ' sheet goes into the image instead of onto the printer surface. The unit
                        ' is set to millimetres again because the new Graphics starts with its own
                        ' default unit.
                        m_g = System.Drawing.Graphics.FromImage(imageBitmap)
                        m_g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
                        m_g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                        m_g.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality
                        m_g.PageUnit = GraphicsUnit.Millimeter
                        ' Fills the whole bitmap with the configured background before any content
                        ' is drawn.
                        m_g.Clear(m_PrintToImage.BackgroundColor)
                    End If

                    ' The engine's four border values go to the range before anything is drawn for
                    ' it.
                    oPrintRange.Border(m_borderLeft_mm, m_borderTop_mm, m_borderRight_mm, m_borderBottom_mm)

                    ' The information strip is drawn before the range's content. Its text can
                    ' replace or extend the default line, depending on
                    ' addInformationOnTheLeftBottom.
                    If oPrintRange.shouldPrintInformationOnTheLeftBottom() Then
                        Call Me.printInformationOnLeftBottom(oPrintRange.getInformationOnTheLeftBottom(), oPrintRange.addInformationOnTheLeftBottom())
                    End If

                    'die Einzelnen Seiten der Bereiche drucken
                    If oPrintRange.print() Then

                        If Global.Galnelio.Druck.PrintToImage.IstPrintToImageAktiv(m_PrintToImage) Then
                            ' The bitmap is added to BilderListe. When saving is on, the file name
                            ' is made of OutputPath, FileName, the separator, the sheet number and
                            ' the extension. For example, FileName "Bericht", separator "_", sheet
                            ' 3 and ".png" give "Bericht_3.png" after the output path.
                            m_PrintToImage.BilderListe.Add(imageBitmap)
                            If m_PrintToImage.BilderAufFestplatteSpeichern Then
                                imageBitmap.Save(m_PrintToImage.OutputPath & m_PrintToImage.FileName & m_PrintToImage.SeperatorFileNameAndNummer & m_currentPage.ToString & m_PrintToImage.FileExtension, m_PrintToImage.ImageFormat)
                            End If
                        End If

                        ' When this sheet finished the range, the page-in-range counter drops to 0
                        ' so the next range's first sheet counts as 1.
                        If Not oPrintRange.hasMorePages() Then
                            Call Me.resetCurrentPageInRage()
                        End If
                        Exit For
                    End If

                End If

            Next oPrintRange

            ' The job continues while any range, not only the current one, still has pages.
            hasMorePages = False
            For Each oPrintRange In m_listPageRages
                If oPrintRange.hasMorePages() Then
                    hasMorePages = True
                    Exit For
                End If
            Next oPrintRange
            p_ev.HasMorePages = hasMorePages

            If Not p_ev.HasMorePages Then
                ' After the last sheet, the preview opened by startPrintingPDF is closed. This
                ' returns control from its ShowDialog call.
                Call Me.exitPrintPrevDlg()
            End If
        Else
            ' Drucken wurde abgebrochen
            p_ev.HasMorePages = False
        End If

    End Sub 'PrintPage

    ''' <summary>
    ''' Only acts on the dialog stored by startPrintingPDF. Setting the field to Nothing afterwards
    ''' makes later calls do nothing.
    ''' </summary>
    Private Sub exitPrintPrevDlg()
        If Not dlgPrintPreviewPDF Is Nothing Then
            dlgPrintPreviewPDF.Close()
            Call dlgPrintPreviewPDF.Dispose()
            dlgPrintPreviewPDF = Nothing
        End If
    End Sub
    '
    Public Sub resetCountPages()
        m_countPages = 0
    End Sub
    ''' <summary>
    ''' Resets the sheet number and the page-in-range counter but leaves the total m_countPages
    ''' alone.
    ''' </summary>
    Private Sub resetPageCounter()
        Call Me.resetCurrentPage()
        Call Me.resetCurrentPageInRage()
    End Sub
    Private Sub resetCurrentPage()
        m_currentPage = 0
    End Sub
    Private Sub resetCurrentPageInRage()
        m_currentPageInRange = 0
    End Sub
    ''' <summary>
    ''' During the real pass this is 1-based. It is 0 only between the end of one range and the next
    ''' sheet.
    ''' </summary>
    Public Function getCurrentPageInRage() As Integer
        Return m_currentPageInRange
    End Function
    Private Sub incrementPageCounter()
        Call Me.incrementCurrentPage()
        Call Me.incrementCurrentPageInRange()
    End Sub
    Private Sub incrementCurrentPage()
        m_currentPage += 1
    End Sub
    Public Sub incrementCurrentPageInRange()
        m_currentPageInRange += 1
    End Sub
    ''' <summary>
    ''' Subtracts one from the page-in-range counter with no lower bound, so it can drop to 0 or
    ''' below.
    ''' </summary>
    Public Sub substractCurrentPageInRange()
        m_currentPageInRange = m_currentPageInRange - 1
    End Sub
    Public Sub substractCurrentPage()
        m_currentPage = m_currentPage - 1
    End Sub
    ''' <summary>
    ''' Lowers the total m_countPages, shown as the last number of the information line, by one.
    ''' </summary>
    Public Sub substractPageCounter()
        m_countPages = m_countPages - 1
    End Sub
    ''' <summary>
    ''' True only when the page-in-range counter is exactly 1. That holds on the first sheet of each
    ''' range and throughout the counting pass.
    ''' </summary>
    Public Function isCurrentPageFirstPageInRage() As Boolean
        If m_currentPageInRange = 1 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Draws in black by passing Brushes.Black to the overload that also takes a brush.
    ''' </summary>
    Public Overridable Sub doPrintText(ByVal p_text As String, ByVal p_font As System.Drawing.Font, ByVal p_layoutRectangle As System.Drawing.RectangleF, ByVal p_TextAlignment As Alignment)
        Call Me.doPrintText(p_text, p_font, System.Drawing.Brushes.Black, p_layoutRectangle, p_TextAlignment)
    End Sub
    ''' <summary>
    ''' Maps the Alignment value to one of the preset StringFormats. Any value outside 0–8 keeps the
    ''' initial LeftTop format.
    ''' </summary>
    Public Overridable Sub doPrintText(ByVal p_text As String, ByVal p_font As System.Drawing.Font, ByVal p_brush As System.Drawing.Brush, ByVal p_layoutRectangle As System.Drawing.RectangleF, ByVal p_TextAlignment As Alignment)

        Dim textFormat As StringFormat = m_sfLeftTop
        Select Case p_TextAlignment

            Case Alignment.LeftTop
                textFormat = m_sfLeftTop
            Case Alignment.LeftMiddle
                textFormat = m_sfLeftMiddle
            Case Alignment.LeftBottom
                textFormat = m_sfLeftBottom
            Case Alignment.CenterTop
                textFormat = m_sfCenterTop
            Case Alignment.CenterMiddle
                textFormat = m_sfCenterMiddle
            Case Alignment.CenterBottom
                textFormat = m_sfCenterBottom
            Case Alignment.RightTop
                textFormat = m_sfRightTop
            Case Alignment.RightMiddle
                textFormat = m_sfRightMiddle
            Case Alignment.RightBottom
                textFormat = m_sfRightBottom

        End Select
        ' Passes the chosen format to the StringFormat overload, which does the actual drawing and
        ' which a derived class may override.
        doPrintText(p_text, p_font, p_brush, p_layoutRectangle, textFormat)

    End Sub

    Public Overridable Sub doPrintText(ByVal p_text As String, ByVal p_font As System.Drawing.Font, ByVal p_layoutRectangle As System.Drawing.RectangleF, ByVal p_format As StringFormat)
        Call Me.doPrintText(p_text, p_font, System.Drawing.Brushes.Black, p_layoutRectangle, p_format)
    End Sub
    ''' <summary>
    ''' The checks run in a fixed order. Without a Graphics (before the first sheet) the call
    ''' throws; while m_PrintInProgess is False, for example in the counting pass, it returns
    ''' silently; and an empty text is skipped. The text wraps inside the layout rectangle in the
    ''' current page unit, millimetres during a job.
    ''' </summary>
    Public Overridable Sub doPrintText(ByVal p_text As String, ByVal p_font As System.Drawing.Font, ByVal p_brush As System.Drawing.Brush, ByVal p_layoutRectangle As System.Drawing.RectangleF, ByVal p_format As StringFormat)
        '
        'Einschränkung: Das abgeleitete Objekt darf keine weiteren zu druckende Attribute haben, die mit
        'in die Obere überladene Funktion, als Druckparameter, übergebene werden müssen.
        '
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        Else
            If Not m_PrintInProgess Then Exit Sub
        End If
        If String.IsNullOrEmpty(p_text) Then Exit Sub
        m_g.DrawString(p_text, p_font, p_brush, p_layoutRectangle, p_format)
    End Sub

    Public Overridable Function doPrintTextAndMeasure(ByVal p_text As String, ByVal p_font As System.Drawing.Font, ByVal p_layoutRectangle As System.Drawing.RectangleF, ByVal p_format As StringFormat) As SizeF

        Return Me.doPrintTextAndMeasure(p_text, p_font, System.Drawing.Brushes.Black, p_layoutRectangle, p_format)
    End Function

    ''' <summary>
    ''' Draws and then measures. The measuring also runs when drawing was skipped in the counting
    ''' pass, so a range's init() can use the returned size to lay out its pages before anything is
    ''' printed.
    ''' </summary>
    Public Overridable Function doPrintTextAndMeasure(ByVal p_text As String, ByVal p_font As System.Drawing.Font, ByVal p_brush As System.Drawing.Brush, ByVal p_layoutRectangle As System.Drawing.RectangleF, ByVal p_format As StringFormat) As SizeF
        '
        'Einschränkung: Das abgeleitete Objekt darf keine weiteren zu druckende Attribute haben, die mit
        'in die Obere überladene Funktion, als Druckparameter, übergebene werden müssen.
        '
        Me.doPrintText(p_text, p_font, p_brush, p_layoutRectangle, p_format)
        ' Measured with the same font, format and rectangle size as the drawing, so the result
        ' matches the wrapped text that was, or would have been, drawn.
        Return m_g.MeasureString(p_text, p_font, New SizeF(p_layoutRectangle.Width, p_layoutRectangle.Height), p_format)
    End Function

    ''' <summary>
    ''' The same mapping as doPrintText, written in a different order. Values outside 0–8 fall back
    ''' to LeftTop.
    ''' </summary>
    Public Overridable Function doPrintTextAndMeasure(ByVal p_text As String, ByVal p_font As System.Drawing.Font, ByVal p_brush As System.Drawing.Brush, ByVal p_layoutRectangle As System.Drawing.RectangleF, ByVal p_TextAlignment As Alignment) As SizeF
        '
        'Einschränkung: Das abgeleitete Objekt darf keine weiteren zu druckende Attribute haben, die mit
        'in die Obere überladene Funktion, als Druckparameter, übergebene werden müssen.
        '
        Dim format As StringFormat

        Select Case p_TextAlignment
            Case Alignment.CenterMiddle
                format = m_sfCenterMiddle
            Case Alignment.LeftBottom
                format = m_sfLeftBottom
            Case Alignment.RightBottom
                format = m_sfRightBottom
            Case Alignment.CenterBottom
                format = m_sfCenterBottom
            Case Alignment.CenterTop
                format = m_sfCenterTop
            Case Alignment.RightMiddle
                format = m_sfRightMiddle
            Case Alignment.LeftTop
                format = m_sfLeftTop
            Case Alignment.LeftMiddle
                format = m_sfLeftMiddle
            Case Alignment.RightTop
                format = m_sfRightTop
            Case Else
                format = m_sfLeftTop
        End Select

        Me.doPrintText(p_text, p_font, p_brush, p_layoutRectangle, format)
        Return m_g.MeasureString(p_text, p_font, New SizeF(p_layoutRectangle.Width, p_layoutRectangle.Height), format)
    End Function

    ''' <summary>
    ''' Draws text that reads from bottom to top inside the layout rectangle. The origin moves to
    ''' the rectangle's bottom-left corner and the drawing turns by 270°. The helper rectangle swaps
    ''' width and height: a 10 × 50 mm layout becomes a 50 × 10 text box whose length runs upward.
    ''' </summary>
    Public Sub doPrintTextVonUntenNachOben(ByVal p_text As String, ByVal p_font As System.Drawing.Font, ByVal p_layoutRectangle As System.Drawing.RectangleF, ByVal p_TextAlignment As Alignment)
        Dim angle As Single
        Dim hw As Single
        Dim vw As Single
        ' neues Rect
        Dim rect As System.Drawing.RectangleF
        rect = New System.Drawing.RectangleF(0, 0, p_layoutRectangle.Height, p_layoutRectangle.Width)
        angle = 270
        hw = p_layoutRectangle.Left
        vw = p_layoutRectangle.Top + p_layoutRectangle.Height

        ' Auf den Plotpunkt begeben
        Call m_g.TranslateTransform(hw, vw)
        ' Drehung der Grafik
        Call m_g.RotateTransform(angle)
        Me.doPrintText(p_text, p_font, rect, Alignment.LeftMiddle)
        ' Drehung und Verschiebung zurücknehmen
        Call m_g.RotateTransform(-angle)
        Call m_g.TranslateTransform(-hw, -vw)

    End Sub

    ''' <summary>
    ''' Lays out one line with a key on the left, a right-aligned value and an optional unit, and
    ''' returns the area left below that line. With a printing area 170 mm wide, value width 40 and
    ''' unit width 15, the key gets 115 mm, the value starts at +115 and the unit at +155.
    ''' </summary>
    Private Function doPrintKeyValueUnitLine(ByVal p_printingArea As System.Drawing.RectangleF, ByVal p_key As String, ByVal p_fontsKey As System.Drawing.Font, ByVal p_value As String, ByVal p_widthValue_mm As Single, ByVal p_fontsValue As System.Drawing.Font, Optional ByVal p_unit As String = "", Optional ByVal p_widthUnit_mm As Single = 0, Optional ByVal p_fontsUnit As System.Drawing.Font = Nothing) As System.Drawing.RectangleF
        '
        Dim linecenter As Single
        Dim LineRectangle As System.Drawing.RectangleF
        Dim KeyRectangle As System.Drawing.RectangleF
        Dim UnitRectangle As System.Drawing.RectangleF
        Dim ValueRectangle As System.Drawing.RectangleF
        Dim nextlineArea As System.Drawing.RectangleF
        '
        'initialisierung der Bereiche
        LineRectangle = New System.Drawing.RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width, 0)
        KeyRectangle = New System.Drawing.RectangleF(p_printingArea.Left, p_printingArea.Top, p_printingArea.Width - p_widthUnit_mm - p_widthValue_mm, 0)
        ValueRectangle = New System.Drawing.RectangleF(p_printingArea.Left + KeyRectangle.Width, p_printingArea.Top, p_widthValue_mm, 0)
        UnitRectangle = New System.Drawing.RectangleF(p_printingArea.Left + KeyRectangle.Width + ValueRectangle.Width, p_printingArea.Top, p_widthUnit_mm, 0)
        linecenter = 0
        '
        'Berechnung der Zeilenhöhe
        If p_widthUnit_mm > 0 AndAlso Not String.IsNullOrEmpty(p_unit) Then
            Dim keySize As SizeF = Me.MeasureString(p_key, p_fontsKey, KeyRectangle.Width)
            Dim valuesize As SizeF = Me.MeasureString(p_value, p_fontsValue, ValueRectangle.Width)
            Dim unitSize As SizeF = Me.MeasureString(p_unit, p_fontsUnit, UnitRectangle.Width)
            linecenter = System.Math.Max(keySize.Height, System.Math.Max(valuesize.Height, unitSize.Height))
        Else
            Dim keySize As SizeF = Me.MeasureString(p_key, p_fontsKey, LineRectangle.Width)
            Dim valuesize As SizeF = Me.MeasureString(p_value, p_fontsValue, LineRectangle.Width)
            linecenter = System.Math.Max(keySize.Height, valuesize.Height)
        End If
        LineRectangle.Height = linecenter
        KeyRectangle.Height = linecenter
        ValueRectangle.Height = linecenter
        UnitRectangle.Height = linecenter
        '
        'Ausgabe der Komponenten
        If p_widthUnit_mm > 0 AndAlso Not String.IsNullOrEmpty(p_unit) Then
            Call Me.doPrintText(p_key, p_fontsKey, KeyRectangle, Alignment.LeftMiddle)
            Call Me.doPrintText(p_value, p_fontsValue, ValueRectangle, Alignment.RightMiddle)
        Else
            Call Me.doPrintText(p_key, p_fontsKey, LineRectangle, Alignment.LeftMiddle)
            Call Me.doPrintText(p_value, p_fontsValue, LineRectangle, Alignment.RightMiddle)
        End If
        ' The unit is drawn whenever its text is not empty, into the unit column computed above.
        If Not String.IsNullOrEmpty(p_unit) Then
            Call Me.doPrintText(p_unit, p_fontsUnit, UnitRectangle, Alignment.LeftMiddle)
        End If

        'Berechnung der Restfläche
        nextlineArea = New System.Drawing.RectangleF(p_printingArea.Left, _
                                              p_printingArea.Top + linecenter, _
                                              p_printingArea.Width, _
                                              p_printingArea.Height - linecenter)

        Return nextlineArea
        '
    End Function

    ''' <summary>
    ''' Like every helper below, this throws when there is no Graphics yet and draws nothing while
    ''' m_PrintInProgess is False. Coordinates are in the current page unit.
    ''' </summary>
    Public Sub doPrintLine(ByVal p_pen As System.Drawing.Pen, ByVal p_x1 As Integer, ByVal p_y1 As Integer, ByVal p_x2 As Integer, ByVal p_y2 As Integer)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.DrawLine(p_pen, p_x1, p_y1, p_x2, p_y2)
    End Sub
    Public Sub doPrintLine(ByVal p_pen As System.Drawing.Pen, ByVal p_x1 As Single, ByVal p_y1 As Single, ByVal p_x2 As Single, ByVal p_y2 As Single)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.DrawLine(p_pen, p_x1, p_y1, p_x2, p_y2)
    End Sub
    ''' <summary>
    ''' Point values go to the Integer overload and PointF values to the Single overload, so both
    ''' keep the same checks.
    ''' </summary>
    Public Sub doPrintLine(ByVal p_pen As System.Drawing.Pen, ByVal p_pt1 As System.Drawing.Point, ByVal p_pt2 As System.Drawing.Point)
        doPrintLine(p_pen, p_pt1.X, p_pt1.Y, p_pt2.X, p_pt2.Y)
    End Sub
    Public Sub doPrintLine(ByVal p_pen As System.Drawing.Pen, ByVal p_pt1 As System.Drawing.PointF, ByVal p_pt2 As System.Drawing.PointF)
        doPrintLine(p_pen, p_pt1.X, p_pt1.Y, p_pt2.X, p_pt2.Y)
    End Sub

    ''' <summary>
    ''' Outline ellipse. The four numbers are passed to Graphics.DrawEllipse unchanged.
    ''' </summary>
    Public Sub doPrintEllipse(ByVal p_pen As System.Drawing.Pen, ByVal p_x1 As Integer, ByVal p_y1 As Integer, ByVal p_x2 As Integer, ByVal p_y2 As Integer)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.DrawEllipse(p_pen, p_x1, p_y1, p_x2, p_y2)

    End Sub
    Public Sub doPrintEllipse(ByVal p_pen As System.Drawing.Pen, ByVal p_x1 As Single, ByVal p_y1 As Single, ByVal p_x2 As Single, ByVal p_y2 As Single)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.DrawEllipse(p_pen, p_x1, p_y1, p_x2, p_y2)
    End Sub
    Public Sub doPrintEllipse(ByVal p_pen As System.Drawing.Pen, ByVal p_rect As System.Drawing.Rectangle)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.DrawEllipse(p_pen, p_rect)
    End Sub
    Public Sub doPrintEllipse(ByVal p_pen As System.Drawing.Pen, ByVal p_rectF As System.Drawing.RectangleF)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.DrawEllipse(p_pen, p_rectF)

    End Sub
    ''' <summary>
    ''' Filled ellipse. The four numbers are passed to Graphics.FillEllipse unchanged.
    ''' </summary>
    Public Sub doPrintEllipse(ByVal p_brush As System.Drawing.Brush, ByVal p_x1 As Integer, ByVal p_y1 As Integer, ByVal p_x2 As Integer, ByVal p_y2 As Integer)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.FillEllipse(p_brush, p_x1, p_y1, p_x2, p_y2)
    End Sub
    Public Sub doPrintEllipse(ByVal p_brush As System.Drawing.Brush, ByVal p_x1 As Single, ByVal p_y1 As Single, ByVal p_x2 As Single, ByVal p_y2 As Single)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.FillEllipse(p_brush, p_x1, p_y1, p_x2, p_y2)
    End Sub
    Public Sub doPrintEllipse(ByVal p_brush As System.Drawing.Brush, ByVal p_rect As System.Drawing.Rectangle)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.FillEllipse(p_brush, p_rect)
    End Sub
    Public Sub doPrintEllipse(ByVal p_brush As System.Drawing.Brush, ByVal p_rectF As System.Drawing.RectangleF)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.FillEllipse(p_brush, p_rectF)

    End Sub
    ''' <summary>
    ''' Fills first and then draws the outline, so the outline stays visible on top of the fill.
    ''' </summary>
    Public Sub doPrintEllipse(ByVal p_brush As System.Drawing.Brush, ByVal p_pen As System.Drawing.Pen, ByVal p_x1 As Integer, ByVal p_y1 As Integer, ByVal p_x2 As Integer, ByVal p_y2 As Integer)
        Me.doPrintEllipse(p_brush, p_x1, p_y1, p_x2, p_y2)
        Me.doPrintEllipse(p_pen, p_x1, p_y1, p_x2, p_y2)
    End Sub
    Public Sub doPrintEllipse(ByVal p_brush As System.Drawing.Brush, ByVal p_pen As System.Drawing.Pen, ByVal p_x1 As Single, ByVal p_y1 As Single, ByVal p_x2 As Single, ByVal p_y2 As Single)
        Me.doPrintEllipse(p_brush, p_x1, p_y1, p_x2, p_y2)
        Me.doPrintEllipse(p_pen, p_x1, p_y1, p_x2, p_y2)
    End Sub

    Public Sub doPrintEllipse(ByVal p_brush As System.Drawing.Brush, ByVal p_pen As System.Drawing.Pen, ByVal p_rect As System.Drawing.Rectangle)
        Me.doPrintEllipse(p_brush, p_rect)
        Me.doPrintEllipse(p_pen, p_rect)
    End Sub
    Public Sub doPrintEllipse(ByVal p_brush As System.Drawing.Brush, ByVal p_pen As System.Drawing.Pen, ByVal p_rectF As System.Drawing.RectangleF)
        Me.doPrintEllipse(p_brush, p_rectF)
        Me.doPrintEllipse(p_pen, p_rectF)
    End Sub

    ''' <summary>
    ''' DrawPolygon also joins the last point back to the first, so the outline is always closed.
    ''' </summary>
    Public Sub doPrintPolygon(ByVal p_pen As System.Drawing.Pen, ByVal p_points As System.Drawing.PointF())

        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.DrawPolygon(p_pen, p_points)

    End Sub
    ''' <summary>
    ''' Throws when the path is Nothing, even outside a job. Only the path's point array is used, so
    ''' every point, including curve control points, is joined by straight edges.
    ''' </summary>
    Public Sub doPrintPolygon(ByVal p_pen As System.Drawing.Pen, ByVal p_path As System.Drawing.Drawing2D.GraphicsPath)

        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If p_path Is Nothing Then Throw New ArgumentNullException
        If Not m_PrintInProgess Then Exit Sub
        m_g.DrawPolygon(p_pen, p_path.PathPoints)

    End Sub
    ''' <summary>
    ''' Filled polygon through the given points, closed from the last point back to the first.
    ''' </summary>
    Public Sub doPrintPolygon(ByVal p_brush As System.Drawing.Brush, ByVal p_points As System.Drawing.PointF())

        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.FillPolygon(p_brush, p_points)

    End Sub
    Public Sub doPrintPolygon(ByVal p_brush As System.Drawing.Brush, ByVal p_path As System.Drawing.Drawing2D.GraphicsPath)

        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If p_path Is Nothing Then Throw New ArgumentNullException
        If Not m_PrintInProgess Then Exit Sub
        m_g.FillPolygon(p_brush, p_path.PathPoints)

    End Sub

    ''' <summary>
    ''' Draws an open cardinal spline that passes through every given point.
    ''' </summary>
    Public Sub doPrintCurve(ByVal p_Pen As System.Drawing.Pen, ByVal p_PTS() As System.Drawing.PointF)

        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub

        m_g.DrawCurve(p_Pen, p_PTS)

    End Sub
    ''' <summary>
    ''' Angles are in degrees, measured clockwise from the x axis as GDI+ does. The arc lies on the
    ''' ellipse that fits the given bounds.
    ''' </summary>
    Public Sub doPrintArc(ByVal p_pen As System.Drawing.Pen, ByVal p_x As Single, ByVal p_y As Single, ByVal p_Width As Single, ByVal p_Hight As Single, ByVal p_startAngle As Single, ByVal p_SweepAngle As Single)
        If Not m_PrintInProgess Then Exit Sub

        m_g.DrawArc(p_pen, p_x, p_y, p_Width, p_Hight, p_startAngle, p_SweepAngle)
    End Sub
    Public Sub doPrintArc(ByVal p_pen As System.Drawing.Pen, ByVal p_rect As System.Drawing.RectangleF, ByVal p_startAngle As Single, ByVal p_sweepAngle As Single)
        If Not m_PrintInProgess Then Exit Sub

        m_g.DrawArc(p_pen, p_rect, p_startAngle, p_sweepAngle)
    End Sub
    Public Sub doPrintArc(ByVal p_pen As System.Drawing.Pen, ByVal p_rect As System.Drawing.Rectangle, ByVal p_startAngle As Single, ByVal p_sweepAngle As Single)
        If Not m_PrintInProgess Then Exit Sub

        m_g.DrawArc(p_pen, p_rect, p_startAngle, p_sweepAngle)
    End Sub

    ''' <summary>
    ''' Filled rectangle in the current page unit.
    ''' </summary>
    Public Sub doPrintRectangle(ByVal p_brush As System.Drawing.Brush, ByVal p_x As Integer, ByVal p_y As Integer, ByVal p_width As Integer, ByVal p_height As Integer)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.FillRectangle(p_brush, p_x, p_y, p_width, p_height)

    End Sub
    Public Sub doPrintRectangle(ByVal p_brush As System.Drawing.Brush, ByVal p_rectangle As System.Drawing.Rectangle)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.FillRectangle(p_brush, p_rectangle)
    End Sub
    Public Sub doPrintRectangle(ByVal p_brush As System.Drawing.Brush, ByVal p_x As Single, ByVal p_y As Single, ByVal p_width As Single, ByVal p_height As Single)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.FillRectangle(p_brush, p_x, p_y, p_width, p_height)
    End Sub
    Public Sub doPrintRectangle(ByVal p_brush As System.Drawing.Brush, ByVal p_rectangle As System.Drawing.RectangleF)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.FillRectangle(p_brush, p_rectangle)

    End Sub

    ''' <summary>
    ''' Outlined rectangle in the current page unit.
    ''' </summary>
    Public Sub doPrintRectangle(ByVal p_pen As System.Drawing.Pen, ByVal p_x As Integer, ByVal p_y As Integer, ByVal p_width As Integer, ByVal p_height As Integer)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.DrawRectangle(p_pen, p_x, p_y, p_width, p_height)

    End Sub
    Public Sub doPrintRectangle(ByVal p_pen As System.Drawing.Pen, ByVal p_rectangle As System.Drawing.Rectangle)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.DrawRectangle(p_pen, p_rectangle)
    End Sub
    Public Sub doPrintRectangle(ByVal p_pen As System.Drawing.Pen, ByVal p_x As Single, ByVal p_y As Single, ByVal p_width As Single, ByVal p_height As Single)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.DrawRectangle(p_pen, p_x, p_y, p_width, p_height)
    End Sub
    Public Sub doPrintRectangle(ByVal p_pen As System.Drawing.Pen, ByVal p_rectangle As System.Drawing.RectangleF)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.DrawRectangle(p_pen, p_rectangle.X, p_rectangle.Y, p_rectangle.Width, p_rectangle.Height)
    End Sub
    ''' <summary>
    ''' Fills first and then outlines, so the border is drawn over the fill.
    ''' </summary>
    Public Sub doPrintRectangle(ByVal p_brush As System.Drawing.Brush, ByVal p_pen As System.Drawing.Pen, ByVal p_x As Integer, ByVal p_y As Integer, ByVal p_width As Integer, ByVal p_height As Integer)
        Me.doPrintRectangle(p_brush, p_x, p_y, p_width, p_height)
        Me.doPrintRectangle(p_pen, p_x, p_y, p_width, p_height)
    End Sub
    Public Sub doPrintRectangle(ByVal p_brush As System.Drawing.Brush, ByVal p_pen As System.Drawing.Pen, ByVal p_rectangle As System.Drawing.Rectangle)
        Me.doPrintRectangle(p_brush, p_rectangle)
        Me.doPrintRectangle(p_pen, p_rectangle)
    End Sub
    Public Sub doPrintRectangle(ByVal p_brush As System.Drawing.Brush, ByVal p_pen As System.Drawing.Pen, ByVal p_x As Single, ByVal p_y As Single, ByVal p_width As Single, ByVal p_height As Single)
        Me.doPrintRectangle(p_brush, p_x, p_y, p_width, p_height)
        Me.doPrintRectangle(p_pen, p_x, p_y, p_width, p_height)
    End Sub
    Public Sub doPrintRectangle(ByVal p_brush As System.Drawing.Brush, ByVal p_pen As System.Drawing.Pen, ByVal p_rectangle As System.Drawing.RectangleF)
        Me.doPrintRectangle(p_brush, p_rectangle)
        Me.doPrintRectangle(p_pen, p_rectangle)
    End Sub

    ''' <summary>
    ''' Fills the region with the brush in the current page unit.
    ''' </summary>
    Public Sub doPrintRegion(ByVal p_brush As System.Drawing.Brush, ByVal p_reg As System.Drawing.Region)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        m_g.FillRegion(p_brush, p_reg)

    End Sub


    ''' <summary>
    ''' Scales the bitmap to fit inside the printing area minus p_border_mm on every side, keeping
    ''' its aspect ratio, and places it by Alignment. Nothing happens when the image is Nothing.
    ''' </summary>
    Public Sub doPrintImage(ByVal p_printingArea As System.Drawing.RectangleF, ByVal p_image As System.Drawing.Bitmap, ByVal p_imageAlignment As PrintEngine.Alignment, Optional ByVal p_border_mm As Single = 0)

        Dim pageWidth_pix As Single
        Dim pageHeight_pix As Single
        Dim imageWidth_mm As Single
        Dim imageHeight_mm As Single
        Dim factorResizing_VertKleiner_durchHorizontal As Single

        If p_image Is Nothing Then
            Exit Sub
        End If

        '
        ' Bestimmung des Bildbereiches
        pageWidth_pix = p_printingArea.Width - (2 * p_border_mm)
        pageHeight_pix = p_printingArea.Height - (2 * p_border_mm)
        ' The bitmap's pixels are converted to millimetres with the current Graphics' DpiX and
        ' DpiY, not with the bitmap's own resolution. At 300 dpi, a width of 600 px is 50.8 mm.
        imageWidth_mm = p_image.Width / (Me.Graphics.DpiX / MM_PER_INCH)
        imageHeight_mm = p_image.Height / (Me.Graphics.DpiY / MM_PER_INCH)
        ' The smaller of the two ratios makes the image fill one side exactly and fit inside the
        ' other. With 160 × 90 mm available and a 50.8 × 25.4 mm image, the ratios are 3.15 and
        ' 3.54, so the image becomes 160 × 80 mm.
        factorResizing_VertKleiner_durchHorizontal = System.Math.Min(pageWidth_pix / imageWidth_mm, pageHeight_pix / imageHeight_mm)
        ' In the example above, CenterMiddle places the image at x = left + 5 + (80 − 80) and y =
        ' top + 5 + 45 − 40, centring it in the area inside the border.
        Select Case p_imageAlignment

            Case Alignment.RightMiddle
                Call Me.doPrintImage(p_image, p_printingArea.Right - p_border_mm - (imageWidth_mm * factorResizing_VertKleiner_durchHorizontal), p_printingArea.Top + p_border_mm + (pageHeight_pix / 2) - (imageHeight_mm * factorResizing_VertKleiner_durchHorizontal / 2), imageWidth_mm * factorResizing_VertKleiner_durchHorizontal, imageHeight_mm * factorResizing_VertKleiner_durchHorizontal)
            Case Alignment.LeftMiddle
                Call Me.doPrintImage(p_image, p_printingArea.Left + p_border_mm, p_printingArea.Top + p_border_mm + (pageHeight_pix / 2) - (imageHeight_mm * factorResizing_VertKleiner_durchHorizontal / 2), imageWidth_mm * factorResizing_VertKleiner_durchHorizontal, imageHeight_mm * factorResizing_VertKleiner_durchHorizontal)
            Case Alignment.CenterMiddle '
                Call Me.doPrintImage(p_image, p_printingArea.Left + p_border_mm + ((pageWidth_pix / 2) - (imageWidth_mm * factorResizing_VertKleiner_durchHorizontal / 2)), p_printingArea.Top + p_border_mm + (pageHeight_pix / 2) - (imageHeight_mm * factorResizing_VertKleiner_durchHorizontal / 2), imageWidth_mm * factorResizing_VertKleiner_durchHorizontal, imageHeight_mm * factorResizing_VertKleiner_durchHorizontal)
            Case Alignment.RightBottom
                Call Me.doPrintImage(p_image, p_printingArea.Right - p_border_mm - (imageWidth_mm * factorResizing_VertKleiner_durchHorizontal), p_printingArea.Bottom - p_border_mm - (imageHeight_mm * factorResizing_VertKleiner_durchHorizontal), imageWidth_mm * factorResizing_VertKleiner_durchHorizontal, imageHeight_mm * factorResizing_VertKleiner_durchHorizontal)
            Case Alignment.LeftBottom
                Call Me.doPrintImage(p_image, p_printingArea.Left + p_border_mm, p_printingArea.Bottom - p_border_mm - (imageHeight_mm * factorResizing_VertKleiner_durchHorizontal), imageWidth_mm * factorResizing_VertKleiner_durchHorizontal, imageHeight_mm * factorResizing_VertKleiner_durchHorizontal)
            Case Alignment.LeftTop
                Call Me.doPrintImage(p_image, p_printingArea.Left + p_border_mm, p_printingArea.Top + p_border_mm, imageWidth_mm * factorResizing_VertKleiner_durchHorizontal, imageHeight_mm * factorResizing_VertKleiner_durchHorizontal)
            Case Alignment.RightTop
                Call Me.doPrintImage(p_image, p_printingArea.Right - p_border_mm - (imageWidth_mm * factorResizing_VertKleiner_durchHorizontal), p_printingArea.Top + p_border_mm, imageWidth_mm * factorResizing_VertKleiner_durchHorizontal, imageHeight_mm * factorResizing_VertKleiner_durchHorizontal)
            Case Alignment.CenterBottom
                Call Me.doPrintImage(p_image, p_printingArea.Left + p_border_mm + ((pageWidth_pix / 2) - (imageWidth_mm * factorResizing_VertKleiner_durchHorizontal / 2)), p_printingArea.Bottom - p_border_mm - (imageHeight_mm * factorResizing_VertKleiner_durchHorizontal), imageWidth_mm * factorResizing_VertKleiner_durchHorizontal, imageHeight_mm * factorResizing_VertKleiner_durchHorizontal)
            Case Alignment.CenterTop
                Call Me.doPrintImage(p_image, p_printingArea.Left + p_border_mm + ((pageWidth_pix / 2) - (imageWidth_mm * factorResizing_VertKleiner_durchHorizontal / 2)), p_printingArea.Top + p_border_mm, imageWidth_mm * factorResizing_VertKleiner_durchHorizontal, imageHeight_mm * factorResizing_VertKleiner_durchHorizontal)
            ' Only values outside 0–8 reach this branch; the aliases Left and Center already match
            ' LeftTop and CenterTop. Those values are drawn centred.
            Case Else
                Call Me.doPrintImage(p_printingArea, p_image, PrintEngine.Alignment.CenterMiddle, p_border_mm)
        End Select

    End Sub

    ''' <summary>
    ''' Throws when the region is Nothing. The image is stretched over the region's bounding
    ''' rectangle, measured in m_g's units, and is not clipped to the region's shape.
    ''' </summary>
    Public Sub doPrintImage(ByVal p_image As System.Drawing.Image, ByVal p_reg As System.Drawing.Region)
        If p_reg Is Nothing Then
            Throw New ArgumentNullException
        End If
        Call Me.doPrintImage(p_image, p_reg.GetBounds(m_g))

    End Sub
    Public Sub doPrintImage(ByVal p_image As System.Drawing.Image, ByVal p_rectF As System.Drawing.RectangleF)

        ' Bild ausdrucken
        Call Me.doPrintImage(p_image, p_rectF.X, p_rectF.Y, p_rectF.Width, p_rectF.Height)
    End Sub

    ''' <summary>
    ''' Stretches the image to exactly the given width and height, whatever its aspect ratio.
    ''' </summary>
    Public Sub doPrintImage(ByVal p_image As System.Drawing.Image, ByVal p_x As Single, ByVal p_y As Single, ByVal p_width As Single, ByVal p_height As Single)
        If m_g Is Nothing Then
            Throw New ArgumentNullException
        End If
        If Not m_PrintInProgess Then Exit Sub
        ' Bild ausgeben
        m_g.DrawImage(p_image, p_x, p_y, p_width, p_height)

    End Sub
    '
    Public Function MeasureString(ByVal p_text As String, ByVal p_font As System.Drawing.Font) As System.Drawing.SizeF
        ' Measures without any width limit, so the text is laid out on a single line except where
        ' it contains explicit line breaks. It needs m_g to be set.
        Return m_g.MeasureString(p_text, p_font)
    End Function

    Public Function MeasureString(ByVal p_text As String, ByVal p_font As System.Drawing.Font, ByVal p_width_mm As Single) As System.Drawing.SizeF
        ' Wraps the text at p_width_mm, with the height capped at 100 units (millimetres during a
        ' job).
        Return m_g.MeasureString(p_text, p_font, New SizeF(p_width_mm, 100))
    End Function
    ''' <summary>
    ''' Moves the top-left corner by (p_x, p_y) and shrinks the rectangle by the same amount, so the
    ''' right and bottom edges stay where they were. (10, 20, 100, 50) moved by (5, 8) becomes (15,
    ''' 28, 95, 42), still ending at 110 and 70. RectangleF is a structure passed ByVal, so the
    ''' caller's value does not change.
    ''' </summary>
    Public Function transformRectangleF(ByVal p_rect As System.Drawing.RectangleF, ByVal p_x As Single, ByVal p_y As Single) As System.Drawing.RectangleF
        Dim left As Single
        Dim top As Single

        left = p_rect.X
        top = p_rect.Y

        p_rect.Offset(p_x, p_y)

        ' Veränderung der Breite so gering wie möglich
        p_rect.Width = p_rect.Width - (p_rect.X - left)

        ' Veränderung der Höhe so gering wie möglich
        p_rect.Height = p_rect.Height - (p_rect.Y - top)

        Return p_rect
    End Function

    ''' <summary>
    ''' These wrappers change the transform of the current m_g, which affects all later drawing on
    ''' that surface until it is undone. printInformationOnLeftBottom clears the whole transform
    ''' with ResetTransform.
    ''' </summary>
    Public Sub TranslateTransform(ByVal p_dx As Single, ByVal p_dy As Single)
        Call m_g.TranslateTransform(p_dx, p_dy)
    End Sub
    Public Sub TranslateTransform(ByVal p_dx As Single, ByVal p_dy As Single, ByVal p_order As System.Drawing.Drawing2D.MatrixOrder)
        Call m_g.TranslateTransform(p_dx, p_dy, p_order)
    End Sub
    Public Sub RotateTransform(ByVal p_angle As Single)
        Call m_g.RotateTransform(p_angle)
    End Sub
    Public Sub RotateTransform(ByVal p_angle As Single, ByVal p_order As System.Drawing.Drawing2D.MatrixOrder)
        Call m_g.RotateTransform(p_angle, p_order)
    End Sub
    ''' <summary>
    ''' PrintPage sets millimetres at the start of each sheet. Changing the unit here changes how
    ''' every later coordinate and size on that sheet is read.
    ''' </summary>
    Public Sub setPageUnit(ByVal p_PageUnit As GraphicsUnit)
        m_g.PageUnit = p_PageUnit
    End Sub
    ''' <summary>
    ''' The base version draws nothing and only returns PrintingArea.
    ''' </summary>
    Public Overridable Function doPrintFrame() As System.Drawing.RectangleF

        Return Me.PrintingArea
    End Function
    ''' <summary>
    ''' Builds the product name and version followed by sheet number, page within the range and
    ''' total pages. For the third sheet, which is the second page of its range, in a 7-page job,
    ''' the text ends in " - 3 / 2 / 7".
    ''' </summary>
    Public Overridable Function getDefaultInformationOnLeftBottom() As String

        Dim strProduktInfo As String = m_ProduktName & " - " & CStr(m_ProduktVersion.ToString)

        Dim strings(6) As String
        strings(0) = strProduktInfo
        strings(1) = " - "
        strings(2) = m_currentPage.ToString
        strings(3) = " / "
        strings(4) = m_currentPageInRange.ToString
        strings(5) = " / "
        strings(6) = m_countPages.ToString

        strProduktInfo = String.Concat(strings)
        Return strProduktInfo

    End Function
    ''' <summary>
    ''' A non-empty p_strInformation is either appended to the default line after " - " or replaces
    ''' it completely, depending on p_add. An empty one leaves the default line unchanged.
    ''' </summary>
    Public Overridable Sub printInformationOnLeftBottom(ByVal p_strInformation As String, ByVal p_add As Boolean)
        Dim strProduktInfo As String = Me.getDefaultInformationOnLeftBottom

        If Not String.IsNullOrEmpty(p_strInformation) Then
            If p_add Then
                strProduktInfo = String.Concat(strProduktInfo, " - ", p_strInformation)
            Else
                strProduktInfo = p_strInformation
            End If
        End If
        ' Moves the origin to the bottom-left corner of the sheet and turns the axes by −90°. Text
        ' x then runs upward from the bottom edge and text y runs to the right from the left edge.
        Call m_g.TranslateTransform(0, m_PaperSizeVertical_mm)
        Call m_g.RotateTransform(-90)
        ' The strip starts m_borderBottom_mm above the bottom edge and ends m_borderTop_mm below
        ' the top. It is as wide as the left border, and the 8-point text is centred across it.
        Call Me.doPrintText(strProduktInfo, New Font("Arial", 8), System.Drawing.Brushes.Black, New RectangleF(m_borderBottom_mm, 0, m_PaperSizeVertical_mm - m_borderBottom_mm - m_borderTop_mm, m_borderLeft_mm), PrintEngine.Alignment.LeftMiddle)

        ' Clears the whole transform, not only this rotation, so any transform set before this
        ' call is lost as well.
        Call m_g.ResetTransform()


    End Sub

End Class
