' Extends the Windows Forms print preview dialog with a centred start position, an optional icon,
' a title and the document to preview, plus toolbar tweaks and mouse-wheel paging. The framework
' keeps its toolbar parts in private fields, so small helpers fetch them by reflection and return
' Nothing when a field is absent or unreadable; every caller checks for Nothing before touching a
' control. Neither constructor calls initGUI, so callers invoke it after the dialog is created.
' The wheel handler and the toolbar-button property work whether or not initGUI has run.
Imports Galnelio.Druck
Namespace Global.Galnelio.Printing
Public Class PrintPreviewDialog
    Inherits System.Windows.Forms.PrintPreviewDialog

    ''' <summary>
    ''' When True, PrintPreviewDialog_MouseWheel swaps the wheel direction; it is False by default.
    ''' </summary>
    Public Property ScrollrichtungInvertieren As Boolean

    ''' <summary>
    ''' Private, so outside code must supply icon, title and document; the public constructor chains
    ''' here first.
    ''' </summary>
    Private Sub New()
        Me.StartPosition = FormStartPosition.CenterParent
    End Sub

    ''' <summary>
    ''' Vorschaudialog mit Icon, Titel (Produktname) und dem zu druckenden Dokument
    ''' </summary>
    Public Sub New(ByVal p_icon As System.Drawing.Icon, ByVal p_Titel As String, ByVal p_Document As System.Drawing.Printing.PrintDocument)
        Me.New()
        ' A missing icon keeps the inherited one, while title and document are assigned even when
        ' they are Nothing.
        If p_icon IsNot Nothing Then
            Me.Icon = p_icon
        End If
        Me.Text = p_Titel
        Me.Document = p_Document
    End Sub

    ''' <summary>
    ''' Each call widens the close button by another half of its current width, so calling it twice
    ''' gives 2.25 times the original width.
    ''' </summary>
    Public Sub initGUI()
        ' Exit-Button (Feld closeButton) verbreitern
        Dim closeButton As Button = GetCloseButton()
        If closeButton IsNot Nothing Then
            ' CInt rounds half to even, so a width of 75 becomes 112 (from 112.5).
            closeButton.Size = New Size(CInt(closeButton.Size.Width * 1.5), closeButton.Size.Height)
        End If


        ' ToolStrip (Feld toolStrip) auf 28 Pixel Höhe setzen
        Dim toolStrip As ToolStrip = GetToolStrip()

        If Not toolStrip Is Nothing Then
            toolStrip.Size = New Size(toolStrip.Width, 28)

            ' Controls verschieben
            For Each item As ToolStripItem In toolStrip.Items
                item.Alignment = ToolStripItemAlignment.Left
                ' The exact type comparison hides only plain ToolStripLabel items, not subclasses
                ' of it.
                If item.GetType() Is GetType(ToolStripLabel) Then
                    item.Visible = False
                End If
            Next
            ' Hosted controls such as the page counter are in toolStrip.Controls, not in Items, so
            ' they are searched here.
            For Each c As Control In toolStrip.Controls
                ' Seitenzähler verschieben
                If c.GetType() Is GetType(NumericUpDown) Then
                    c.Anchor = AnchorStyles.Left
                    Dim closeButtonn As ToolStripButton = GetCloseToolStripButton()
                    If closeButtonn IsNot Nothing Then
                        ' Puts the counter 5 pixels right of the button held in printToolButton;
                        ' for example, X 100 and width 23 give Left 128.
                        c.Left = closeButtonn.Bounds.X + closeButtonn.Width + 5
                    Else
                        ' A fixed fallback position, used when that button cannot be read.
                        c.Left = 400
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Wheel up (positive Delta) moves forward one page and wheel down moves back, swapped when
    ''' ScrollrichtungInvertieren is set. Stepping back is skipped at page 0, so StartPage never
    ''' goes below zero. For example, non-inverted with StartPage 0 and Delta -120 gives an
    ''' increment of 0. A Delta of 0 leaves the page unchanged.
    ''' </summary>
    Private Sub PrintPreviewDialog_MouseWheel(p_sender As Object, p_e As MouseEventArgs) Handles Me.MouseWheel
        Dim increment As Integer = 0
        If ScrollrichtungInvertieren Then
            If p_e.Delta > 0 Then
                If PrintPreviewControl.StartPage > 0 Then
                    increment = -1
                End If
            End If
            If p_e.Delta < 0 Then
                increment = 1
            End If
        Else
            If p_e.Delta < 0 Then
                If PrintPreviewControl.StartPage > 0 Then
                    increment = -1
                End If
            End If
            If p_e.Delta > 0 Then
                increment = 1
            End If
        End If
        Dim previewControl As PrintPreviewControl = PrintPreviewControl
        previewControl.StartPage = previewControl.StartPage + increment
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Hack weil WindowsForm für mich nicht wirklich gut strukturiert ist...
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'HACK EXIT_BUTTON
    Private Function GetCloseButton() As Button

        ' Reads the base class's private closeButton field; a missing field or a value that is not
        ' a Button gives Nothing instead of an exception.
        Try
            Dim fieldInfo As Reflection.FieldInfo = GetType(System.Windows.Forms.PrintPreviewDialog).GetField("closeButton", _
                                                                 Reflection.BindingFlags.Instance Or _
                                                                 Reflection.BindingFlags.Public Or _
                                                                 Reflection.BindingFlags.NonPublic)

            If fieldInfo Is Nothing Then
                Return Nothing
            End If

            Return DirectCast(fieldInfo.GetValue(Me), Button)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    'Hack SeitenZähler
    Public Function GetPageCounter() As NumericUpDown

        ' Uses the same reflection pattern for the private pageCounter field; because the method
        ' is public, outside callers can reach the counter and must handle Nothing.
        Try
            Dim fieldInfo As Reflection.FieldInfo = GetType(System.Windows.Forms.PrintPreviewDialog).GetField("pageCounter", _
                                                                 Reflection.BindingFlags.Instance Or _
                                                                 Reflection.BindingFlags.Public Or _
                                                                 Reflection.BindingFlags.NonPublic)

            If fieldInfo Is Nothing Then
                Return Nothing
            End If

            Return DirectCast(fieldInfo.GetValue(Me), NumericUpDown)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function GetCloseToolStripButton() As ToolStripButton

        Try
            ' Reads the private printToolButton field, whose bounds initGUI uses to place the page
            ' counter.
            Dim fieldInfo As Reflection.FieldInfo = GetType(System.Windows.Forms.PrintPreviewDialog).GetField("printToolButton", _
                                                                 Reflection.BindingFlags.Instance Or _
                                                                 Reflection.BindingFlags.Public Or _
                                                                 Reflection.BindingFlags.NonPublic)

            If fieldInfo Is Nothing Then
                Return Nothing
            End If

            Return DirectCast(fieldInfo.GetValue(Me), ToolStripButton)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    'HACK EXIT_BUTTON
    Private Function GetCloseButtonOnToolStrip() As ToolStripButton

        Try
            ' Looks the item up by name through the Controls and Items collections instead of
            ' reflection; a missing toolStrip control makes the member access fail, and the Catch
            ' returns Nothing.
            Return DirectCast(DirectCast(Me.Controls("toolStrip"), ToolStrip).Items("printToolButton"), ToolStripButton)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    'Hack ToolStrip
    Private Function GetToolStrip() As ToolStrip

        Try
            ' Reads the private toolStrip field, which initGUI resizes and rearranges.
            Dim fieldInfo As Reflection.FieldInfo = GetType(System.Windows.Forms.PrintPreviewDialog).GetField("toolStrip", _
                                                                 Reflection.BindingFlags.Instance Or _
                                                                 Reflection.BindingFlags.Public Or _
                                                                 Reflection.BindingFlags.NonPublic)

            If fieldInfo Is Nothing Then
                Return Nothing
            End If

            Return DirectCast(fieldInfo.GetValue(Me), ToolStrip)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Property ShowCloseButtonOnToolStrip As Boolean
        Get
            ' The button is looked up again on every get and set. Without a found button it
            ' counts as hidden.
            Dim closeButton As ToolStripButton = GetCloseButtonOnToolStrip()
            Return closeButton IsNot Nothing AndAlso closeButton.Visible
        End Get
        Set(ByVal value As Boolean)
            ' Ohne gefundenen Button (z.B. andere Steuerelemente des Frameworks) bleibt alles wie es ist.
            Dim closeButton As ToolStripButton = GetCloseButtonOnToolStrip()
            If closeButton IsNot Nothing Then
                closeButton.Visible = value
            End If
        End Set
    End Property

End Class
End Namespace
