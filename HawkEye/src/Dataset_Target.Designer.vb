Imports System.Data.SqlClient

''' <summary>
''' The typed DataSet of the project database (DataSet_Target in the forms): one typed DataTable for
''' each table the program reads, and in Dataset_TargetTableAdapters one TableAdapter for each.
''' </summary>
<System.ComponentModel.DesignerCategory("code"), System.ComponentModel.ToolboxItem(True)>
Partial Public Class Dataset_Target
    Inherits DataSet

    Public Sub New()
        DataSetName = "Dataset_Target"
        Tables.AddRange(New DataTable() {New AnnotationForCurvesDataTable, New SURVEYSDataTable, New SlotsDataTable, New StructDataTable,
            New TARGETSDataTable, New TARGPOLYDataTable, New TBKTBLTOOLGROUPSDataTable, New TBLBHAHYDINPUTSDataTable, New WinFieldDataTable,
            New WinSURV3DSettingsDataTable, New survinfoDataTable, New tbkCASINGDataTable, New tbkCASING1DataTable, New tblBHAINFODataTable,
            New tblBHAitemsDataTable, New tblDatabaseVersionDataTable, New tblJOBDataTable, New tblJOBUNITSDataTable, New tblProjectsDataTable,
            New tblStructFormationDataTable, New tblWellPathCasingDataTable, New tblWellPlanningDataTable, New tblWellpathFormationDataTable,
            New tbljobcasingDataTable, New tbljobdateDataTable, New tbljobdateitemsDataTable, New tblprojectitemsDataTable,
            New tblLithologyDataTable, New tblProfileDataDataTable})
    End Sub

#Region "Tables"
    Public ReadOnly Property AnnotationForCurves As AnnotationForCurvesDataTable
        Get
            Return Tables("AnnotationForCurves")
        End Get
    End Property
    Public ReadOnly Property SURVEYS As SURVEYSDataTable
        Get
            Return Tables("SURVEYS")
        End Get
    End Property
    Public ReadOnly Property Slots As SlotsDataTable
        Get
            Return Tables("Slots")
        End Get
    End Property
    Public ReadOnly Property Struct As StructDataTable
        Get
            Return Tables("Struct")
        End Get
    End Property
    Public ReadOnly Property TARGETS As TARGETSDataTable
        Get
            Return Tables("TARGETS")
        End Get
    End Property
    Public ReadOnly Property TARGPOLY As TARGPOLYDataTable
        Get
            Return Tables("TARGPOLY")
        End Get
    End Property
    Public ReadOnly Property TBKTBLTOOLGROUPS As TBKTBLTOOLGROUPSDataTable
        Get
            Return Tables("TBKTBLTOOLGROUPS")
        End Get
    End Property
    Public ReadOnly Property TBLBHAHYDINPUTS As TBLBHAHYDINPUTSDataTable
        Get
            Return Tables("TBLBHAHYDINPUTS")
        End Get
    End Property
    Public ReadOnly Property WinField As WinFieldDataTable
        Get
            Return Tables("WinField")
        End Get
    End Property
    Public ReadOnly Property WinSURV3DSettings As WinSURV3DSettingsDataTable
        Get
            Return Tables("WinSURV3DSettings")
        End Get
    End Property
    Public ReadOnly Property survinfo As survinfoDataTable
        Get
            Return Tables("survinfo")
        End Get
    End Property
    Public ReadOnly Property tbkCASING As tbkCASINGDataTable
        Get
            Return Tables("tbkCASING")
        End Get
    End Property
    Public ReadOnly Property tbkCASING1 As tbkCASING1DataTable
        Get
            Return Tables("tbkCASING1")
        End Get
    End Property
    Public ReadOnly Property tblBHAINFO As tblBHAINFODataTable
        Get
            Return Tables("tblBHAINFO")
        End Get
    End Property
    Public ReadOnly Property tblBHAitems As tblBHAitemsDataTable
        Get
            Return Tables("tblBHAitems")
        End Get
    End Property
    Public ReadOnly Property tblDatabaseVersion As tblDatabaseVersionDataTable
        Get
            Return Tables("tblDatabaseVersion")
        End Get
    End Property
    Public ReadOnly Property tblJOB As tblJOBDataTable
        Get
            Return Tables("tblJOB")
        End Get
    End Property
    Public ReadOnly Property tblJOBUNITS As tblJOBUNITSDataTable
        Get
            Return Tables("tblJOBUNITS")
        End Get
    End Property
    Public ReadOnly Property tblProjects As tblProjectsDataTable
        Get
            Return Tables("tblProjects")
        End Get
    End Property
    Public ReadOnly Property tblStructFormation As tblStructFormationDataTable
        Get
            Return Tables("tblStructFormation")
        End Get
    End Property
    Public ReadOnly Property tblWellPathCasing As tblWellPathCasingDataTable
        Get
            Return Tables("tblWellPathCasing")
        End Get
    End Property
    Public ReadOnly Property tblWellPlanning As tblWellPlanningDataTable
        Get
            Return Tables("tblWellPlanning")
        End Get
    End Property
    Public ReadOnly Property tblWellpathFormation As tblWellpathFormationDataTable
        Get
            Return Tables("tblWellpathFormation")
        End Get
    End Property
    Public ReadOnly Property tbljobcasing As tbljobcasingDataTable
        Get
            Return Tables("tbljobcasing")
        End Get
    End Property
    Public ReadOnly Property tbljobdate As tbljobdateDataTable
        Get
            Return Tables("tbljobdate")
        End Get
    End Property
    Public ReadOnly Property tbljobdateitems As tbljobdateitemsDataTable
        Get
            Return Tables("tbljobdateitems")
        End Get
    End Property
    Public ReadOnly Property tblprojectitems As tblprojectitemsDataTable
        Get
            Return Tables("tblprojectitems")
        End Get
    End Property
    Public ReadOnly Property tblLithology As tblLithologyDataTable
        Get
            Return Tables("tblLithology")
        End Get
    End Property
#End Region

#Region "DataTables"
    Public Class AnnotationForCurvesDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("AnnotationForCurves", "AnnotationID+:i,WellID:i,MD:d,Content:s,GeneralData:s,RealAnnotation:i,X:d,Y:d,Z:d")
        End Sub
    End Class

    Public Class SURVEYSDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("SURVEYS", "MD_ID+:i,Well_ID:i,MD:d,Inc:d,AZIMUTH:d,BHANo:i,Type:s,Comment:s,Date:t,TFOMeas:d,ISCWSATYPE:s," &
                       "Covar11:d,Covar22:d,Covar33:d,Covar12:d,Covar13:d,Covar23:d,Leg:d,SurvTie:s")
        End Sub
    End Class

    Public Class SlotsDataTable
        Inherits TypedDataTable(Of SlotsRow)
        Public Sub New()
            MyBase.New("Slots", "Slot_ID+:i,Struct_ID:i,Slot_Name:s,Easting:d,Northing:d,North_Offset:d,East_Offset:d,ELEVATION:d," &
                       "Elevation_Referenced_to:i,GEOMAGNETICS:s,dbl1:d,bln1:b,TypeSlot:i,welluid:s,wellboreuid:s,Convergence:s,Computers_Slot_Name:s", Function(b) New SlotsRow(b))
        End Sub
        Public Function FindBySLOT_ID(ByVal SLOT_ID As Integer) As SlotsRow
            Return FindRow(SLOT_ID)
        End Function
    End Class

    Public Class StructDataTable
        Inherits TypedDataTable(Of StructRow)
        Public Sub New()
            MyBase.New("Struct", "Struct_ID+:i,Field_ID:i,Structure_Name:s,Reference:s,Slot_Reference:i,EASTING:d,NORTHING:d,Struct_Easting:d," &
                       "Struct_Northing:d,Elevation:d,GEOMAGNETICS:s,Comments:s", Function(b) New StructRow(b))
        End Sub
        Public Function FindByStruct_ID(ByVal Struct_ID As Integer) As StructRow
            Return FindRow(Struct_ID)
        End Function
    End Class

    Public Class TARGETSDataTable
        Inherits TypedDataTable(Of TARGETSRow)
        Public Sub New()
            MyBase.New("TARGETS", "TARG_ID+:i,Struct_ID:i,NAME:s,TARGETTYPE:s,SHAPE:s,Easting:d,Northing:d,TVD:d,Circle_Diameter:d,Side_A:d," &
                       "Side_B:d,Xoffset:d,Yoffset:d,Rotation:d,EW:d,NS:d,Subsea:i,Inc:d,Azm:d,RKB_TVD:d,RKB_DIRECTION:d,RKB_DIP:d,VS:d," &
                       "Q_MD:d,Q_DLS:d,Q_TVD:d,Q_INC:d,Q_AZM:d,Q_TFO:d,Color:i,Field1:s,Field2:s,Field3:s,Field5:d,Field6:i,Field10:i,Field12:d," &
                       "Field13:d,Thickness:d,Visible:b,XDir:d,YDir:d,ZDir:d,Translucency:d,Texture_Name:s,Ref_Easting:d,Ref_Northing:d," &
                       "Ref_Slot:i,TVD_Offset:d,ScaleFactor:d,Filename:s,SLOT_Assigned:i,Coord_Type:i,NorthRef:i,TargetRef:i,Polysides:i," &
                       "PolyCoords:s,VerticesCoords:s,DatabaseID:i,Target_ID_Svy:s,SvyFileName:s", Function(b) New TARGETSRow(b))
        End Sub
        Public Function FindByTARG_ID(ByVal TARG_ID As Integer) As TARGETSRow
            Return FindRow(TARG_ID)
        End Function
    End Class

    Public Class TARGPOLYDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("TARGPOLY", "POLY ID+:i,TARG ID:i,ORDER:i,X Point:d,Y Point:d,Z Point:d,Easting:d,Northing:d,ENTTYPE:s,Direction:d," &
                       "Distance:d,Quadrant:i,Deg:i,Min:i,Sec:d,X2:d,Y2:d")
        End Sub
    End Class

    Public Class TBKTBLTOOLGROUPSDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("TBKTBLTOOLGROUPS", "GroupID*:i,Description:s")
        End Sub
    End Class

    Public Class TBLBHAHYDINPUTSDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("TBLBHAHYDINPUTS", "HydID+:i,Job ID:s,BHA #:i,Depth:d,Flowrate:d")
        End Sub
    End Class

    Public Class WinFieldDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("WinField", "Field_ID+:i,Field_Name:s,Linear_Unit1:s,GEOMAGNETICS:s,NorthRef:i,DatabaseID:i,Date_Initiated:t")
        End Sub
    End Class

    Public Class WinSURV3DSettingsDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("WinSURV3DSettings", "ProjectID*:i,IndexWorkCurve:i,IndexProposalCurve:i,OpenedStructures:s,OpenedSlots:s," &
                       "OpenedCurves:s,CameraSetup:s,Field3:s,OpenTargets:s")
        End Sub
    End Class

    Public Class survinfoDataTable
        Inherits TypedDataTable(Of survinfoRow)
        Public Sub New()
            MyBase.New("survinfo", "Well_ID+:i,Slot_ID:i,Wellpath_NAME:s,SurveyType:s,JobNO:s,Feet/Meters:s,TIE_IN_NS:d,TIE_IN_EW:d,TIE_IN_TVD:d," &
                       "EASTING:d,NORTHING:d,ELEVATION:d,AutoCadColor:i,LineType:i,DisplayFlags:i,Label_Flags:i,Label_Frequency:d," &
                       "Magnetic_Declination:d,Method_of_Calculation:i,Subsea:d,Ellipse_Flag:i,Casing_Flag:i,FNLFSL:d,FELFWL:d," &
                       "NorthReference:i,BField:d,Lat:d,MDip:d,VSP:d,MagDate:t,WellCopyID:i,well_id_combined:s,blnOffshore:i,WaterDepth:d," &
                       "blnPlatform:i,blnSubsea:i,WellheadDepth:d,extradata_compass:s,trajectoryuid:s,Settings:s,TargetList:s,MultiNudge:s," &
                       "parent_well_id:i,int1:i,int2:i,text1:s,text2:s,Field1:s,field2:s,Field3:s,Surveys:x", Function(b) New survinfoRow(b))
        End Sub
        Public Function FindByWELL_ID(ByVal WELL_ID As Integer) As survinfoRow
            Return FindRow(WELL_ID)
        End Function
    End Class

    Public Class tbkCASINGDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tbkCASING", "ID1!:i,Size:s,Weight:d,ID:d,OD:d")
        End Sub
    End Class

    Public Class tbkCASING1DataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tbkCASING1", "ID1!:i,Size:s,Weight:d,ID:d,OD:d")
        End Sub
    End Class

    Public Class tblBHAINFODataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tblBHAINFO", "BHAInfoID+:i,job no id:s,BHA #:i")
        End Sub
    End Class

    Public Class tblBHAitemsDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tblBHAitems", "BHAItemID+:i,Job no ID:s,BHA #:i,Item No:i,Serial Number:s,Description:s,ID:d,OD:d,Length:d")
        End Sub
    End Class

    Public Class tblDatabaseVersionDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tblDatabaseVersion", "Version*:i,Field1:s,Field2:s")
        End Sub
    End Class

    Public Class tblJOBDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tblJOB", "Job ID*:s100,Company:s,Location:s,API JOB #:s,Rig Name:s,State/Province:s,County/Parish:s,Country:s,Comment:s,UNUSEDSTR2:s")
        End Sub
        Public Function FindByJob_ID(ByVal Job_ID As String) As DataRow
            Return FindRow(Job_ID)
        End Function
    End Class

    Public Class tblJOBUNITSDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tblJOBUNITS", "UnitID+:i,Job ID:s,Measurement:s,Unit:s")
        End Sub
    End Class

    Public Class tblProjectsDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tblProjects", "ProjectID+:i,FieldID:i,Project_Name:s,Project_Type:s,Operator_Company_Name:s,Service_Company:s,Comments:s," &
                       "Description:s,Date_Initiated:t,NorthRef:i,LenUnit:i,GEOMAGNETICS:s,Field2:s,Field4:i,Field5:s,Field6:i,LastStructure:i," &
                       "LastDrillingSite:i,LastPlotName:s,RulesetName:s,OriginEasting:d,OriginNorthing:d,RefTVDToMSL:d,blnUsingRefSlot:b,BinaryField:x")
        End Sub
    End Class

    Public Class tblStructFormationDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tblStructFormation", FormationColumns)
        End Sub
    End Class

    Friend Const FormationColumns As String = "FormID+:i,Struct_ID:i,Name:s,Top:d,Bottom:d,Pattern:s,Description:s,Dip_Angle:d,Dip_Direction:d," &
                                               "Depth_Type:i,PointsData:s,Lith_Type:s,CasingSize:s,CasingOffset:d"

    Public Class tblWellPathCasingDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tblWellPathCasing", "CasingID+:i,Well_ID:i,JobID:s,Size:s,Weight:d,ID:d,OD:d,ID mm:d,OD mm:d,Weight Kg/m:d,Top Depth:d," &
                       "Set Depth:d,Color:i,Depth_Flag:i,Comment:s,extra_data:s,assembly_id:s,Run_After_BHA_No:i")
        End Sub
    End Class

    Public Class tblWellPlanningDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tblWellPlanning", "PlanID+:i,WELLID:i,IndexRow:i,ProjectionType:s,MD:d,Inc:d,Azm:d,TVD:d,NS:d,EW:d,DLS:d,DeltaMD:d," &
                       "Easting:d,Northing:d,TargetID:i,ProjectionData:s,ExtraData:s")
        End Sub
    End Class

    Public Class tblWellpathFormationDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tblWellpathFormation", FormationColumns)
        End Sub
    End Class

    Public Class tbljobcasingDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tbljobcasing", "CasingID+:i,Job ID:s,Size:s,Weight:d,ID:d,OD:d,Top Depth:d,Set Depth:d,Color:i,Depth_Flag:i,Run_After_BHA_No:i")
        End Sub
    End Class

    Public Class tbljobdateDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tbljobdate", "JobDateID+:i,Job ID:s")
        End Sub
    End Class

    Public Class tbljobdateitemsDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tbljobdateitems", "JobDateItemID+:i,Job ID:s")
        End Sub
    End Class

    Public Class tblprojectitemsDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tblprojectitems", "ItemID+:i,ProjectID:i,StructID:i,FieldID:i,ItemName:s")
        End Sub
    End Class

    Public Class tblLithologyDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tblLithology", "LithologyID+:i,LithologyName:s,Family:s,Description:s,ImageFile:s")
        End Sub
    End Class

    Public Class tblProfileDataDataTable
        Inherits TypedDataTable(Of DataRow)
        Public Sub New()
            MyBase.New("tblProfileData", "")
        End Sub
    End Class
#End Region

#Region "Rows"
    Public Class TARGETSRow
        Inherits DataRow
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Public Property Circle_Diameter As Double
            Get
                Return Me("Circle_Diameter")
            End Get
            Set(ByVal value As Double)
                Me("Circle_Diameter") = value
            End Set
        End Property
        Public Property Color As Integer
            Get
                Return Me("Color")
            End Get
            Set(ByVal value As Integer)
                Me("Color") = value
            End Set
        End Property
        Public Property EW As Double
            Get
                Return Me("EW")
            End Get
            Set(ByVal value As Double)
                Me("EW") = value
            End Set
        End Property
        Public Property Easting As Double
            Get
                Return Me("Easting")
            End Get
            Set(ByVal value As Double)
                Me("Easting") = value
            End Set
        End Property
        Public Property Field1 As String
            Get
                Return Me("Field1")
            End Get
            Set(ByVal value As String)
                Me("Field1") = value
            End Set
        End Property
        Public Property Field10 As Integer
            Get
                Return Me("Field10")
            End Get
            Set(ByVal value As Integer)
                Me("Field10") = value
            End Set
        End Property
        Public Property Field12 As Double
            Get
                Return Me("Field12")
            End Get
            Set(ByVal value As Double)
                Me("Field12") = value
            End Set
        End Property
        Public Property Field13 As Double
            Get
                Return Me("Field13")
            End Get
            Set(ByVal value As Double)
                Me("Field13") = value
            End Set
        End Property
        Public Property Field2 As String
            Get
                Return Me("Field2")
            End Get
            Set(ByVal value As String)
                Me("Field2") = value
            End Set
        End Property
        Public Property Field3 As String
            Get
                Return Me("Field3")
            End Get
            Set(ByVal value As String)
                Me("Field3") = value
            End Set
        End Property
        Public Property Field5 As Double
            Get
                Return Me("Field5")
            End Get
            Set(ByVal value As Double)
                Me("Field5") = value
            End Set
        End Property
        Public Property Field6 As Integer
            Get
                Return Me("Field6")
            End Get
            Set(ByVal value As Integer)
                Me("Field6") = value
            End Set
        End Property
        Public Property NAME As String
            Get
                Return Me("NAME")
            End Get
            Set(ByVal value As String)
                Me("NAME") = value
            End Set
        End Property
        Public Property NS As Double
            Get
                Return Me("NS")
            End Get
            Set(ByVal value As Double)
                Me("NS") = value
            End Set
        End Property
        Public Property Northing As Double
            Get
                Return Me("Northing")
            End Get
            Set(ByVal value As Double)
                Me("Northing") = value
            End Set
        End Property
        Public Property Polysides As Integer
            Get
                Return Me("Polysides")
            End Get
            Set(ByVal value As Integer)
                Me("Polysides") = value
            End Set
        End Property
        Public Property RKB_DIP As Double
            Get
                Return Me("RKB_DIP")
            End Get
            Set(ByVal value As Double)
                Me("RKB_DIP") = value
            End Set
        End Property
        Public Property RKB_DIRECTION As Double
            Get
                Return Me("RKB_DIRECTION")
            End Get
            Set(ByVal value As Double)
                Me("RKB_DIRECTION") = value
            End Set
        End Property
        Public Property RKB_TVD As Double
            Get
                Return Me("RKB_TVD")
            End Get
            Set(ByVal value As Double)
                Me("RKB_TVD") = value
            End Set
        End Property
        Public Property Rotation As Double
            Get
                Return Me("Rotation")
            End Get
            Set(ByVal value As Double)
                Me("Rotation") = value
            End Set
        End Property
        Public Property SHAPE As String
            Get
                Return Me("SHAPE")
            End Get
            Set(ByVal value As String)
                Me("SHAPE") = value
            End Set
        End Property
        Public Property SLOT_Assigned As Integer
            Get
                Return Me("SLOT_Assigned")
            End Get
            Set(ByVal value As Integer)
                Me("SLOT_Assigned") = value
            End Set
        End Property
        Public Property Side_A As Double
            Get
                Return Me("Side_A")
            End Get
            Set(ByVal value As Double)
                Me("Side_A") = value
            End Set
        End Property
        Public Property Side_B As Double
            Get
                Return Me("Side_B")
            End Get
            Set(ByVal value As Double)
                Me("Side_B") = value
            End Set
        End Property
        Public Property Struct_ID As Integer
            Get
                Return Me("Struct_ID")
            End Get
            Set(ByVal value As Integer)
                Me("Struct_ID") = value
            End Set
        End Property
        Public Property Subsea As Integer
            Get
                Return Me("Subsea")
            End Get
            Set(ByVal value As Integer)
                Me("Subsea") = value
            End Set
        End Property
        Public Property TARGETTYPE As String
            Get
                Return Me("TARGETTYPE")
            End Get
            Set(ByVal value As String)
                Me("TARGETTYPE") = value
            End Set
        End Property
        Public Property TARG_ID As Integer
            Get
                Return Me("TARG_ID")
            End Get
            Set(ByVal value As Integer)
                Me("TARG_ID") = value
            End Set
        End Property
        Public Property TVD As Double
            Get
                Return Me("TVD")
            End Get
            Set(ByVal value As Double)
                Me("TVD") = value
            End Set
        End Property
        Public Property TVD_Offset As Double
            Get
                Return Me("TVD_Offset")
            End Get
            Set(ByVal value As Double)
                Me("TVD_Offset") = value
            End Set
        End Property
        Public Property Texture_Name As String
            Get
                Return Me("Texture_Name")
            End Get
            Set(ByVal value As String)
                Me("Texture_Name") = value
            End Set
        End Property
        Public Property Thickness As Double
            Get
                Return Me("Thickness")
            End Get
            Set(ByVal value As Double)
                Me("Thickness") = value
            End Set
        End Property
        Public Property Translucency As Double
            Get
                Return Me("Translucency")
            End Get
            Set(ByVal value As Double)
                Me("Translucency") = value
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return Me("Visible")
            End Get
            Set(ByVal value As Boolean)
                Me("Visible") = value
            End Set
        End Property
        Public Property VS As Double
            Get
                Return Me("VS")
            End Get
            Set(ByVal value As Double)
                Me("VS") = value
            End Set
        End Property
        Public Property Xoffset As Double
            Get
                Return Me("Xoffset")
            End Get
            Set(ByVal value As Double)
                Me("Xoffset") = value
            End Set
        End Property
        Public Property Yoffset As Double
            Get
                Return Me("Yoffset")
            End Get
            Set(ByVal value As Double)
                Me("Yoffset") = value
            End Set
        End Property
    End Class

    Public Class SlotsRow
        Inherits DataRow
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Public Property Slot_Name As String
            Get
                Return Me("Slot_Name")
            End Get
            Set(ByVal value As String)
                Me("Slot_Name") = value
            End Set
        End Property
    End Class

    Public Class StructRow
        Inherits DataRow
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Public Property Structure_Name As String
            Get
                Return Me("Structure_Name")
            End Get
            Set(ByVal value As String)
                Me("Structure_Name") = value
            End Set
        End Property
        Public Property EASTING As Double
            Get
                Return Me("EASTING")
            End Get
            Set(ByVal value As Double)
                Me("EASTING") = value
            End Set
        End Property
        Public Property NORTHING As Double
            Get
                Return Me("NORTHING")
            End Get
            Set(ByVal value As Double)
                Me("NORTHING") = value
            End Set
        End Property
    End Class

    Public Class survinfoRow
        Inherits DataRow
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Public Property Surveys As Byte()
            Get
                Return Me("Surveys")
            End Get
            Set(ByVal value As Byte())
                Me("Surveys") = value
            End Set
        End Property
    End Class
#End Region
End Class

''' <summary>
''' Shared base of the typed DataTables: the columns come from a list "Name:type,..." where the type
''' is i (Integer), d (Double), s (String; sN at most N characters), t (Date), b (Boolean) or x (Byte()); a name ending in *
''' is part of the primary key, one ending in + is a key the database numbers (an identity), one ending in
''' ! is a key in the database only, which the program sets after adding the row.
''' </summary>
Public Class TypedDataTable(Of TRow As DataRow)
    Inherits TypedTableBase(Of TRow)
    Private ReadOnly MakeRow As Func(Of DataRowBuilder, TRow)

    Protected Sub New(ByVal name As String, ByVal columnList As String, Optional ByVal makeRow As Func(Of DataRowBuilder, TRow) = Nothing)
        TableName = name
        Me.MakeRow = makeRow
        Dim keys As New List(Of DataColumn)
        For Each item As String In columnList.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim parts() As String = item.Trim.Split(":"c)
            Dim col As DataColumn = Columns.Add(parts(0).TrimEnd("*"c, "+"c, "!"c), ColumnType(parts(1)))
            ' Text columns are as long as the file's (sN: N characters, s: NVARCHAR(MAX)).
            If col.DataType Is GetType(String) Then col.MaxLength = If(parts(1).Length > 1, CInt(parts(1).Substring(1)), Integer.MaxValue)
            If parts(0).EndsWith("+") Then
                col.AutoIncrement = True : col.AutoIncrementSeed = -1 : col.AutoIncrementStep = -1
            End If
            If parts(0).EndsWith("+") OrElse parts(0).EndsWith("*") Then keys.Add(col)
        Next
        PrimaryKey = keys.ToArray
    End Sub

    Private Shared Function ColumnType(ByVal code As String) As Type
        Select Case code
            Case "i" : Return GetType(Integer)
            Case "d" : Return GetType(Double)
            Case "t" : Return GetType(Date)
            Case "b" : Return GetType(Boolean)
            Case "x" : Return GetType(Byte())
            Case Else : Return GetType(String)
        End Select
    End Function

    Default Public ReadOnly Property Item(ByVal index As Integer) As TRow
        Get
            Return Rows(index)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Rows.Count
        End Get
    End Property

    Protected Function FindRow(ByVal ParamArray keys() As Object) As TRow
        Return Rows.Find(keys)
    End Function

    Protected Overrides Function GetRowType() As Type
        Return GetType(TRow)
    End Function

    Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
        If MakeRow Is Nothing Then Return MyBase.NewRowFromBuilder(builder)
        Return MakeRow(builder)
    End Function
End Class

''' <summary>
''' Shared base of the TableAdapters: reads a table with SELECT * (and the WHERE or ORDER BY of a
''' named query, its values passed as @p0, @p1, ...) and writes the changes back through commands
''' that SqlCommandBuilder derives from the table's primary key.
''' </summary>
Public Class TypedTableAdapter
    Inherits System.ComponentModel.Component
    Private ReadOnly TableName As String
    Private ReadOnly DefaultOrder As String
    Private ReadOnly DefaultConnectString As Func(Of String)
    Private _connection As SqlConnection

    Public Property ClearBeforeFill As Boolean = True

    Protected Sub New(ByVal tableName As String, ByVal connectString As Func(Of String), Optional ByVal order As String = "")
        Me.TableName = tableName
        Me.DefaultConnectString = connectString
        DefaultOrder = order
    End Sub

    Public Property Connection As SqlConnection
        Get
            If _connection Is Nothing Then _connection = New SqlConnection(DefaultConnectString())
            Return _connection
        End Get
        Set(ByVal value As SqlConnection)
            _connection = value
        End Set
    End Property

    Private ReadOnly Property SelectText As String
        Get
            Return "SELECT * FROM [" & TableName & "] "
        End Get
    End Property

    Public Function Fill(ByVal dataTable As DataTable) As Integer
        Return FillWhere(dataTable, DefaultOrder)
    End Function

    Protected Function FillWhere(ByVal dataTable As DataTable, ByVal condition As String, ByVal ParamArray values() As Object) As Integer
        Dim command As New SqlCommand(SelectText & condition, Connection)
        For i As Integer = 0 To values.Length - 1
            command.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
        Next
        If ClearBeforeFill Then dataTable.Clear()
        Return New SqlDataAdapter(command).Fill(dataTable)
    End Function

    Protected Function Scalar(ByVal query As String) As Integer?
        Dim command As New SqlCommand(query, Connection)
        Dim wasClosed As Boolean = Connection.State = ConnectionState.Closed
        If wasClosed Then Connection.Open()
        Try
            Dim value As Object = command.ExecuteScalar
            If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            Return CInt(value)
        Finally
            If wasClosed Then Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' The write commands, derived from the table's key; a key the database numbers is read back into
    ''' each inserted row.
    ''' </summary>
    Private Function Writer(ByVal table As DataTable) As SqlDataAdapter
        Dim adapter As New SqlDataAdapter(SelectText, Connection)
        Using builder As New SqlCommandBuilder(adapter)
            builder.ConflictOption = ConflictOption.OverwriteChanges
            adapter.InsertCommand = builder.GetInsertCommand.Clone
            adapter.UpdateCommand = builder.GetUpdateCommand.Clone
            adapter.DeleteCommand = builder.GetDeleteCommand.Clone
        End Using
        Dim key() As DataColumn = table.PrimaryKey
        If key.Length = 1 AndAlso key(0).AutoIncrement Then
            adapter.InsertCommand.CommandText &= "; SELECT CAST(SCOPE_IDENTITY() AS INT) AS [" & key(0).ColumnName & "]"
            adapter.InsertCommand.UpdatedRowSource = UpdateRowSource.FirstReturnedRecord
        End If
        Return adapter
    End Function

    Public Function Update(ByVal dataTable As DataTable) As Integer
        Return Writer(dataTable).Update(dataTable)
    End Function

    Public Function Update(ByVal dataRow As DataRow) As Integer
        Return Update(New DataRow() {dataRow})
    End Function

    Public Function Update(ByVal dataRows() As DataRow) As Integer
        If dataRows.Length = 0 Then Return 0
        Return Writer(dataRows(0).Table).Update(dataRows)
    End Function
End Class

Namespace Dataset_TargetTableAdapters
    ''' <summary>The adapters of Dataset_Target work on the project database, GeneralModule.ConnectString.</summary>
    Public Class TargetTableAdapter
        Inherits TypedTableAdapter
        Protected Sub New(ByVal tableName As String, Optional ByVal order As String = "")
            MyBase.New(tableName, Function() GeneralModule.ConnectString, order)
        End Sub
        Protected Const InProject As String = "IN (SELECT StructID FROM tblProjectItems WHERE ProjectID = @p0)"
    End Class

    Public Class AnnotationForCurvesTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("AnnotationForCurves")
        End Sub
    End Class

    Public Class SURVEYSTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("SURVEYS", "ORDER BY Well_ID, MD")
        End Sub
        Public Function FillByWellID(ByVal dataTable As DataTable, ByVal Well_ID As Object) As Integer
            Return FillWhere(dataTable, "WHERE Well_ID = @p0 ORDER BY MD", Well_ID)
        End Function
    End Class

    Public Class SlotsTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("Slots")
        End Sub
        Public Function FillBySlot_ID(ByVal dataTable As DataTable, ByVal Slot_ID As Object) As Integer
            Return FillWhere(dataTable, "WHERE Slot_ID = @p0", Slot_ID)
        End Function
        Public Function FillByStruct_ID(ByVal dataTable As DataTable, ByVal Struct_ID As Object) As Integer
            Return FillWhere(dataTable, "WHERE Struct_ID = @p0 ORDER BY Slot_ID", Struct_ID)
        End Function
        Public Function FillByProjectID(ByVal dataTable As DataTable, ByVal ProjectID As Object) As Integer
            Return FillWhere(dataTable, "WHERE Struct_ID " & InProject & " ORDER BY Slot_ID", ProjectID)
        End Function
        Public Function GetMaxID() As Integer?
            Return Scalar("SELECT MAX(Slot_ID) FROM Slots")
        End Function
    End Class

    Public Class StructTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("Struct")
        End Sub
        Public Function FillByStruct_ID(ByVal dataTable As DataTable, ByVal Struct_ID As Object) As Integer
            Return FillWhere(dataTable, "WHERE Struct_ID = @p0", Struct_ID)
        End Function
        Public Function FillByProjectID(ByVal dataTable As DataTable, ByVal ProjectID As Object) As Integer
            Return FillWhere(dataTable, "WHERE Struct_ID " & InProject & " ORDER BY Struct_ID", ProjectID)
        End Function
        Public Function FillByComments(ByVal dataTable As DataTable, ByVal Comments As Object) As Integer
            Return FillWhere(dataTable, "WHERE Comments = @p0", Comments)
        End Function
        Public Function GetMaxID() As Integer?
            Return Scalar("SELECT MAX(Struct_ID) FROM Struct")
        End Function
    End Class

    Public Class TARGETSTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("TARGETS")
        End Sub
        Public Function FillByStruct_ID(ByVal dataTable As DataTable, ByVal Struct_ID As Object) As Integer
            Return FillWhere(dataTable, "WHERE Struct_ID = @p0 ORDER BY TARG_ID", Struct_ID)
        End Function
        Public Function FillByProjectID(ByVal dataTable As DataTable, ByVal ProjectID As Object) As Integer
            Return FillWhere(dataTable, "WHERE Struct_ID " & InProject & " ORDER BY TARG_ID", ProjectID)
        End Function
        Public Function FillByField2(ByVal dataTable As DataTable, ByVal Field2 As Object) As Integer
            Return FillWhere(dataTable, "WHERE Field2 = @p0", Field2)
        End Function
        Public Function GetMaxTarg_ID() As Integer?
            Return Scalar("SELECT MAX(TARG_ID) FROM TARGETS")
        End Function
    End Class

    Public Class TARGPOLYTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("TARGPOLY")
        End Sub
        Public Function FillByTargIDAsc(ByVal dataTable As DataTable, ByVal TARG_ID As Object) As Integer
            Return FillWhere(dataTable, "WHERE [TARG ID] = @p0 ORDER BY [ORDER] ASC", TARG_ID)
        End Function
    End Class

    Public Class TBKTBLTOOLGROUPSTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("TBKTBLTOOLGROUPS")
        End Sub
    End Class

    Public Class TBLBHAHYDINPUTSTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("TBLBHAHYDINPUTS")
        End Sub
        Public Function FillByJobIDAndBHANo(ByVal dataTable As DataTable, ByVal Job_ID As Object, ByVal BHA_No As Object) As Integer
            Return FillWhere(dataTable, "WHERE [Job ID] = @p0 AND [BHA #] = @p1 ORDER BY Depth", Job_ID, BHA_No)
        End Function
    End Class

    Public Class WinFieldTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("WinField", "ORDER BY Field_ID")
        End Sub
        Public Function GetMaxID() As Integer?
            Return Scalar("SELECT MAX(Field_ID) FROM WinField")
        End Function
    End Class

    Public Class WinSURV3DSettingsTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("WinSURV3DSettings")
        End Sub
    End Class

    Public Class survinfoTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("survinfo", "ORDER BY Well_ID")
        End Sub
        Public Function FillByWellID(ByVal dataTable As DataTable, ByVal Well_ID As Object) As Integer
            Return FillWhere(dataTable, "WHERE Well_ID = @p0", Well_ID)
        End Function
        Public Function FillByWellIDCombined(ByVal dataTable As DataTable, ByVal well_id_combined As Object) As Integer
            Return FillWhere(dataTable, "WHERE well_id_combined = @p0", well_id_combined)
        End Function
        Public Function FillByProjectID(ByVal dataTable As DataTable, ByVal ProjectID As Object) As Integer
            Return FillWhere(dataTable, "WHERE Slot_ID IN (SELECT Slot_ID FROM Slots WHERE Struct_ID " & InProject & ") ORDER BY Well_ID", ProjectID)
        End Function
    End Class

    Public Class tbkCASINGTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tbkCASING", "ORDER BY ID1")
        End Sub
        Public Function FillBySize(ByVal dataTable As DataTable) As Integer
            Return FillWhere(dataTable, "ORDER BY Size, Weight")
        End Function
    End Class

    Public Class tbkCASING1TableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tbkCASING", "ORDER BY ID1")
        End Sub
        Public Function FillBySizeWeight(ByVal dataTable As DataTable, ByVal Size As Object, ByVal Weight As Object) As Integer
            Return FillWhere(dataTable, "WHERE Size = @p0 AND Weight = @p1", Size, Weight)
        End Function
    End Class

    Public Class tblBHAINFOTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tblBHAINFO")
        End Sub
    End Class

    Public Class tblBHAitemsTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tblBHAitems", "ORDER BY [Job no ID], [BHA #], [Item No]")
        End Sub
        Public Function FillByJobNoAndBHANo(ByVal dataTable As DataTable, ByVal Job_no_ID As Object, ByVal BHA_No As Object) As Integer
            Return FillWhere(dataTable, "WHERE [Job no ID] = @p0 AND [BHA #] = @p1 ORDER BY [Item No]", Job_no_ID, BHA_No)
        End Function
    End Class

    Public Class tblDatabaseVersionTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tblDatabaseVersion", "ORDER BY Version")
        End Sub
    End Class

    Public Class tblJOBTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tblJOB", "ORDER BY [Job ID]")
        End Sub
        Public Function FillByJobID(ByVal dataTable As DataTable, ByVal Job_ID As Object) As Integer
            Return FillWhere(dataTable, "WHERE [Job ID] = @p0", Job_ID)
        End Function
    End Class

    Public Class tblJOBUNITSTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tblJOBUNITS")
        End Sub
        Public Function FillByJobID(ByVal dataTable As DataTable, ByVal Job_ID As Object) As Integer
            Return FillWhere(dataTable, "WHERE [Job ID] = @p0", Job_ID)
        End Function
    End Class

    Public Class tblProjectsTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tblProjects", "ORDER BY ProjectID")
        End Sub
        Public Function FillByProjectID(ByVal dataTable As DataTable, ByVal ProjectID As Object) As Integer
            Return FillWhere(dataTable, "WHERE ProjectID = @p0", ProjectID)
        End Function
        Public Function FillByFieldID(ByVal dataTable As DataTable, ByVal FieldID As Object) As Integer
            Return FillWhere(dataTable, "WHERE FieldID = @p0 ORDER BY ProjectID", FieldID)
        End Function
        Public Function GetMaxID() As Integer?
            Return Scalar("SELECT MAX(ProjectID) FROM tblProjects")
        End Function
    End Class

    Public Class tblStructFormationTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tblStructFormation")
        End Sub
        Public Function FillByStructID(ByVal dataTable As DataTable, ByVal Struct_ID As Object) As Integer
            Return FillWhere(dataTable, "WHERE Struct_ID = @p0 ORDER BY [Top]", Struct_ID)
        End Function
    End Class

    Public Class tblWellPathCasingTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tblWellPathCasing")
        End Sub
        Public Function FillByWellID(ByVal dataTable As DataTable, ByVal Well_ID As Object) As Integer
            Return FillWhere(dataTable, "WHERE Well_ID = @p0 ORDER BY CasingID", Well_ID)
        End Function
    End Class

    Public Class tblWellPlanningTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tblWellPlanning")
        End Sub
        Public Function FillByWellID(ByVal dataTable As DataTable, ByVal WELLID As Object) As Integer
            Return FillWhere(dataTable, "WHERE WELLID = @p0 ORDER BY PlanID", WELLID)
        End Function
    End Class

    ''' <summary>tblWellpathFormation keeps the well's ID in its Struct_ID column.</summary>
    Public Class tblWellpathFormationTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tblWellpathFormation")
        End Sub
        Public Function FillByWellID(ByVal dataTable As DataTable, ByVal WellID As Object) As Integer
            Return FillWhere(dataTable, "WHERE Struct_ID = @p0 ORDER BY FormID", WellID)
        End Function
        Public Function FillByWellID_Eu(ByVal dataTable As DataTable, ByVal WellID As Object) As Integer
            Return FillWhere(dataTable, "WHERE Struct_ID = @p0 ORDER BY [Top]", WellID)
        End Function
    End Class

    Public Class tbljobcasingTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tbljobcasing")
        End Sub
        Public Function FillByJobID(ByVal dataTable As DataTable, ByVal Job_ID As Object) As Integer
            Return FillWhere(dataTable, "WHERE [Job ID] = @p0 ORDER BY CasingID", Job_ID)
        End Function
    End Class

    Public Class tbljobdateTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tbljobdate")
        End Sub
    End Class

    Public Class tbljobdateitemsTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tbljobdateitems")
        End Sub
    End Class

    Public Class tblprojectitemsTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tblprojectitems")
        End Sub
    End Class

    Public Class tblLithologyTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tblLithology")
        End Sub
        Public Function FillByFamilyAndLithologyName(ByVal dataTable As DataTable, ByVal Family As Object, ByVal LithologyName As Object) As Integer
            Return FillWhere(dataTable, "WHERE Family = @p0 AND LithologyName = @p1", Family, LithologyName)
        End Function
    End Class

    Public Class tblJobPumpsHydraulicsTableAdapter
        Inherits TargetTableAdapter
        Public Sub New()
            MyBase.New("tblJobPumpsHydraulics")
        End Sub
    End Class
End Namespace
