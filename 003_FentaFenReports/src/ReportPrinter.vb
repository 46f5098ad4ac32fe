Imports System.Drawing.Printing

''' <summary>
''' Prints a label: the definition is turned into a page (Report.Load), its data-bound content is
''' filled from the first row of values, and the page goes to the printer or into a preview window.
''' </summary>
Public Class ReportPrinter

    ''' <summary>
    ''' The controller each print goes through; Nothing keeps the document's own, which sends the
    ''' pages to the printer.
    ''' </summary>
    Public PrintController As PrintController

    ''' <summary>
    ''' preview shows the label in a print preview window instead of printing it. printerName picks
    ''' the printer (empty keeps the default one), showPrintDialog asks the user first, and
    ''' performAdditionalBarcodeProcessing turns the printed page into pure black and white.
    ''' A definition that is not XML throws from Report.Load.
    ''' </summary>
    Public Sub PrintReport(ByVal reportDefinition As String, ByVal values As DataTable, ByVal preview As Boolean, ByVal copies As Integer, ByVal printerName As String, ByVal showPrintDialog As Boolean, ByVal performAdditionalBarcodeProcessing As Boolean, ByVal printOriginAtMargins As Boolean)
        Dim dwg As DrawablePicture = Report.Load(reportDefinition, Nothing, performAdditionalBarcodeProcessing)
        If values IsNot Nothing AndAlso values.Rows.Count > 0 Then dwg.ReportData = values.Rows(0)

        Using document As New PrintDocument
            document.DocumentName = "Label"
            If Not String.IsNullOrEmpty(printerName) Then document.PrinterSettings.PrinterName = printerName
            document.PrinterSettings.Copies = CShort(copies)
            document.OriginAtMargins = printOriginAtMargins
            ReportBase.SetPrinterSettings(document.PrinterSettings, document.DefaultPageSettings, dwg, preview)
            AddHandler document.PrintPage, Sub(sender As Object, e As PrintPageEventArgs) ReportBase.OnPrintPage(sender, e, dwg, performAdditionalBarcodeProcessing)

            If preview Then
                Using dialog As New PrintPreviewDialog
                    dialog.Document = document
                    dialog.ShowDialog()
                End Using
            Else
                If showPrintDialog Then
                    Using dialog As New PrintDialog
                        dialog.Document = document
                        If dialog.ShowDialog() <> DialogResult.OK Then Return
                    End Using
                End If
                If PrintController IsNot Nothing Then document.PrintController = PrintController
                document.Print()
            End If
        End Using
    End Sub

End Class
