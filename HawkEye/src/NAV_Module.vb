' Validates a motor yield or rotary steerable yield typed by the user, copies it between the 3D
' view and the DD projection form, stores and saves it, and then rebuilds the virtual survey
' projection. The rest of the module reads rows of the NavSurveysAnalysis table. Each query keys
' them by the job's pdtID (an empty string when it is Nothing) and an objID built as
' "<indexWorkCurve>_<timeloguid>", so every query sees only the current work curve of the current
' job. GetListDataFromNAVSurveysAnalysis picks the rows that overlap a depth window. For each row
' it calls ReadListFromNAVSurveyAnalysis to load that row's stored points, which come from a
' binary payload or else from JSON, and then stamps the row's survey values onto them. Missing
' numeric values are carried as -9999.95 throughout.
Imports Surveys
Imports System.Math
Imports Microsoft.Office.Interop
Imports System.Reflection
Imports OuelletConvexHull
Imports System.Data.SqlClient
Imports System.Deployment.Application
Imports System.Web.Services
Imports Newtonsoft.Json

Partial Module NAV_Module
    ''' <summary>
    ''' When True, the DD projection form is open alongside the 3D view. ChangeMotorYield then keeps
    ''' both yield text boxes in step and sends focus to both when input is rejected.
    ''' </summary>
    Public WorkingOnDDProjection As Boolean

    ''' <summary>
    ''' FormName tells which form's box holds the new value: "FORM3D" means frm3D, and any other
    ''' name means frmDDProjection when a DD projection is active. After syncing, all checks and
    ''' parsing read frm3D.txtMYInput.
    ''' </summary>
    Public Sub ChangeMotorYield(FormName As String)
        ' This exit sits before the Try, so the Finally below does not run and
        ' HadTieInForVirtualSurveys is left unchanged.
        If intViewer <> TypeUsage.NAV Then
            Exit Sub
        End If

        Try
            frm3D.OnOffCommentsBoxes(True)
            ' The numeric test reads the box of the form that raised the change, so a bad entry is
            ' caught before it overwrites the other form's box.
            If IsNumeric(If(WorkingOnDDProjection = True AndAlso FormName <> "FORM3D", frmDDProjection.txtMYInput.Text, frm3D.txtMYInput.Text)) = True Then
                If IsRSS = False Then
                    If WorkingOnDDProjection = True Then
                        ' Copies from the source form to the other one, so after this block
                        ' frm3D.txtMYInput always holds the value being applied.
                        If FormName = "FORM3D" Then
                            frmDDProjection.txtMYInput.Text = frm3D.txtMYInput.Text
                        Else
                            frm3D.txtMYInput.Text = frmDDProjection.txtMYInput.Text
                        End If
                    End If
                    ' The accepted range is 0 to MaxMotorYield inclusive. With MaxMotorYield = 12,
                    ' the value 12 passes this strict ">" test, 12.5 is rejected, and -0.1 fails
                    ' the next check. Each rejection exits without saving or reprojecting.
                    If CDbl(frm3D.txtMYInput.Text) > MaxMotorYield Then
                        frm3D.txtMYInput.Focus()
                        MessageBox.Show("The Motor Yield value should be smaller than " & Format(MaxMotorYield, "0.0"))
                        Exit Sub
                    End If
                    If CDbl(frm3D.txtMYInput.Text) < 0 Then
                        frm3D.txtMYInput.Focus()
                        If WorkingOnDDProjection = True Then
                            frmDDProjection.txtMYInput.Focus()
                        End If

                        MessageBox.Show("The Motor Yield value should be greater than or equal to 0.")
                        Exit Sub
                    End If
                    ' PreviousGoodMY keeps the last value that passed validation.
                    curNAVMotorYield = CDbl(frm3D.txtMYInput.Text)
                    PreviousGoodMY = curNAVMotorYield
                Else
                    If WorkingOnDDProjection = True Then
                        If FormName = "FORM3D" Then
                            frmDDProjection.txtMYInput.Text = frm3D.txtMYInput.Text
                        Else
                            frm3D.txtMYInput.Text = frmDDProjection.txtMYInput.Text
                        End If
                    End If
                    If CDbl(frm3D.txtMYInput.Text) > MaxMotorYield Then
                        frm3D.txtMYInput.Focus()
                        MessageBox.Show("The RS Yield value should be smaller than " & Format(MaxMotorYield, "0.0"))
                        Exit Sub
                    End If
                    If CDbl(frm3D.txtMYInput.Text) < 0 Then
                        frm3D.txtMYInput.Focus()
                        If WorkingOnDDProjection = True Then
                            frmDDProjection.txtMYInput.Focus()
                        End If

                        MessageBox.Show("The RS Yield value should be greater than or equal to 0.")
                        Exit Sub
                    End If
                    curRS_Yield = CDbl(frm3D.txtMYInput.Text)
                    preRS_Yield = curRS_Yield
                End If


                ' Both yields are saved, together with IsRSS, so the record carries whichever one
                ' is active. A hole depth or bit depth that is not numeric is replaced by the
                ' -9999.95 sentinel. IIf evaluates both branches, but neither branch has side
                ' effects here.
                SaveDataToTableNAVMotorYield(curNAVMotorYield, IIf(IsNumeric(curNavHoleDepth), curNavHoleDepth, -9999.95), IIf(IsNumeric(frm3D.txtBitDepth2.Text), frm3D.txtBitDepth2.Text, -9999.95), curRS_Yield, IsRSS, curRSTF_VC, curRS_NoOfLastSurveys)

            Else
                frm3D.txtMYInput.Focus()
                If WorkingOnDDProjection = True Then
                    frmDDProjection.txtMYInput.Focus()
                End If


                MessageBox.Show("Please input the valid motor yield for this set point.")
                Exit Sub
            End If

            ' Walk rate and build rate are updated only when their boxes are numeric; otherwise
            ' the previous values stay. They are read after the save call and are not among its
            ' arguments.
            If IsNumeric(frm3D.txtWRInput.Text) = True Then
                curNAVWR = CDbl(frm3D.txtWRInput.Text)
            End If

            If IsNumeric(frm3D.txtBRInput.Text) = True Then
                curNAVBR = CDbl(frm3D.txtBRInput.Text)
            End If

            'Need to change the background color of 
            ChangeButtonProperties(frm3D.btnDDApply, "Approved", Color.Green)
            ' Marks the apply button as approved on both forms, so neither still shows a pending
            ' state.
            If WorkingOnDDProjection = True Then
                ChangeButtonProperties(frmDDProjection.btnDDApply, "Approved", Color.Green)
            End If

            ' The tie-in flag stays False while virtual surveys are reset and reprojected. The
            ' Finally sets it back to True on every exit from the Try, including the early Exit
            ' Sub paths after a rejected value.
            HadTieInForVirtualSurveys = False
            ResetVirtualSurveys(False)
            ' Reprojection needs at least two history entries and starts from the second-to-last
            ' one. For example, with history MDs 1000, 1030 and 1060, PreviousMD is 1030.
            If HistoryVirtSurveys IsNot Nothing AndAlso HistoryVirtSurveys.Count > 1 Then
                Dim PreviousMD As Double = HistoryVirtSurveys.Item(HistoryVirtSurveys.Count - 2).MD
                clsLimits.CheckAndShootNewProj_NAV(False, PreviousMD, True, False)
            End If

            ActivateRenderTV()
        Catch ex As Exception
            LogException(ex)
            If DebugMode = True Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "btnDDApply_Click")
            End If
        Finally
            HadTieInForVirtualSurveys = True
        End Try
    End Sub


    ''' <summary>
    ''' Returns the kick-off point MD of the proposal curve, or -9999.95 in four cases: there is no
    ''' proposal curve (index -1), fewer than two critical points, no point with DLS above 0.01, or
    ''' an exception.
    ''' </summary>
    Function GetKOPDepth() As Double
        Dim kop_md As Double = -9999.95
        Try
            If indexProposalCurve = -1 Then Return kop_md
            Dim KopMD As Double
            Dim proj_Tuf As XSurv = Nothing
            ' proj_Tuf is expected to be filled by GetCriticalPoints. If it stays Nothing, the
            ' Count access below throws, and the catch returns the sentinel.
            GetCriticalPoints(CurXSurveys(indexProposalCurve), proj_Tuf)
            Dim ProjPtCount As Integer = proj_Tuf.XSurvey.Count - 1
            If ProjPtCount > 0 Then
                ' Scans from the second point and returns the MD of the point before the first one
                ' whose DLS exceeds 0.01, the last point before curvature starts. For example,
                ' points at MD 0 (DLS 0), 500 (DLS 0) and 1200 (DLS 3) give a KOP of 500.
                For I = 1 To ProjPtCount
                    Dim tmppoint As Survey = proj_Tuf.XSurvey(I)
                    If tmppoint.DLS > 0.01 Then
                        KopMD = proj_Tuf.XSurvey(I - 1).MD
                        kop_md = KopMD
                        Return kop_md
                    End If
                    tmppoint = Nothing
                Next
            Else
                Return kop_md
            End If
            Return kop_md
        Catch ex As Exception
            LogException(ex)
            Return kop_md
        End Try
    End Function


    ''' <summary>
    ''' Despite the name, this returns MAX(EndSurvey) for the current job and curve, as an Object
    ''' straight from ExecuteScalar. When no row matches, SQL MAX yields NULL, so callers receive
    ''' DBNull.Value. On an exception they receive Nothing, so both cases must be checked before
    ''' converting.
    ''' </summary>
    Public Function GetMaxStartSurveyinNAVSurveysAnalysis() As Object
        Dim tmp_str As String = ""
        Dim sqlstring As String = ""
        Dim sqlcomm As SqlCommand = Nothing
        Dim sqlconn = New SqlConnection(RTConnect)   'this connection is used to read the table
        Dim doDebug As Boolean = False
        Dim WallTime As DateTime = Now
        Try
            sqlconn.Open()
            If doDebug = True Then GetTimeSpan(WallTime, "Open Connection")

            ' This objID format must match the one used by the other queries in this module, or
            ' they will look at different rows.
            Dim CurSurveyIDs As String = indexWorkCurve & "_" & curJob.timeloguid

            sqlstring = "SELECT max(EndSurvey) AS MaxDepth" _
                             & " FROM NavSurveysAnalysis" _
                             & " WHERE ID = @ID" _
                             & " AND objID = @objID "

            sqlcomm = New SqlCommand(sqlstring, sqlconn)
            sqlcomm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
            sqlcomm.Parameters.AddWithValue("@objID", CurSurveyIDs)

            GetMaxStartSurveyinNAVSurveysAnalysis = sqlcomm.ExecuteScalar()

        Catch ex As Exception
            LogException(ex)
            If DebugMode = True Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "SaveDataToNavSurveysAnalysis")
            End If
            Return Nothing
        Finally
            If sqlcomm IsNot Nothing Then sqlcomm.Dispose()
            ' The connection is closed in Finally, so it is released even when Open or the query
            ' throws.
            sqlconn.Close() : sqlconn = Nothing
            If doDebug = True Then GetTimeSpan(WallTime, "SaveDataToNavSurveysAnalysis")
        End Try

    End Function


    ''' <summary>
    ''' Reads a column as Double. It returns -9999.95 when the value is DBNull or not numeric. A
    ''' missing column makes the reader indexer throw, and that case is also caught and returns
    ''' -9999.95.
    ''' </summary>
    Function GetDbReaderItem_Double(ByVal dbReader As SqlDataReader, ByVal ItemName As String) As Double
        Try
            If IsDBNull(dbReader(ItemName)) = False AndAlso IsNumeric(dbReader(ItemName)) = True Then
                Return CDbl(dbReader(ItemName))
            Else
                Return -9999.95
            End If
        Catch ex As Exception
            LogException(ex)
            Return -9999.95
        End Try
    End Function

    ''' <summary>
    ''' The string counterpart returns "" for DBNull, an empty value or a read error, so callers
    ''' never receive Nothing.
    ''' </summary>
    Function GetDbReaderItem_String(ByVal dbReader As SqlDataReader, ByVal ItemName As String) As String
        Try
            If IsDBNull(dbReader(ItemName)) = False AndAlso String.IsNullOrEmpty(dbReader(ItemName)) = False Then
                Return dbReader(ItemName)
            Else
                Return ""
            End If
        Catch ex As Exception
            LogException(ex)
            Return ""
        End Try
    End Function

#Region "THIS IS WHERE WE CACHE THE HISTORIC SSADATA, AND READ IT FROM DB AND SELECT ONLY THE POINTS WE REALLY NEED"
    ''' <summary>
    ''' Loads the point list stored for one analysis row, matched by an exact StartSurvey value. It
    ''' returns Nothing when no row matches, when both payloads are empty, or when an error occurs.
    ''' Because the match is an exact equality on a floating value, StartSurvey must be passed
    ''' exactly as it was read from the table.
    ''' </summary>
    Public Function ReadListFromNAVSurveyAnalysis(StartSurvey As Double) As List(Of clsQuickSurvey)
        Dim lstSurvey As List(Of clsQuickSurvey) = Nothing
        Dim tmp_str As String = ""
        Dim sqlstring As String = ""
        Dim sqlcomm As SqlCommand = Nothing
        Dim tmp_debug As String = "Start Survey = " & Format(StartSurvey, "0.00") & vbNewLine

        Dim doDebug As Boolean = False
        Dim WallTime As DateTime = Now
        Dim ProcFastWay = False

        Try
            Using sqlconn = New SqlConnection(RTConnect)   'this connection is used to read the table

                sqlconn.Open()
                If doDebug = True Then GetInterval("Open Connection", WallTime, tmp_debug)

                Dim CurSurveyIDs As String = indexWorkCurve & "_" & curJob.timeloguid

                sqlstring = "SELECT [FastSerializedData] FROM NavSurveysAnalysis" _
                                 & " WHERE ID = @ID" _
                                 & " AND objID = @objID" _
                                 & " AND startsurvey = @StartSurvey "

                sqlcomm = New SqlCommand(sqlstring, sqlconn)
                sqlcomm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                sqlcomm.Parameters.AddWithValue("@objID", CurSurveyIDs)
                sqlcomm.Parameters.AddWithValue("@StartSurvey", StartSurvey)
                Dim dbReader As SqlDataReader = sqlcomm.ExecuteReader()

                ' Only the first matching row is used, even if more than one row shares this key.
                If dbReader.HasRows = True Then

                    dbReader.Read()
                    If IsDBNull(dbReader("FastSerializedData")) = False Then
                        Dim arrByte() As Byte = CType(dbReader("FastSerializedData"), Byte())
                        ' The binary payload must hold at least one byte before it is
                        ' deserialized.
                        If arrByte IsNot Nothing AndAlso arrByte.GetUpperBound(0) >= 0 Then
                            Dim lstSurvey2 As New List(Of clsQuickSurvey)
                            ' Deserializes into a fresh list and adopts it only when
                            ' ReadFastSerializer reports True, so a partly filled list is never
                            ' returned.
                            ProcFastWay = ReadFastSerializer(arrByte, lstSurvey2, True)
                            If doDebug = True Then GetInterval("Read FAST Serialized Data", WallTime, tmp_debug)
                            If ProcFastWay = True Then
                                lstSurvey = lstSurvey2
                                dbReader.Close()
                            End If
                        End If
                    End If
                End If

                ' Fallback path: the reader must be closed before another command runs on this
                ' connection. The connection is then reopened, and the JSON DataPoints column is
                ' queried for the same key.
                If ProcFastWay = False Then
                    dbReader.Close()

                    sqlconn.Close()
                    sqlconn.Open()

                    sqlstring = "SELECT [DataPoints] FROM NavSurveysAnalysis" _
                                     & " WHERE ID = @ID" _
                                     & " AND objID = @objID" _
                                     & " AND startsurvey = @StartSurvey "

                    sqlcomm = New SqlCommand(sqlstring, sqlconn)
                    sqlcomm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                    sqlcomm.Parameters.AddWithValue("@objID", CurSurveyIDs)
                    sqlcomm.Parameters.AddWithValue("@StartSurvey", StartSurvey)

                    dbReader = sqlcomm.ExecuteReader()

                    If dbReader.HasRows = True Then
                        dbReader.Read()
                        Dim lJsonString As String = ""
                        If IsDBNull(dbReader("DataPoints")) = False Then
                            lJsonString = dbReader("DataPoints")
                        End If
                        ' An empty or null JSON column leaves lstSurvey as Nothing. A JSON array
                        ' that deserializes to no items also results in Nothing rather than an
                        ' empty list.
                        If lJsonString <> "" Then
                            Dim lstData As List(Of clsQuickSurvey) = JsonConvert.DeserializeObject(Of List(Of clsQuickSurvey))(lJsonString)
                            If doDebug = True Then GetInterval("Read JSON string", WallTime, tmp_debug)
                            If lstData IsNot Nothing AndAlso lstData.Count > 0 Then
                                lstSurvey = lstData
                            Else
                                lstSurvey = Nothing
                            End If
                        End If
                    End If

                End If

            End Using

            Return lstSurvey

        Catch ex As Exception
            LogException(ex)
            If DebugMode = True Then
                System.Windows.Forms.MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "ReadListFromNAVSurveyAnalysis")
            End If
            Return Nothing
        Finally
            If sqlcomm IsNot Nothing Then sqlcomm.Dispose()
            If doDebug = True Then GetInterval("End of ReadListFromNAVSurveyAnalysis", WallTime, tmp_debug)
            If doDebug = True Then MessageBox.Show(tmp_debug)
        End Try

    End Function

    ''' <summary>
    ''' Returns every stored point whose analysis row overlaps the MD window, with rows in ascending
    ''' EndSurvey order. It returns an empty list when nothing matches and Nothing on an error.
    ''' </summary>
    Public Function GetListDataFromNAVSurveysAnalysis(ByVal LowValue As Double, ByVal HighValue As Double) As List(Of clsQuickSurvey)
        Dim tmp_str As String = ""
        Dim sqlstring As String = ""
        Dim sqlcomm As SqlCommand = Nothing

        Dim tmp_debug As String = ""

        Dim doDebug As Boolean = False
        Dim WallTime As DateTime = Now

        Dim lstReturn As New List(Of clsQuickSurvey)

        Try
            Using sqlconn = New SqlConnection(RTConnect)   'this connection is used to read the table

                sqlconn.Open()
                If doDebug = True Then GetInterval("Open Connection", WallTime, tmp_debug)

                Dim CurSurveyIDs As String = indexWorkCurve & "_" & curJob.timeloguid

                ' The overlap test keeps any row with EndSurvey >= LowValue and StartSurvey <=
                ' HighValue. For the window 1000 to 1200, rows spanning 950-1010 and 1200-1300 are
                ' kept, while a row spanning 1210-1300 is dropped.
                sqlstring = "SELECT startSurvey, EndSurvey, dbl1, dbl2, dbl3, dbl4, dbl5, 
                            [SurveysTF],[SurveysDLS],[DrillProfile],[SlideLength],[SlideFraction],[MotorYield],[TFEfficiency],
                            [SlideRPM],[SlideTorque],[SlideROP],[SlideWOB],[SlideFlowRate],[SlideDiffPress],[RotateRPM],[RotateTorque],[RotateROP],[RotateWOB],[RotateFlowRate],[RotateDiffPress] FROM NavSurveysAnalysis" _
                                 & " WHERE ID = @ID" _
                                 & " AND objID = @objID" _
                                 & " AND endsurvey >= @LowValue" _
                                 & " AND startsurvey <= @HighValue" _
                                 & " ORDER BY EndSurvey ASC"
                sqlcomm = New SqlCommand(sqlstring, sqlconn)
                sqlcomm.Parameters.AddWithValue("@ID", If(curJob.pdtID, ""))
                sqlcomm.Parameters.AddWithValue("@objID", CurSurveyIDs)
                sqlcomm.Parameters.AddWithValue("@LowValue", LowValue)
                sqlcomm.Parameters.AddWithValue("@HighValue", HighValue)
                Dim dbReader As SqlDataReader = sqlcomm.ExecuteReader()

                If dbReader.HasRows = True Then

                    ' Each row is read in full into locals first, and every absent value becomes
                    ' -9999.95.
                    Do While dbReader.Read()

                        Dim SSAInc As Double

                        Dim SSAAzm As Double

                        Dim SSATVD As Double

                        Dim SSAStartMD As Double

                        Dim SSAEndMD As Double

                        Dim SurveyMD As Double

                        Dim SSATF As Double

                        Dim SSADLS As Double

                        'Ajout des nouveaux parametres du Rig 
                        Dim SSAMotorYield As Double

                        Dim sMetaData1 As String = ""
                        Dim sMetaData2 As String = ""

                        Dim SlideLength As Double = -9999.95
                        Dim SlideFraction As Double = -9999.95
                        Dim TFEfficiency As Double = -9999.95

                        Dim SlideRPM As Double = -9999.95
                        Dim SlideTorque As Double = -9999.95
                        Dim SlideROP As Double = -9999.95
                        Dim SlideWOB As Double = -9999.95
                        Dim SlideFlowRate As Double = -9999.95
                        Dim SlideDiffPress As Double = -9999.95

                        Dim RotateRPM As Double = -9999.95
                        Dim RotateTorque As Double = -9999.95
                        Dim RotateROP As Double = -9999.95
                        Dim RotateWOB As Double = -9999.95
                        Dim RotateFlowRate As Double = -9999.95
                        Dim RotateDiffPress As Double = -9999.95

                        ' The stored MD of the points is taken from StartSurvey, and the same
                        ' value is also used as the key for the per-row point lookup below.
                        SSAStartMD = GetDbReaderItem_Double(dbReader, "StartSurvey")
                        SSAEndMD = GetDbReaderItem_Double(dbReader, "EndSurvey")
                        SSAInc = GetDbReaderItem_Double(dbReader, "dbl1")
                        SSAAzm = GetDbReaderItem_Double(dbReader, "dbl3")
                        SSATVD = GetDbReaderItem_Double(dbReader, "dbl5")
                        SurveyMD = GetDbReaderItem_Double(dbReader, "StartSurvey")
                        SSATF = GetDbReaderItem_Double(dbReader, "SurveysTF")
                        SSADLS = GetDbReaderItem_Double(dbReader, "SurveysDLS")
                        SSAMotorYield = GetDbReaderItem_Double(dbReader, "MotorYield")

                        sMetaData1 = GetDbReaderItem_String(dbReader, "DrillProfile")
                        SlideLength = GetDbReaderItem_Double(dbReader, "SlideLength")
                        SlideFraction = GetDbReaderItem_Double(dbReader, "SlideFraction")
                        TFEfficiency = GetDbReaderItem_Double(dbReader, "TFEfficiency")

                        SlideRPM = GetDbReaderItem_Double(dbReader, "SlideRPM")
                        SlideTorque = GetDbReaderItem_Double(dbReader, "SlideTorque")
                        SlideROP = GetDbReaderItem_Double(dbReader, "SlideROP")
                        SlideWOB = GetDbReaderItem_Double(dbReader, "SlideWOB")
                        SlideFlowRate = GetDbReaderItem_Double(dbReader, "SlideFlowRate")
                        SlideDiffPress = GetDbReaderItem_Double(dbReader, "SlideDiffPress")

                        RotateRPM = GetDbReaderItem_Double(dbReader, "RotateRPM")
                        RotateTorque = GetDbReaderItem_Double(dbReader, "RotateTorque")
                        RotateROP = GetDbReaderItem_Double(dbReader, "RotateROP")
                        RotateWOB = GetDbReaderItem_Double(dbReader, "RotateWOB")
                        RotateFlowRate = GetDbReaderItem_Double(dbReader, "RotateFlowRate")
                        RotateDiffPress = GetDbReaderItem_Double(dbReader, "RotateDiffPress")

                        ' When the row has no TVD, it is taken from the work curve survey whose MD
                        ' lies within 0.01 of StartSurvey, rounded to 2 decimals. For example, a
                        ' StartSurvey of 1500.004 matches a survey at 1500.00. If no survey
                        ' matches, TVD stays at -9999.95.
                        If SSATVD = -9999.95 Then
                            If CurXSurveys.IsContain(indexWorkCurve) AndAlso CurXSurveys(indexWorkCurve).XSurvey.Count >= 0 Then
                                For kk_tvd = 0 To CurXSurveys(indexWorkCurve).XSurvey.Count - 1
                                    If Math.Abs(CurXSurveys(indexWorkCurve).XSurvey(kk_tvd).MD - SSAStartMD) < 0.01 Then
                                        SSATVD = Math.Round(CurXSurveys(indexWorkCurve).XSurvey(kk_tvd).TVD, 2)
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                        ' Each row triggers its own query on a separate connection while this
                        ' row's reader is still open.
                        Dim lstData = ReadListFromNAVSurveyAnalysis(SSAStartMD)


                        ' A row without stored points adds nothing to the result, so the result
                        ' holds no entry for that interval.
                        If lstData IsNot Nothing AndAlso lstData.Count > 0 Then
                            ' Every point of the block receives the row's survey inclination,
                            ' azimuth, TVD, MD, toolface, DLS and motor yield, so all points of
                            ' one block share the same survey values.
                            For i = 0 To lstData.Count - 1
                                lstData(i).SurveyInc = SSAInc
                                lstData(i).SurveyAzm = SSAAzm
                                lstData(i).SurveyTVD = SSATVD
                                lstData(i).SurveyMD = SurveyMD
                                lstData(i).SurveyTF = SSATF
                                lstData(i).SurveyDLS = SSADLS
                                lstData(i).MotorYield = SSAMotorYield

                                ' The drill profile and the slide and rotate parameters are packed
                                ' into pipe-delimited "Label:value" strings, for example "Slide
                                ' Length:30|Slide Fraction:0.5". They are attached to a single
                                ' point of the block, at index 1, so a block with only one point
                                ' carries no metadata.
                                If i = 1 Then
                                    lstData(i).MetaData1 = "Drill Profile:" & sMetaData1 & "|Slide Length:" & SlideLength & "|Slide Fraction:" & SlideFraction & "|Build Efficiency:" & TFEfficiency
                                    lstData(i).MetaData2 = "Slide RPM:" & SlideRPM & "|Slide Torque:" & SlideTorque & "|Slide ROP:" & SlideROP & "|Slide WOB:" & SlideWOB & "|Slide FlowRate:" & SlideFlowRate & "|Slide DiffPress:" & SlideDiffPress &
                                                           "|Rotate RPM:" & RotateRPM & "|Rotate Torque:" & RotateTorque & "|Rotate ROP:" & RotateROP & "|Rotate WOB:" & RotateWOB & "|Rotate FlowRate:" & RotateFlowRate & "|Rotate DiffPress:" & RotateDiffPress
                                End If

                            Next

                            Dim iIndex = -1
                            If doDebug = True AndAlso lstReturn.Count > 0 Then
                                iIndex = lstReturn.Count - 1
                                If doDebug = True Then tmp_debug &= "Before-Index = " & iIndex & " ; MD = " & lstReturn(iIndex).MD & " ; Inc = " & SSAInc & " ; Azm = " & SSAAzm & vbNewLine
                            End If
                            ' Blocks are appended in query order, so the returned list follows
                            ' ascending EndSurvey.
                            lstReturn.AddRange(lstData)
                            If doDebug = True AndAlso lstData.Count > 3 Then
                                iIndex += 3
                                If doDebug = True Then tmp_debug &= "After-Index = " & iIndex & " ; MD = " & lstReturn(iIndex).MD & vbNewLine
                            End If
                        End If
                    Loop

                End If

            End Using

            Return lstReturn

        Catch ex As Exception
            LogException(ex)
            If DebugMode = True Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, "GetListDataFromNAVSurveysAnalysis")
            End If
            Return Nothing
        Finally
            ' The connection is disposed by the Using block; this Finally only disposes the
            ' command.
            If sqlcomm IsNot Nothing Then sqlcomm.Dispose()
            If doDebug = True Then GetInterval("End of GetListDataFromNAVSurveysAnalysis", WallTime, tmp_debug)
            If doDebug = True Then MessageBox.Show(tmp_debug)
        End Try

    End Function
#End Region


    ''' <summary>
    ''' A request with zero offset in both directions does nothing. Any other offset is passed to
    ''' BuildOffsetCurve, and CurveID is not used here.
    ''' </summary>
    Public Sub GenerateOffsetCurveFromExistingOne(Updown As Double, LeftRight As Double, CurveID As Integer)
        '1. hold the vertical section
        '2. calculate the horizontal direction
        'this function move all Nav Surveys of a curve to the updown and leftright against the Map Grid
        'then, the whole curve will be reproject with a new tie in to the 1st point
        Try

            Dim Projsur As XSurv = Nothing
            If Updown = 0 AndAlso LeftRight = 0 Then
                Exit Sub
            Else
                BuildOffsetCurve(Updown, LeftRight)
            End If

        Catch ex As Exception
            LogException(ex)
            If DebugMode = True Then
                MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace & vbNewLine + "GenerateOffsetCurveFromExistingOne")
            End If
        End Try
    End Sub

End Module
