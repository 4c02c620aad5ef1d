Option Explicit On
Imports System.IO

Partial Public Class QuickSurveyCalculator
    ''' <summary>Path becomes the well's folder under Root, made when missing; True when it is there.</summary>
    Public Shared Function CheckFolderPath(ByVal Root As String, ByVal WellName As String, ByRef Path As String) As Boolean
        Path = LocalPath(Root & WellName)
        Try
            If Not Directory.Exists(Path) Then Directory.CreateDirectory(Path)
        Catch ex As Exception
            LogException(ex)
        End Try
        Return Directory.Exists(Path)
    End Function

    ''' <summary>Writes the header (when given), the column names and the lines to FileName in the well's folder under Location.</summary>
    Public Shared Sub OutputToFile(ByVal Location As String, ByVal WellName As String, ByVal FileName As String, ByVal Header As String,
                                   ByVal Columns As String, ByVal Lines As String)
        Dim folder As String = ""
        If Not CheckFolderPath(Location, WellName, folder) Then Exit Sub
        Using w As New StreamWriter(LocalPath(folder & "\" & FileName), False)
            If Header <> "" Then w.WriteLine(Header)
            w.WriteLine(Columns)
            w.Write(Lines)
        End Using
    End Sub

    ''' <summary>Starts the virtual curve of a navigation run on the work curve's settings; the caller ties it on.</summary>
    Public Shared Sub InitSurvey_NAV()
        VirtualCurve = New Surveys.XSurv
        If CurXSurveys.IsContain(CStr(indexWorkCurve)) Then CurXSurveys(CStr(indexWorkCurve)).CopyProperties(VirtualCurve, False)
        dblTFO = 0
    End Sub

    ''' <summary>
    ''' Drills DeltaMD on from the last virtual survey in Steps equal parts: rotating holds the
    ''' direction, any other mode turns it at Yield towards toolface TF. Each part becomes a virtual
    ''' survey; a replay (blnReplay) of the history only offers the end point to the virtual curve
    ''' (NeedAddVirtPt, VirtMD, VirtInc, VirtAzm), else the history gets it too. Length slid, dogleg,
    ''' toolface and number of parts come back in SlideLength, Dogleg, TFOut and Count.
    ''' </summary>
    Public Shared Sub QuijaProjectionForRandom_NAV(ByVal DeltaMD As Double, ByVal Steps As Integer, ByVal TF As Double, ByVal Yield As Double,
                                                   ByVal Style As clsQuickSurvey.SurveyStyle, ByVal Mode As clsQuickSurvey.Survgenmode, ByVal blnReplay As Boolean,
                                                   ByRef SlideLength As Double, ByRef Dogleg As Double, ByRef TFOut As Double, ByRef Count As Integer,
                                                   ByRef Comment As String, ByVal IsGTF As Boolean, ByVal UseThis As Boolean, ByVal Time As Date)
        If DeltaMD <= 0 Then Exit Sub
        Dim n As Integer = Math.Max(1, Steps), stepMD As Double = DeltaMD / n
        Dim slide As Boolean = Mode <> clsQuickSurvey.Survgenmode.Rotate
        SlideLength = 0 : Dogleg = 0 : Count = 0
        For k As Integer = 1 To n
            Dim inc As Double = LastVS_Inc, azm As Double = LastVS_Azm, dl As Double = 0
            If slide Then QuickQuija(TF, Yield, stepMD, LastVS_Inc, LastVS_Azm, inc, azm, dl)
            Dim dAzm As Double = azm - LastVS_Azm
            If dAzm > 180 Then dAzm -= 360
            If dAzm < -180 Then dAzm += 360
            Dim q As New clsQuickSurvey With {.MD = LastVS_MD + stepMD, .INC = inc, .AZM = azm, .TFO = If(slide, TF, 0), .MotorYield = Yield, .SurveyMode = Mode,
                                              .TFDir = If(IsGTF, clsQuickSurvey.TFType.GTF, clsQuickSurvey.TFType.MTF), .UseThis = UseThis, .TimeStamp = Time}
            Dim tvd, ew, ns, dls As Double
            FastSurvey(LastVS_Inc, inc, LastVS_Azm, azm, dAzm, stepMD, LastVS_TVD, LastVS_EW, LastVS_NS, tvd, ew, ns, dls)
            q.TVD = tvd : q.EW = ew : q.NS = ns : q.DLS = dls
            If IsGTF Then q.GTF = q.TFO Else q.MTF = q.TFO
            VirtualSurveys.Add(q)
            If Not blnReplay Then HistoryVirtSurveys.Add(q)
            DictofSurveys(Math.Round(q.MD, 2)) = q
            LastVS_MD = q.MD : LastVS_Inc = inc : LastVS_Azm = azm : LastVS_TVD = tvd : LastVS_NS = ns : LastVS_EW = ew : LastVS_Dls = dls
            If slide Then SlideLength += stepMD
            Dogleg += dl
            Count += 1
        Next
        If slide Then dblTFO = TF
        TFOut = dblTFO
        Comment = Mode.ToString
        NeedAddVirtPt = True
        VirtMD = LastVS_MD : VirtInc = LastVS_Inc : VirtAzm = LastVS_Azm
    End Sub
End Class
