' Drives the hole-depth readouts on the 3D form. From the current navigation hole depth it
' refreshes the DD and driller panels, loads the next set point once the distance to it drops
' under 0.01, and shows how far the bit is from the next suggested survey. It also parses
' fixed-layout timestamp strings with an optional trailing offset into UTC, and builds a table of
' limits keyed by TS's property names. The depth display reads module state (curNavHoleDepth,
' indexWorkCurve, CurXSurveys, PreviousDistToNext), so that state must be set before the call.
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports PrineLia_Blade
Imports System.Media
Imports GemBox.Spreadsheet
Imports Xceed.Grid

Partial Module LT_Viewer

    Public Sub UpdateCurNAVHoleDepth()
        Try
            ' Nothing is refreshed while the depth is zero or negative, so the panels keep their
            ' last values.
            If curNavHoleDepth > 0 Then
                If UpdateDDInterface = True Then
                    frm3D.txtHoleDepthDD.Text = Format(curNavHoleDepth, "0.00")
                    ' -9999.95 marks an end MD that could not be read. That value, a zero end MD
                    ' and a -99999.99 result from UpdateDistToNext each block the set-point
                    ' advance.
                    Dim CurEndMD As Double = -9999.95
                    If IsNumeric(frm3D.txtEndMDCur.Text) Then CurEndMD = CDbl(frm3D.txtEndMDCur.Text)
                    Dim DistanceToNext As Double = UpdateDistToNext(frm3D.txtEndMDCur, frm3D.txtDistToNextDD)
                    ' PreviousDistToNext changes only when an advance happens, so a repeat of the
                    ' same distance value cannot load the next set point a second time.
                    If DistanceToNext <> PreviousDistToNext Then
                        If CurEndMD <> -9999.95 AndAlso CurEndMD <> 0 AndAlso DistanceToNext <> -99999.99 Then
                            If DistanceToNext < 0.01 Then
                                frm3D.LoadNextSPToCurrent_DD(curNavHoleDepth)
                                PreviousDistToNext = DistanceToNext
                            End If
                        End If
                    End If
                End If
                If UpdateDrillerInterface = True Then
                    frm3D.txtHoleDepthDriller.Text = Format(curNavHoleDepth, "0.00")
                    'We set the distance to next setpoint
                    Dim DistanceToNext As Double = UpdateDistToNext(frm3D.DCurEndMD, frm3D.txtDistToNextDriller)
                    ' The driller panel has no previous-distance guard, so a distance under 0.01
                    ' other than -99999.99 loads the next set point on every call.
                    Select Case DistanceToNext
                        Case Is <> -99999.99
                            If DistanceToNext < 0.01 Then
                                frm3D.LoadNextSPtoCurrent_Driller()
                            End If
                    End Select
                End If

                Dim NeedToSuggestSurvey As Boolean = False
                If indexWorkCurve <> -1 Then
                    If CurXSurveys.IsContain(indexWorkCurve) Then
                        ' A survey suggestion needs at least two surveys on the working curve.
                        If CurXSurveys(CStr(indexWorkCurve)).XSurvey.Count > 1 Then
                            NeedToSuggestSurvey = True
                        End If
                    End If
                End If
                If NeedToSuggestSurvey = True Then
                    'We calculate the survey distance here
                    Dim CountOfSurveys As Integer = CurXSurveys(CStr(indexWorkCurve)).XSurvey.Count
                    ' With exactly two surveys the configured interval is used. From three surveys
                    ' on, the gap between the last two survey MDs is used instead.
                    Dim LastSurveySpacing As Double = CurveInterval_Survey 'We set default value we will check
                    If CurXSurveys(CStr(indexWorkCurve)).XSurvey.Count >= 3 Then
                        LastSurveySpacing = CurXSurveys(CStr(indexWorkCurve)).XSurvey(CurXSurveys(CStr(indexWorkCurve)).XSurvey.Count - 1).MD - CurXSurveys(CStr(indexWorkCurve)).XSurvey(CurXSurveys(CStr(indexWorkCurve)).XSurvey.Count - 2).MD
                    End If
                    'And survey should be set LastSurveySpacing ahead

                    Dim NextSurveyDistance As Double
                    ' Example: a last survey at 1000 and the one before at 970 give a spacing of
                    ' 30. With BittoSurvey 15 and DistOffBotForSurvey 2, the next survey is due at
                    ' 1047, so at hole depth 1030 both panels show 17.00.
                    NextSurveyDistance = CurXSurveys(CStr(indexWorkCurve)).XSurvey(CurXSurveys(CStr(indexWorkCurve)).XSurvey.Count - 1).MD + LastSurveySpacing + frmmodDD.DDEnvelope.BittoSurvey + DistOffBotForSurvey
                    Dim DistanceToSurvey As Double = NextSurveyDistance - curNavHoleDepth
                    If UpdateDDInterface = True Then
                        frm3D.txtSuggestSurveyDD.Text = Format(DistanceToSurvey, "0.00")
                        frm3D.ChangeBackColor(frm3D.txtSuggestSurveyDD, DistanceToSurvey_Orange)
                    End If

                    If UpdateDrillerInterface = True Then
                        frm3D.txtSuggestSurveyDriller.Text = Format(DistanceToSurvey, "0.00")
                        frm3D.ChangeBackColor(frm3D.txtSuggestSurveyDriller, DistanceToSurvey_Orange)
                    End If
                End If
            End If
        Catch ex As Exception
            ' A failure here is logged and not passed to the caller.
            LogException(ex, "", "")
            If DebugMode Then MessageBox.Show(ex.Message + vbNewLine + ex.StackTrace, "Get current Hole Depth for Set Point")
        End Try
    End Sub

    Public Function IsStrDate(strUtcTime As String) As Boolean
        Dim pos = InStr(strUtcTime, "-")
        ' InStr is 1-based and returns 0 when there is no dash, so this rejects strings that have
        ' no dash or start with one.
        If (pos < 2) Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function GetUtcTime(strUtcTime As String) As DateTime
        Dim strTime As String = ""
        If Not IsStrDate(strUtcTime) Then Return DefaultDate
        Try
            ' The fixed positions assume a yyyy-MM-ddTHH:mm:ss layout. A shorter or non-numeric
            ' string throws, which is logged and returns DefaultDate.
            Dim year = CInt(strUtcTime.Substring(0, 4))
            Dim month = CInt(strUtcTime.Substring(5, 2))
            Dim day = CInt(strUtcTime.Substring(8, 2))
            Dim hour = CInt(strUtcTime.Substring(11, 2))
            Dim minute = CInt(strUtcTime.Substring(14, 2))
            Dim second = CInt(strUtcTime.Substring(17, 2))
            Dim strZone As String = ""
            ' A Z anywhere in the string means no offset, so the parsed time is kept as UTC as it
            ' stands.
            If strUtcTime.Contains("Z") Then
            Else
                ' Takes the sign and hours of a trailing offset, so "+05:30" gives "+05"; the
                ' minutes are applied separately below.
                strZone = (strUtcTime.Substring(strUtcTime.Length - 6, 3))
            End If
            strTime = strZone
            ' The local wall time is stamped as UTC and then shifted by the negated offset to
            ' reach true UTC.
            Dim dtTime = New DateTime(year, month, day, hour, minute, second, DateTimeKind.Utc)
            If Not strZone = "" Then
                ' For a plain yyyy-MM-ddTHH:mm:ss string the three characters taken are ":mm",
                ' which is not numeric, so no shift is made.
                If IsNumeric(strZone) Then
                    ' Example: 10:00 with +05:30 subtracts 5 hours and then 30 minutes, giving
                    ' 04:30. With -03:30 it adds 3 hours and then 30 minutes.
                    dtTime = dtTime.AddHours(-CDbl(strZone))
                    If strUtcTime.Substring(strUtcTime.Length - 3, 1) = ":" AndAlso (strZone.StartsWith("+") OrElse strZone.StartsWith("-")) AndAlso IsNumeric(strUtcTime.Substring(strUtcTime.Length - 2, 2)) Then
                        dtTime = dtTime.AddMinutes(If(strZone.StartsWith("-"), 1, -1) * CDbl(strUtcTime.Substring(strUtcTime.Length - 2, 2)))
                    End If
                End If
            End If
            Return dtTime
        Catch ex As Exception
            LogException(ex, "", "")
        End Try
        Return DefaultDate
    End Function

    ''' <summary>
    ''' Rebuilds DictofLimits from scratch with one fresh DataLimits for each public instance or
    ''' static property name on TS's runtime type, discarding any limits held before.
    ''' </summary>
    Public Sub InitDataLimits()
        DictofLimits = New Dictionary(Of String, DataLimits)
        DictofLimits.Clear()
        Dim type As Type = TS.GetType
        Dim arrProp() As System.Reflection.PropertyInfo = type.GetProperties(BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public)
        For Each p In arrProp
            Dim data = New DataLimits
            DictofLimits.Add(p.Name, data)
        Next
    End Sub

End Module
