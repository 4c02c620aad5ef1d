' Stand-in for Steema TeeChart's print preview (Steema.TeeChart.Editors.PrintPreview): a form that
' previews and prints the page laid out by the chart's Printer.
Imports System.Drawing.Printing

Namespace Steema.TeeChart.Editors
    Public Class PrintPreview
        Inherits Form

        Public Sub New(c As Chart, p As Printer)
            Text = "Print Preview"
            Size = New Size(1000, 750)
            Dim doc As New PrintDocument
            doc.DefaultPageSettings.Landscape = p.Landscape
            AddHandler doc.PrintPage, Sub(s, e) p.PrintPage(c, e)
            Dim view As New PrintPreviewControl With {.Dock = DockStyle.Fill, .Document = doc}
            Dim bar As New System.Windows.Forms.Panel With {.Name = "panel1", .Dock = DockStyle.Top, .Height = 32}
            Dim side As New System.Windows.Forms.Panel With {.Name = "panel2", .Dock = DockStyle.Right, .Width = 230}
            Dim tabs As New TabControl With {.Name = "tabControl1", .Dock = DockStyle.Fill}
            Dim page1 As New TabPage("Page") With {.Name = "tabPage1"}, page2 As New TabPage("Format") With {.Name = "tabPage2"}
            Dim margins As New GroupBox With {.Name = "groupMargins", .Text = "Margin (1/100 in)", .Location = New Point(8, 8), .Size = New Size(200, 50)}
            Dim margin As New NumericUpDown With {.Maximum = 300, .Value = 100, .Location = New Point(10, 20)}
            Dim zoom As New TrackBar With {.Name = "trackBar1", .Minimum = 10, .Maximum = 400, .Value = 100, .TickFrequency = 50, .Location = New Point(8, 160), .Width = 200}
            Dim back As New CheckBox With {.Name = "cbPrintBackground", .Text = "Print background", .Checked = True, .AutoSize = True, .Location = New Point(8, 8)}
            Dim print As New Button With {.Text = "Print", .Location = New Point(8, 4)}, close As New Button With {.Text = "Close", .Location = New Point(90, 4)}
            AddHandler margin.ValueChanged, Sub()
                                                doc.DefaultPageSettings.Margins = New Margins(margin.Value, margin.Value, margin.Value, margin.Value)
                                                view.InvalidatePreview()
                                            End Sub
            AddHandler zoom.ValueChanged, Sub() view.Zoom = zoom.Value / 100
            AddHandler back.CheckedChanged, Sub()
                                                p.PrintBackground = back.Checked
                                                view.InvalidatePreview()
                                            End Sub
            AddHandler print.Click, Sub() doc.Print()
            AddHandler close.Click, Sub() Me.Close()
            margins.Controls.Add(margin)
            page1.Controls.AddRange({margins, zoom})
            page2.Controls.Add(back)
            tabs.TabPages.AddRange({page1, page2})
            side.Controls.Add(tabs)
            bar.Controls.AddRange({print, close})
            ' The toolbar is the third control: callers add their own buttons to Controls(2).
            Controls.AddRange({view, side, bar})
        End Sub
    End Class
End Namespace
