' Turns the loaded EDM dataset into the arrays and lists the 3D form works from. Annotation rows
' become a three-row array ordered by well, wellbore and sequence number. Well rows become
' pipe-joined position strings plus WellEdmObject entries, ordered by slot position. When the last
' station of a survey collection has zero covariance, every station is relabelled as the unknown
' tool and the error model is recalculated. Each step reads XMLDataset, which must already be
' filled, and logs an exception instead of raising it.
Imports System.Data.SqlClient
Imports Ab3d.DirectX
Imports Ab3d.DirectX.Controls
Imports Ab3d.DirectX.Effects.SkinnedMesh
Imports Ab3d.DirectX.Materials
Imports Ab3d.DirectX.Models
Imports Ab3d.DirectX.Utilities
Imports Ab3d.Utilities
Imports GemBox.Spreadsheet
Imports GemBox.Spreadsheet.ExportToImage
Imports Microsoft.Win32
Imports SharpDX
Imports Surveys.Utils
Imports Xceed.Grid.Collections
Imports Xceed.Grid.Cells
Imports Xceed.SmartUI.Controls.Popup
Imports Binding = System.Windows.Data.Binding
Imports Color = System.Windows.Media.Color
Imports Point = System.Windows.Point
Imports System.Math
Imports HawkEye.clsDepthSection
Imports System.Windows.Media

Partial Public Class Form3D
    Inherits System.Windows.Forms.Form

    Public arrWell As String()

    ''' <summary>
    ''' Returns the number of annotation rows copied into arrAnno, or -1 when the DP_Annotation
    ''' table is absent or a row fails. For three rows the indices run 0 to 2, the array is trimmed
    ''' to column 2, and 3 is returned.
    ''' </summary>
    Private Function CompassAnnotationsXML() As Long
        Dim indexSurveys As Integer

        If Not XMLDataset.Tables.Contains("DP_Annotation") Then
            Return -1
        End If

        indexSurveys = -1

        Try

            ' Capacity is fixed at 10001 columns, so a larger table overruns the index, lands in
            ' the Catch and returns -1. Row 0 holds the well|wellbore key, row 1 the prognosed MD
            ' and row 2 the name.
            ReDim arrAnno(2, 10000)

            Dim dtDPAnnotation As DataTable = XMLDataset.Tables("DP_Annotation")
            ' Sequence numbers are sorted as numbers, so 10 follows 9 rather than 1.
            For Each rowPR As DataRow In From r In dtDPAnnotation Order By r("well_id"), r("wellbore_id"), Convert.ToDouble(r("sequence_no")) Select r
                indexSurveys += 1
                arrAnno(0, indexSurveys) = rowPR("well_id") & "|" & rowPR("wellbore_id")
                arrAnno(1, indexSurveys) = rowPR("prognosed_md")
                arrAnno(2, indexSurveys) = rowPR("anno_name")
            Next

            ReDim Preserve arrAnno(2, indexSurveys)
            indexSurveys += 1

            Return indexSurveys
        Catch ex As Exception
            LogException(ex)

            MessageBox.Show("indexSurveys = " & indexSurveys & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, "Error in CompassAnnotationsXML")
            Return -1
        End Try

    End Function

    Public Sub PrepareWellData()

        Try

            GC.Collect()

            ' There is room for every well of the file.
            ReDim arrWell(XMLDataset.Tables("CD_WELL").Rows.Count - 1)
            arrWellInfo = New List(Of WellEdmObject)
            arrWellList = New List(Of WellEdmObject)
            Dim indexWell As Integer = -1

            Dim dtCD_WELL As DataTable = XMLDataset.Tables("CD_WELL")
            Dim geo_offset_east As Double = 0.0
            Dim geo_offset_north As Double = 0.0

            Dim contains_geo_offset_east As Boolean = dtCD_WELL.Columns.Contains("geo_offset_east")
            Dim contains_water_depth As Boolean = dtCD_WELL.Columns.Contains("water_depth")

            Dim surface_distance_min As Double = 100000000

            For Each rowWell As DataRow In From r In dtCD_WELL Order By r("slot_ew"), r("slot_ns") Select r

                indexWell += 1

                ' The first well in slot order is the origin for geographic offsets, so it sits at
                ' 0,0 and the other wells are measured from it.
                If indexWell = 0 AndAlso contains_geo_offset_east Then
                    geo_offset_east = rowWell("geo_offset_east")
                    geo_offset_north = rowWell("geo_offset_north")
                End If

                Dim oneWell As New WellEdmObject

                Dim well_id As String = rowWell("well_id")

                Dim slot_ew As Double = rowWell("slot_ew")
                Dim slot_ns As Double = rowWell("slot_ns")

                ' For example, with origin offsets of 500 east and 200 north, a well at 530 and
                ' 240 gets slot values 30 and 40 and a surface distance of 50.
                If contains_geo_offset_east Then
                    slot_ew = rowWell("geo_offset_east") - geo_offset_east
                    slot_ns = rowWell("geo_offset_north") - geo_offset_north
                End If

                Dim surface_distance As Double = Math.Sqrt(Math.Pow(slot_ew, 2) + Math.Pow(slot_ns, 2))

                oneWell.WellName = rowWell("well_common_name")
                oneWell.WellID = well_id
                oneWell.Distance = surface_distance
                Dim water_depth As Double = 0

                If contains_water_depth AndAlso Not IsDBNull(rowWell("water_depth")) Then
                    water_depth = rowWell("water_depth")
                End If

                arrWellInfo.Add(oneWell)
                ' The fields are joined with pipes: id, east, north, water depth (0 when that
                ' column is absent or empty).
                arrWell(indexWell) = well_id & "|" & slot_ew & "|" & slot_ns & "|" & water_depth

            Next

            ' If a row throws, this step is skipped, and arrWell keeps its full length with empty
            ' entries from the failing row on.
            ReDim Preserve arrWell(indexWell)

        Catch ex As Exception
            LogException(ex)

            If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "PrepareWellData")

        End Try

    End Sub

    Public Sub CheckUnknownTool(ByRef arrEdmTemp As Surveys.SurveyCollection)

        ' A collection of zero or one station is left unchanged.
        If arrEdmTemp.Count <= 1 Then
            Exit Sub
        End If

        Dim edmLast As Surveys.Survey
        edmLast = arrEdmTemp(arrEdmTemp.Count - 1)

        ' Rounding to four places treats a diagonal term smaller than 0.00005 in magnitude as
        ' zero. The collection is relabelled only when all three terms of the last station round
        ' to zero.
        If Math.Round(edmLast.Covar11, 4) = 0.0 AndAlso
           Math.Round(edmLast.Covar22, 4) = 0.0 AndAlso
           Math.Round(edmLast.Covar33, 4) = 0.0 Then

            Try
                For index = 0 To arrEdmTemp.Count - 1
                    arrEdmTemp(index).Type = strUnknownTool
                Next

                ' This runs after every station is relabelled, so the model is computed for the
                ' unknown tool type.
                CalculateErrorModel(arrEdmTemp, 28.0, 2.0, 58.0, 48000.0, "SURVEY")

            Catch ex As Exception
                LogException(ex)

                If DebugMode Then MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            End Try

        End If

        edmLast = Nothing
    End Sub

End Class
