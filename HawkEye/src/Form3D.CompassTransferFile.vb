Option Strict Off

''' <summary>The COMPASS transfer file (.edm.xml) as read for the import, and the work tables the import fills.</summary>
Partial Public Class Form3D
    Private XMLDataset As DataSet
    ''' <summary>(column, row) tables of the import: projects, sites, wells (slots), well paths (text, "~$" marking one left out), targets, target-well links, polylines.</summary>
    Private CompasstblProjects(,), CompassStruct(,), CompassSlots(,), CompassTargets(,), CompassWellTargets(,), CompassPolylines(,) As Object
    Private CompassSurvinfo(,) As String

    ''' <summary>
    ''' Loads the transfer file into XMLDataset, lists its wells in ListOfWell and sizes the work tables
    ''' for its projects, sites, wells, survey programs and targets. True when the file can't be read.
    ''' </summary>
    Private Function ReadXMLDataset(ByVal XMLFilePath As String, ByRef ListOfWell() As String) As Boolean
        Try
            XMLDataset = New DataSet
            XMLDataset.ReadXml(XMLFilePath)
            If Not XMLDataset.Tables.Contains("CD_WELL") OrElse Not XMLDataset.Tables.Contains("CD_PROJECT") Then
                MessageBox.Show("""" & XMLFilePath & """ is not a COMPASS transfer file.", "Import COMPASS Transfer File")
                Return True
            End If
            ListOfWell = XMLDataset.Tables("CD_WELL").AsEnumerable.Select(Function(r) CStr(r("well_common_name"))).ToArray
            Dim Rows = Function(t As String) If(XMLDataset.Tables.Contains(t), XMLDataset.Tables(t).Rows.Count, 0)
            ReDim CompasstblProjects(12, Rows("CD_PROJECT")), CompassStruct(6, Rows("CD_SITE")), CompassSlots(12, Rows("CD_WELL")),
                  CompassSurvinfo(20, Rows("CD_SURVEY_PROGRAM")), CompassTargets(3, Rows("DP_PROJECT_TARGET")),
                  CompassWellTargets(3, Rows("CD_PROJ_TARG_WELL_LINK") + Rows("CD_PROJECT_TARGET_WB_LINK"))
            CompassPolylines = Nothing
            Return False
        Catch ex As Exception
            LogException(ex, "ReadXMLDataset", XMLFilePath)
            MessageBox.Show("The file """ & XMLFilePath & """ could not be read." & vbCrLf & ex.Message, "Import COMPASS Transfer File")
            Return True
        End Try
    End Function
End Class
