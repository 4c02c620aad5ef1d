''' <summary>
''' The typed DataSet of the real-time database (GeneralModule.RTConnect): the survey analysis rows of a
''' job's working curve.
''' </summary>
<System.ComponentModel.DesignerCategory("code"), System.ComponentModel.ToolboxItem(True)>
Partial Public Class RTDataSet
    Inherits DataSet

    Public Sub New()
        DataSetName = "RTDataSet"
        Tables.Add(New NavSurveysAnalysisDataTable)
    End Sub

    Public ReadOnly Property NavSurveysAnalysis As NavSurveysAnalysisDataTable
        Get
            Return Tables("NavSurveysAnalysis")
        End Get
    End Property

    Public Class NavSurveysAnalysisDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("NavSurveysAnalysis", "ID*:s,objID*:s,StartSurvey*:d,EndSurvey*:d,DateTimeCreated:t,DateTimeModified:t,SurveysTF:d," &
                       "SurveysDLS:d,DrillProfile:s,SlideLength:d,SlideFraction:d,MotorYield:d,PreviousMY:d,MinDistance:d,RotateWR:d," &
                       "RotateBR:d,TFBias:d,TargetTF:d,TFEfficiency:d,SlideRPM:d,SlideROP:d,SlideTorque:d,SlideWOB:d,SlideFlowRate:d," &
                       "SlideDiffPress:d,RotateRPM:d,RotateROP:d,RotateTorque:d,RotateWOB:d,RotateFlowRate:d,RotateDiffPress:d,dbl1:d," &
                       "dbl2:d,dbl3:d,dbl4:d,dbl5:d,DeltaHLConnection:d,DeltaHLRotToSlide:d,str3:s,DataPoints:s,FastSerializedData:x," &
                       "FastSerializedSlide:x")
        End Sub
    End Class
End Class

Namespace RTDataSetTableAdapters
    Public Class NavSurveysAnalysisTableAdapter
        Inherits TypedTableAdapter
        Public Sub New()
            MyBase.New("NavSurveysAnalysis", Function() GeneralModule.RTConnect, "ORDER BY ID, objID, StartSurvey")
        End Sub
        Public Function FillByID_ObjID(ByVal dataTable As DataTable, ByVal ID As Object, ByVal objID As Object) As Integer
            Return FillWhere(dataTable, "WHERE ID = @p0 AND objID = @p1 ORDER BY StartSurvey", ID, objID)
        End Function
    End Class
End Namespace
