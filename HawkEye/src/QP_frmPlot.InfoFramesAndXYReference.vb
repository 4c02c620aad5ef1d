' Builds rich-text panels of geodetic and magnetic data for the plot form, draws rotated axis
' captions on the border picture boxes for screen or printer, and places the XY plot's reference
' point. ShowFrame asks GetRTFContent for the text and passes it to SetRTBInformation with a frame
' index. The magnetics text reads latitude, longitude and convergence from the shared Geo object,
' which the geodetic case refreshes from the project origin. SetXYReference keeps the XY offset
' both in pixels and as a fraction of the plot size, so it can be rebuilt when the plot is
' resized.
Imports Geo_Hawk

Partial Public Class QP_frmPlot
	Inherits System.Windows.Forms.Form

#Region "PRINCIPLE PARTS"

	''' <summary>
	''' Returns a complete RTF string for "GEODETIC", "MAGNETICS" or "CUSTOMTEXT"; any other name
	''' gives an empty string, and any exception is logged and also gives an empty string.
	''' </summary>
	Public Function GetRTFContent(ByVal strName As String) As String
		Try
			Dim strRTFtext As String = ""
			' Every case ends its text with a closing brace, so this prefix must open the RTF
			' group; the GetRTFColor results are used as \cf colour indices.
			Dim strRTFContent As String = RTFer.RTFCOLORSTRING

			Dim strColorCheck As String = RTFer.GetRTFColor(Color.Blue)
			Dim strColorData As String = RTFer.GetRTFColor(Color.LightSteelBlue)
			Dim strColorValue As String = RTFer.GetRTFColor(Color.Red)
			Dim strColorValueBad As String = RTFer.GetRTFColor(Color.White)
			Dim strColorTitle As String = RTFer.GetRTFColor(Color.LightSlateGray)

			Dim fons As New Font("Arial", 14)
			Dim fonts As New Font("Arial", 12)
			Select Case strName
				Case "GEODETIC"
					With Geo
						' Geo's grid coordinates are overwritten with the project origin before
						' the calculation, so every value below describes the origin, not the
						' current survey point.
						.Grid_Easting_X = CurProject.OriginEasting
						.Grid_Northing_Y = CurProject.OriginNorthing

						.DoGeodeticCalculations(False)

						' Labels are bold in colour 1 and values plain in the check colour;
						' decimal degrees use eight places (12.3456789 gives "12.34567890") and
						' grid values two.
						strRTFtext = strRTFContent &
						"\viewkind4\uc1\pard\ltrpar\qc" &
						"\highlight" & strColorData & "\cf1\lang1024\b\f0\fs24 ------ GEODETIC INFORMATION ------ " & "\highlight0\par " &
						"\pard\ltrpar\fs18 " &
						" Latitude: \b0\cf" & strColorCheck & " " & .DecimaltoDMS(.Input_DecLatitude, True) & "\par " &
						"\cf1\b  Dec. Latitude: \b0\cf" & strColorCheck & " " & Format(.Input_DecLatitude, "0.00000000") & "\par " &
						"\cf1\b  Longitude: \b0\cf" & strColorCheck & " " & .DecimaltoDMS(.Input_DecLongitude, False) & "\par " &
						"\cf1\b  Dec. Longitude: \b0\cf" & strColorCheck & " " & Format(.Input_DecLongitude, "0.00000000") & "\par " &
						"\cf1\b  Geodetic Group: \b0\cf" & strColorCheck & " " & .Proj_Group & "\par " &
						"\cf1\b  Geodetic Zone: \cf" & strColorCheck & "\b0 " & .Proj_System & "\par " &
						"\cf1\b  Geodetic Datum: \cf" & strColorCheck & "\b0 " & .DatumID & "\par " &
						"\cf1\b  Easting: \b0\cf" & strColorCheck & "\b0 " & Format(.Grid_Easting_X, "0.00") & "\par " &
						"\cf1\b  Northing: \b0\cf" & strColorCheck & "\b0 " & Format(.Grid_Northing_Y, "0.00") & "\par " &
						"\cf1\b  Convergence: \b0\cf" & strColorCheck & "\b0 " & Format(.Convergence, "0.00") & " " &
						"\cf0\par } "
					End With

				Case "MAGNETICS"
					Dim GEOMAG As clsGeoMag = Nothing
					Dim dtSurvey As Date = Date.MinValue
					Dim SlotRow As DataRow = Nothing
					' An index of -1 means no curve is selected, so today's date is used and no
					' slot row is looked up.
					If indexCurrentCurve <> -1 Then
						dtSurvey = CurXSurveys(indexCurrentCurve).MagDate
						SlotRow = frm3D.DataSet_Target.Slots.FindBySLOT_ID(CurXSurveys(indexCurrentCurve).SlotID)
					Else
						dtSurvey = Today
					End If
					Dim UseModelOverride As Boolean = False
					Dim OverrideValues() As Double = Nothing
					' The override flag and values are read for the slot before CalculateMagnetics
					' and written back by SaveDataForMagnetic after it.
					GetDataForMagnetic(UseModelOverride, OverrideValues, SlotRow)

					' Convergence is held in degrees but passed in radians, e.g. 1.5 * PI / 180 =
					' 0.02618. If GEOMAG is still Nothing afterwards, the formatting below throws
					' and the catch returns an empty string.
					Geo.CalculateMagnetics(Geo, dtSurvey, strMagFile,
										   Geo.Input_DecLatitude, Geo.Input_DecLongitude, Geo.Convergence * Math.PI / 180,
										   , , , GEOMAG, UseModelOverride, OverrideValues)

					SaveDataForMagnetic(SlotRow, UseModelOverride, OverrideValues)
					' RTF treats a backslash as a control character, so each one in the model path
					' becomes the hex escape \'5c and shows literally.
					Dim strMagModel As String = Replace(strMagFile, "\", "\'5c")
					With Geo
						' Total correction is declination minus convergence, e.g. 10.25 - 1.50 =
						' 8.75. The "#" format rounds field values to whole numbers and prints
						' nothing for zero.
						strRTFtext = strRTFContent &
						"\viewkind4\uc1\pard\ltrpar\qc" &
						"\highlight" & strColorData & "\cf1\b\sa3\sb3\f0\fs24 ---MAGNETICS INFORMATION---" & "\highlight0\par " &
						"\pard\ltrpar\fs18 " &
						" Magnetic Model: \b0\cf" & strColorCheck & " " & strMagModel & IIf(UseModelOverride, " (Manual Input)", "") & "\par " &
						"\cf1\b  Date for Magnetics: \b0\cf" & strColorCheck & " " & Format(dtSurvey, "MM/dd/yyyy") & "\par " &
						"\cf1\b  Latitude: \b0\cf" & strColorCheck & " " & .DecimaltoDMS(.Input_DecLatitude, True) & "\par " &
						"\cf1\b  Longitude: \b0\cf" & strColorCheck & " " & .DecimaltoDMS(.Input_DecLongitude, False) & "\par " &
						"\cf1\b  Magnetic Declination: \b0\cf" & strColorCheck & " " & Format(GEOMAG.magDeclination, "0.00") & "\par " &
						"\cf1\b  Total Correction(Mag to Grid): \cf" & strColorCheck & "\b0 " & Format(GEOMAG.magDeclination - .Convergence, "0.00") & "\par " &
						"\cf1\b  Field Strength (nt): \cf" & strColorCheck & "\b0 " & Format(GEOMAG.magFieldStrength, "#") & "\par " &
						"\cf1\b  B-X Component (nt): \b0\cf" & strColorCheck & "\b0 " & Format(GEOMAG.magBX, "#") & "\par " &
						"\cf1\b  B-Y Component (nt): \b0\cf" & strColorCheck & "\b0 " & Format(GEOMAG.magBY, "#") & "\par " &
						"\cf1\b  B-Z Component (nt): \b0\cf" & strColorCheck & "\b0 " & Format(GEOMAG.magBZ, "#") & "\par " &
						"\cf1\b  B-Horz Component (nt): \b0\cf" & strColorCheck & "\b0 " & Format(GEOMAG.magHorz, "#") & "\par " &
						"\cf1\b  Dip Angle (Deg): \b0\cf" & strColorCheck & "\b0 " & Format(GEOMAG.MAGDIP, "0.00") & " " &
						"\cf0\par}"
					End With

				Case "CUSTOMTEXT"
					strRTFtext = QP_QuickPlotComponents.strDefaultCustomText

			End Select


			Return strRTFtext
		Catch ex As Exception
			LogException(ex, "", "")
			Return ""
		End Try
	End Function
	''' <summary>
	''' Only GEODETIC (frame 0) and MAGNETICS (frame 1) are displayed; for any other name the text
	''' is still built and then discarded.
	''' </summary>
	Public Sub ShowFrame(ByVal strName As String, SizeFrame As Size)
		Dim strtext As String = GetRTFContent(strName)

		Select Case strName
			Case "GEODETIC"
				SetRTBInformation(strtext, 0, MyGraphs.ShowGeodetics, SizeFrame)
			Case "MAGNETICS"
				SetRTBInformation(strtext, 1, MyGraphs.ShowMagnetics, SizeFrame)
		End Select
	End Sub

	Public Sub ShowFrameObject(ByVal Type As String)
		Select Case Type.ToUpper
			Case "chkTargets".ToUpper
				Exit Sub
			Case "chklocation".ToUpper
				Exit Sub
			Case "chkMagnetics".ToUpper
				Exit Sub
			Case chkGeoDetics.Name.ToUpper
		End Select

	End Sub

	''' <summary>
	''' The picture box is scaled by Screen_Printer_Ratio while drawing and scaled back at the end.
	''' Width is an Integer, so a fractional ratio may not round-trip: 101 * 1.5 = 151.5 rounds to
	''' 152, and 152 / 1.5 rounds back to 101. PlotShift is passed by value, so zeroing it for the
	''' screen stays local to this call.
	''' </summary>
	Public Sub FillBorder(ByVal Curpic As PictureBox, ByRef GR As Graphics, ByVal Vtext As String,
						  ByVal Htext As String, ByVal zoom As Single, ByVal Output As Outputto,
						  ByVal PlotShift As Point)

		If Output = Outputto.Screen Then
			PlotShift.X = 0
			PlotShift.Y = 0
			Screen_Printer_Ratio = 1

		ElseIf Output = Outputto.Printer Then
			Screen_Printer_Ratio = PrintRat
		End If

		With Curpic
			.Width *= Screen_Printer_Ratio
			.Height *= Screen_Printer_Ratio
		End With

		Dim f As Font = New Font(MyGraphs.Fontname, 14 * zoom * Screen_Printer_Ratio,
								 FontStyle.Bold)
		Dim bordersize As SizeF

		bordersize.Width = Curpic.Width
		bordersize.Height = Curpic.Height
		Dim Ycorrect As Single
		If Output = Outputto.Printer Then Ycorrect = CLng(1) Else Ycorrect = CLng(1)

		Dim vertTextsize As SizeF = GR.MeasureString(Vtext, f)
		Dim HortTextsize As SizeF = GR.MeasureString(Htext, f)

		' After a 270 degree rotation the text runs upward from the origin, so adding half the
		' text width centres it vertically between the header and footer.
		If Curpic.Name = VertBorder.Name Then
			GR.DrawString(Htext, f, MyGraphs.colors.Color_BorderForeground,
						  PlotShift.X + (bordersize.Width - HortTextsize.Width - Panel1.Width) / 2,
						  PlotShift.Y + bordersize.Height - vertTextsize.Height)

			GR.TranslateTransform(PlotShift.X,
								  PlotShift.Y + Ycorrect *
								  (bordersize.Height + vertTextsize.Width - HeaderPic.Height - FooterPic.Height) / 2)
			GR.RotateTransform(270)
			GR.DrawString(Vtext, f, MyGraphs.colors.Color_BorderForeground, 0, 0)

		ElseIf Curpic.Name = XYBorder.Name Then
			' The extra 40 moves the horizontal caption 20 pixels right of centre.
			GR.DrawString(Htext, f, MyGraphs.colors.Color_BorderForeground,
						  PlotShift.X + (40 + bordersize.Width - HortTextsize.Width) / 2,
						  PlotShift.Y + bordersize.Height - IIf(Output = Outputto.Printer, HortTextsize.Height, HortTextsize.Height))

			GR.TranslateTransform(PlotShift.X, PlotShift.Y + Ycorrect *
								  (bordersize.Height + 0.75 * HortTextsize.Width) / 2)
			GR.RotateTransform(270)
			GR.DrawString(Vtext, f, MyGraphs.colors.Color_BorderForeground, 0, 0)
		End If
		' Without the reset, later drawing on GR would stay translated and rotated.
		GR.ResetTransform()
		f.Dispose()

		With Curpic
			.Width /= Screen_Printer_Ratio
			.Height /= Screen_Printer_Ratio
		End With
	End Sub
#End Region

#Region "XY REFERENCE POINTS"

	''' <summary>
	''' Ignored while the form is starting; only a box becoming checked resets the reference point,
	''' and unchecking does nothing.
	''' </summary>
	Private Sub ul_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		If StartForm Then Exit Sub
		If sender.checked = True Then
			SetXYReference(sender, True)
			PassArraystoList()
		End If
	End Sub

	''' <summary>
	''' With RESET, the sender's name picks one of nine anchors: x at 1/10, 5/10 or 9/10 of the
	''' width; y at w from the top, half the height, or w from the bottom, where w is a tenth of the
	''' width. For a 500x300 plot, "LR" gives (450, 250), stored as the fraction (0.9, 0.833). An
	''' unmatched name keeps the previous offsets. Without RESET, the pixels are rebuilt from the
	''' stored fraction, using half the vertical section size when the plot has zero width.
	''' </summary>
	Public Sub SetXYReference(ByRef Sender As Object, ByVal RESET As Boolean)
		If RESET Then
			Dim w As Double = XYPLOTPic.Width / 10
			Dim h As Double = XYPLOTPic.Height / 2
			Select Case Sender.name.ToString.ToUpper
				Case "UL"
					XY_XOFF = w
					XY_Yoff = w
				Case "UC"
					XY_XOFF = w * 5
					XY_Yoff = w
				Case "UR"
					XY_XOFF = w * 9
					XY_Yoff = w
				Case "ML"
					XY_XOFF = w
					XY_Yoff = h
				Case "MC"
					XY_XOFF = w * 5
					XY_Yoff = h
				Case "MR"
					XY_XOFF = 9 * w
					XY_Yoff = h
				Case "LL"
					XY_XOFF = w
					XY_Yoff = XYPLOTPic.Height - w
				Case "LC"
					XY_XOFF = w * 5
					XY_Yoff = XYPLOTPic.Height - w
				Case "LR"
					XY_XOFF = w * 9
					XY_Yoff = XYPLOTPic.Height - w
			End Select
			MyGraphs.XYOFFPT = New System.Drawing.PointF(XY_XOFF / XYPLOTPic.Width, XY_Yoff / XYPLOTPic.Height)
		Else
			If XYPLOTPic.Width = 0 Then
				XYPLOTPic.Width = VertsecPic.Width / 2
				XYPLOTPic.Height = VertsecPic.Height / 2
			End If

			XY_XOFF = XYPLOTPic.Width * MyGraphs.XYOFFPT.X
			XY_Yoff = XYPLOTPic.Height * MyGraphs.XYOFFPT.Y
		End If
		MyGraphs.GXY_offpt = New Point(XY_XOFF, XY_Yoff)

		UpdateXYPlot()

	End Sub

#End Region

#Region "XY ZOOM/MEASURE/PAN"

	''' <summary>
	''' Any other sender name leaves Measuremode unchanged.
	''' </summary>
	Private Sub radZoom_CheckedChanged(sender As Object, e As EventArgs)
		If sender.name = "radMeasure" Then
			Measuremode = LeftButtonMode.Measuremode
		ElseIf sender.name = "radZoom" Then
			Measuremode = LeftButtonMode.Zoommode
		End If

	End Sub

	''' <summary>
	''' The button matching the sender's upper-cased name turns lime green and the other six turn
	''' blue, so the match ignores letter case.
	''' </summary>
	Public Sub SETBUTCOLOR(ByRef SENDER As Object)
		Dim str As String = SENDER.NAME.ToString.ToUpper

		Me.ButHH.BackColor = IIf(str <> "BUTHH", Color.Blue, Color.LimeGreen)
		Me.butHV.BackColor = IIf(str <> "BUTHV", Color.Blue, Color.LimeGreen)
		Me.butHVH.BackColor = IIf(str <> "BUTHVH", Color.Blue, Color.LimeGreen)

		Me.butPH.BackColor = IIf(str <> "BUTPH", Color.Blue, Color.LimeGreen)
		Me.butPV.BackColor = IIf(str <> "BUTPV", Color.Blue, Color.LimeGreen)
		Me.butPVH.BackColor = IIf(str <> "BUTPVH", Color.Blue, Color.LimeGreen)
		Me.ButTC.BackColor = IIf(str <> "BUTTC", Color.Blue, Color.LimeGreen)
	End Sub

#End Region

End Class
