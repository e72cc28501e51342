' Extends the standard print preview dialog with a toolbar button that opens a printer dialog,
' plus a status strip naming the current printer. The constructor builds these extra controls, and
' Load sizes the window to 90% of the primary screen and centres it. The button applies the chosen
' printer to Document and redraws the preview.
Imports System.Drawing.Printing

Partial Public Class MyPrintPreviewDialogWithPrinterSelect
    Inherits PrintPreviewDialog
    Public Sub New()
        Me.InitToolbar()
    End Sub

    Private Sub PrintPreviewDialog1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' redefine the size of the program window
        Me.Width = Screen.PrimaryScreen.Bounds.Width * 0.9
        Me.Height = Screen.PrimaryScreen.Bounds.Height * 0.9
        ' centre form
        Me.PrintPreviewControl.AutoZoom = True
        Me.CenterToScreen()
    End Sub

    Private Sub InitToolbar()

        Me.dlgPrint.ShowNetwork = True
        ' A Document is created if none is set, so reading PrinterSettings further down does not
        ' meet Nothing.
        If Me.Document Is Nothing Then Me.Document = New PrintDocument()
        ' Mono's preview has a ToolBar and no "toolStrip1"; the printer button then gets a strip
        ' of its own.
        Me.tb = DirectCast(Me.Controls("toolStrip1"), ToolStrip)
        If Me.tb Is Nothing Then Me.tb = New ToolStrip() : Me.Controls.Add(Me.tb)
        Me.btPrint = DirectCast(Me.tb.Items("printToolStripButton"), ToolStripButton)
        Dim spacer As New ToolStripSeparator()
        Me.tb.Items.Add(spacer)

        Me.btPrinter.Name = "Set Printer"
        Me.btPrinter.Text = "Set Printer"
        Me.btPrinter.DisplayStyle = ToolStripItemDisplayStyle.Text
        Me.tb.Items.Add(Me.btPrinter)

        ' Fetches the item by the Name set above, so this returns the same button that was just
        ' added.
        Me.btPrinter = DirectCast(Me.tb.Items("Set Printer"), ToolStripButton)
        Me.sslStatus.Text = Me.Document.PrinterSettings.PrinterName
        Me.ssStatusStrip.Items.Add(Me.sslStatus)
        Me.Controls.Add(Me.ssStatusStrip)


    End Sub

    Private Sub btPrinter_click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btPrinter.Click
        If Me.dlgPrint.ShowDialog() = DialogResult.OK AndAlso Me.Document IsNot Nothing Then
            Me.Document.PrinterSettings = Me.dlgPrint.PrinterSettings
            ' Landscape is forced after every printer change, overriding whatever orientation the
            ' dialog's settings carried.
            Me.Document.DefaultPageSettings.Landscape = True
            Me.sslStatus.Text = Me.Document.PrinterSettings.PrinterName
            Me.PrintPreviewControl.InvalidatePreview()
        End If
    End Sub


End Class ' MyPrintPreviewDialogWithPrinterSelect
