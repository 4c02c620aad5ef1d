' Stand-in for the ShineIt gauge library (GaugeProject.OutputGauge), an outside gauge renderer that
' is not rebuilt. ReloadData draws one plain dial: the current toolface (green) and target
' toolface (red) needles, with depth, inclination, azimuth, differential pressure and flow as text.
' The picture is returned and saved to the image file named in ActivateShineIt.
Imports System.Drawing.Drawing2D

Namespace GaugeProject

    Public Class OutputGauge
        ''' <summary>Radius of the gauge picture in pixels; the picture is twice this wide.</summary>
        Public Property GaugeRadius As Integer = 256
        Private imagePath As String = ""

        Public Sub ActivateShineIt(ByVal TimeIndex() As Integer, ByVal GaugeImagePath As String, ByVal TemplateFolder As String, ByVal TemplateName As String, ByVal ConnectString As String, ByVal JobID As String, ByVal UseLiveData As Boolean)
            imagePath = GaugeImagePath
        End Sub

        Public Sub ShowGaugeEditor()
            Using f As New Form With {.Text = "Gauge settings", .Size = New Size(320, 200)}
                f.Controls.Add(New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = Me})
                f.ShowDialog()
            End Using
        End Sub

        Public Function ReloadData(ByVal Data As IList, ByVal IsReplay As Boolean, ByVal MD As Double, ByVal Inc As Double, ByVal Azm As Double, ByVal TVD As Double,
                                   ByVal DiffPressure As Double, ByVal DrillMode As Integer, ByVal TargetTF As Double, ByVal CurrentTF As Double,
                                   ByVal MagneticTF As Boolean, ByVal FlowRate As Double) As Image
            Dim r As Integer = GaugeRadius, bmp As New Bitmap(2 * r, 2 * r)
            Using g As Graphics = Graphics.FromImage(bmp), f As New Font("Arial", r / 12.0F, FontStyle.Bold)
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.FillEllipse(Brushes.Black, 0, 0, 2 * r - 1, 2 * r - 1)
                g.DrawEllipse(New Pen(Color.Silver, r / 40.0F), r / 80.0F, r / 80.0F, 2 * r - r / 40.0F, 2 * r - r / 40.0F)
                For a As Integer = 0 To 330 Step 30
                    Dim s As Double = Math.Sin(a * Math.PI / 180), c As Double = -Math.Cos(a * Math.PI / 180)
                    g.DrawLine(Pens.Silver, CSng(r + 0.85 * r * s), CSng(r + 0.85 * r * c), CSng(r + 0.95 * r * s), CSng(r + 0.95 * r * c))
                Next
                Needle(g, r, TargetTF, Color.Red)
                Needle(g, r, CurrentTF, Color.LimeGreen)
                Dim lines As String = If(DrillMode = 1, "SLIDE", "ROTATE") & "  " & If(MagneticTF, "MTF", "GTF") & " " & Value(CurrentTF) & vbCrLf &
                    "MD " & Value(MD) & vbCrLf & "Inc " & Value(Inc) & "  Azm " & Value(Azm) & vbCrLf & "TVD " & Value(TVD) & vbCrLf &
                    "Diff P " & Value(DiffPressure) & "  Flow " & Value(FlowRate)
                Using sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                    g.DrawString(lines, f, Brushes.White, New RectangleF(0, r / 2.0F, 2 * r, r), sf)
                End Using
            End Using
            If imagePath <> "" Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(imagePath))
                bmp.Save(imagePath, Imaging.ImageFormat.Png)
            End If
            Return bmp
        End Function

        ' Values at or below -999 are the time log's missing-value marks.
        Private Shared Function Value(ByVal v As Double) As String
            Return If(v <= -999, "---", v.ToString("0.0"))
        End Function

        Private Shared Sub Needle(ByVal g As Graphics, ByVal r As Integer, ByVal tf As Double, ByVal c As Color)
            If tf <= -999 Then Return
            Using p As New Pen(c, r / 25.0F) With {.EndCap = LineCap.ArrowAnchor}
                g.DrawLine(p, r, r, CSng(r + 0.8 * r * Math.Sin(tf * Math.PI / 180)), CSng(r - 0.8 * r * Math.Cos(tf * Math.PI / 180)))
            End Using
        End Sub
    End Class

End Namespace
