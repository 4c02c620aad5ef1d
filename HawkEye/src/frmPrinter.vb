' Shows and changes the printer and page settings of the quick plot's print document, refreshing a
' one-label summary after each dialog.
Imports System.Drawing.Printing

''' <summary>Chooses the printer and page of the quick plot's print document (QP_frmPlot.PD).</summary>
Public Class frmPrinter

    ''' <summary>
    ''' Looked up on each use from the default QP_frmPlot instance, so both dialogs edit that form's
    ''' own document.
    ''' </summary>
    Private ReadOnly Property PD As PrintDocument
        Get
            Return My.Forms.QP_frmPlot.PD
        End Get
    End Property

    Private Sub ShowPrinter()
        Try
            ' Reading the settings throws InvalidPrinterException when no valid printer is set;
            ' the label then shows the exception's message instead.
            lblPrinter.Text = PD.PrinterSettings.PrinterName & vbCrLf & IIf(PD.DefaultPageSettings.Landscape, "Landscape", "Portrait") & ", " & PD.DefaultPageSettings.PaperSize.PaperName
        Catch ex As InvalidPrinterException
            lblPrinter.Text = ex.Message
        End Try
    End Sub

    Private Sub frmPrinter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ShowPrinter()
    End Sub

    Private Sub btnPrinter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrinter.Click
        ' The dialog result is not checked; the summary is refreshed whatever the user chose.
        Using dlg As New PrintDialog With {.Document = PD}
            dlg.ShowDialog(Me)
        End Using
        ShowPrinter()
    End Sub

    Private Sub btnPageSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPageSetup.Click
        Using dlg As New PageSetupDialog With {.Document = PD}
            dlg.ShowDialog(Me)
        End Using
        ShowPrinter()
    End Sub

End Class
