Imports System.Drawing.Printing

Partial Class MyPrintPreviewDialogWithPrinterSelect
    Inherits System.Windows.Forms.PrintPreviewDialog

    Private WithEvents dlgPrint As New PrintDialog()
    Private WithEvents tb As ToolStrip
    Private WithEvents btPrint As New ToolStripButton()
    Private WithEvents btPrinter As New ToolStripButton()
    Private WithEvents ssStatusStrip As New StatusStrip()
    Private WithEvents btPage As New ToolStripButton()
    Private sslStatus As New ToolStripStatusLabel()

End Class
