-- Schema of the tables that HawkEye's typed DataSets read and write, made from the column lists in
-- Dataset_Target.Designer.vb, RTDataSet.Designer.vb and ISCWSADataSet.Designer.vb. Each section
-- goes into its own SQL Server database: run this script with sqlcmd in each of them (a table that
-- a database does not use stays empty there).
SET NOCOUNT ON;
GO


-- Database: project

CREATE TABLE [dbo].[AnnotationForCurves] (
    [AnnotationID] INT IDENTITY(1,1) NOT NULL,
    [WellID] INT NULL,
    [MD] FLOAT NULL,
    [Content] NVARCHAR(MAX) NULL,
    [GeneralData] NVARCHAR(MAX) NULL,
    [RealAnnotation] INT NULL,
    [X] FLOAT NULL,
    [Y] FLOAT NULL,
    [Z] FLOAT NULL,
    CONSTRAINT [PK_AnnotationForCurves] PRIMARY KEY ([AnnotationID])
);
GO

CREATE TABLE [dbo].[SURVEYS] (
    [MD_ID] INT IDENTITY(1,1) NOT NULL,
    [Well_ID] INT NULL,
    [MD] FLOAT NULL,
    [Inc] FLOAT NULL,
    [AZIMUTH] FLOAT NULL,
    [BHANo] INT NULL,
    [Type] NVARCHAR(MAX) NULL,
    [Comment] NVARCHAR(MAX) NULL,
    [Date] DATETIME NULL,
    [TFOMeas] FLOAT NULL,
    [ISCWSATYPE] NVARCHAR(MAX) NULL,
    [Covar11] FLOAT NULL,
    [Covar22] FLOAT NULL,
    [Covar33] FLOAT NULL,
    [Covar12] FLOAT NULL,
    [Covar13] FLOAT NULL,
    [Covar23] FLOAT NULL,
    [Leg] FLOAT NULL,
    [SurvTie] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_SURVEYS] PRIMARY KEY ([MD_ID])
);
GO

CREATE TABLE [dbo].[Slots] (
    [Slot_ID] INT IDENTITY(1,1) NOT NULL,
    [Struct_ID] INT NULL,
    [Slot_Name] NVARCHAR(MAX) NULL,
    [Easting] FLOAT NULL,
    [Northing] FLOAT NULL,
    [North_Offset] FLOAT NULL,
    [East_Offset] FLOAT NULL,
    [ELEVATION] FLOAT NULL,
    [Elevation_Referenced_to] INT NULL,
    [GEOMAGNETICS] NVARCHAR(MAX) NULL,
    [dbl1] FLOAT NULL,
    [bln1] BIT NULL,
    [TypeSlot] INT NULL,
    [welluid] NVARCHAR(MAX) NULL,
    [wellboreuid] NVARCHAR(MAX) NULL,
    [Convergence] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_Slots] PRIMARY KEY ([Slot_ID])
);
GO

CREATE TABLE [dbo].[Struct] (
    [Struct_ID] INT IDENTITY(1,1) NOT NULL,
    [Field_ID] INT NULL,
    [Structure_Name] NVARCHAR(MAX) NULL,
    [Reference] NVARCHAR(MAX) NULL,
    [Slot_Reference] INT NULL,
    [EASTING] FLOAT NULL,
    [NORTHING] FLOAT NULL,
    [Struct_Easting] FLOAT NULL,
    [Struct_Northing] FLOAT NULL,
    [Elevation] FLOAT NULL,
    [GEOMAGNETICS] NVARCHAR(MAX) NULL,
    [Comments] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_Struct] PRIMARY KEY ([Struct_ID])
);
GO

CREATE TABLE [dbo].[TARGETS] (
    [TARG_ID] INT IDENTITY(1,1) NOT NULL,
    [Struct_ID] INT NULL,
    [NAME] NVARCHAR(MAX) NULL,
    [TARGETTYPE] NVARCHAR(MAX) NULL,
    [SHAPE] NVARCHAR(MAX) NULL,
    [Easting] FLOAT NULL,
    [Northing] FLOAT NULL,
    [TVD] FLOAT NULL,
    [Circle_Diameter] FLOAT NULL,
    [Side_A] FLOAT NULL,
    [Side_B] FLOAT NULL,
    [Xoffset] FLOAT NULL,
    [Yoffset] FLOAT NULL,
    [Rotation] FLOAT NULL,
    [EW] FLOAT NULL,
    [NS] FLOAT NULL,
    [Subsea] INT NULL,
    [Inc] FLOAT NULL,
    [Azm] FLOAT NULL,
    [RKB_TVD] FLOAT NULL,
    [RKB_DIRECTION] FLOAT NULL,
    [RKB_DIP] FLOAT NULL,
    [VS] FLOAT NULL,
    [Q_MD] FLOAT NULL,
    [Q_DLS] FLOAT NULL,
    [Q_TVD] FLOAT NULL,
    [Q_INC] FLOAT NULL,
    [Q_AZM] FLOAT NULL,
    [Q_TFO] FLOAT NULL,
    [Color] INT NULL,
    [Field1] NVARCHAR(MAX) NULL,
    [Field2] NVARCHAR(MAX) NULL,
    [Field3] NVARCHAR(MAX) NULL,
    [Field5] FLOAT NULL,
    [Field6] INT NULL,
    [Field10] INT NULL,
    [Field12] FLOAT NULL,
    [Field13] FLOAT NULL,
    [Thickness] FLOAT NULL,
    [Visible] BIT NULL,
    [XDir] FLOAT NULL,
    [YDir] FLOAT NULL,
    [ZDir] FLOAT NULL,
    [Translucency] FLOAT NULL,
    [Texture_Name] NVARCHAR(MAX) NULL,
    [Ref_Easting] FLOAT NULL,
    [Ref_Northing] FLOAT NULL,
    [Ref_Slot] INT NULL,
    [TVD_Offset] FLOAT NULL,
    [ScaleFactor] FLOAT NULL,
    [Filename] NVARCHAR(MAX) NULL,
    [SLOT_Assigned] INT NULL,
    [Coord_Type] INT NULL,
    [NorthRef] INT NULL,
    [TargetRef] INT NULL,
    [Polysides] INT NULL,
    [PolyCoords] NVARCHAR(MAX) NULL,
    [VerticesCoords] NVARCHAR(MAX) NULL,
    [DatabaseID] INT NULL,
    [Target_ID_Svy] NVARCHAR(MAX) NULL,
    [SvyFileName] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_TARGETS] PRIMARY KEY ([TARG_ID])
);
GO

CREATE TABLE [dbo].[TARGPOLY] (
    [POLY ID] INT IDENTITY(1,1) NOT NULL,
    [TARG ID] INT NULL,
    [ORDER] INT NULL,
    [X Point] FLOAT NULL,
    [Y Point] FLOAT NULL,
    [Z Point] FLOAT NULL,
    [Easting] FLOAT NULL,
    [Northing] FLOAT NULL,
    [ENTTYPE] NVARCHAR(MAX) NULL,
    [Direction] FLOAT NULL,
    [Distance] FLOAT NULL,
    [Quadrant] INT NULL,
    [Deg] INT NULL,
    [Min] INT NULL,
    [Sec] FLOAT NULL,
    [X2] FLOAT NULL,
    [Y2] FLOAT NULL,
    CONSTRAINT [PK_TARGPOLY] PRIMARY KEY ([POLY ID])
);
GO

CREATE TABLE [dbo].[TBKTBLTOOLGROUPS] (
    [GroupID] INT NOT NULL,
    [Description] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_TBKTBLTOOLGROUPS] PRIMARY KEY ([GroupID])
);
GO

CREATE TABLE [dbo].[TBLBHAHYDINPUTS] (
    [HydID] INT IDENTITY(1,1) NOT NULL,
    [Job ID] NVARCHAR(MAX) NULL,
    [BHA #] INT NULL,
    [Depth] FLOAT NULL,
    [Flowrate] FLOAT NULL,
    CONSTRAINT [PK_TBLBHAHYDINPUTS] PRIMARY KEY ([HydID])
);
GO

CREATE TABLE [dbo].[WinField] (
    [Field_ID] INT IDENTITY(1,1) NOT NULL,
    [Field_Name] NVARCHAR(MAX) NULL,
    [Linear_Unit1] NVARCHAR(MAX) NULL,
    [GEOMAGNETICS] NVARCHAR(MAX) NULL,
    [NorthRef] INT NULL,
    [DatabaseID] INT NULL,
    [Date_Initiated] DATETIME NULL,
    CONSTRAINT [PK_WinField] PRIMARY KEY ([Field_ID])
);
GO

CREATE TABLE [dbo].[WinSURV3DSettings] (
    [ProjectID] INT NOT NULL,
    [IndexWorkCurve] INT NULL,
    [IndexProposalCurve] INT NULL,
    [OpenedStructures] NVARCHAR(MAX) NULL,
    [OpenedSlots] NVARCHAR(MAX) NULL,
    [OpenedCurves] NVARCHAR(MAX) NULL,
    [CameraSetup] NVARCHAR(MAX) NULL,
    [Field3] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_WinSURV3DSettings] PRIMARY KEY ([ProjectID])
);
GO

CREATE TABLE [dbo].[survinfo] (
    [Well_ID] INT IDENTITY(1,1) NOT NULL,
    [Slot_ID] INT NULL,
    [Wellpath_NAME] NVARCHAR(MAX) NULL,
    [SurveyType] NVARCHAR(MAX) NULL,
    [JobNO] NVARCHAR(MAX) NULL,
    [Feet/Meters] NVARCHAR(MAX) NULL,
    [TIE_IN_NS] FLOAT NULL,
    [TIE_IN_EW] FLOAT NULL,
    [TIE_IN_TVD] FLOAT NULL,
    [EASTING] FLOAT NULL,
    [NORTHING] FLOAT NULL,
    [ELEVATION] FLOAT NULL,
    [AutoCadColor] INT NULL,
    [LineType] INT NULL,
    [DisplayFlags] INT NULL,
    [Label_Flags] INT NULL,
    [Label_Frequency] FLOAT NULL,
    [Magnetic_Declination] FLOAT NULL,
    [Method_of_Calculation] INT NULL,
    [Subsea] FLOAT NULL,
    [Ellipse_Flag] INT NULL,
    [Casing_Flag] INT NULL,
    [FNLFSL] FLOAT NULL,
    [FELFWL] FLOAT NULL,
    [NorthReference] INT NULL,
    [BField] FLOAT NULL,
    [Lat] FLOAT NULL,
    [MDip] FLOAT NULL,
    [VSP] FLOAT NULL,
    [MagDate] DATETIME NULL,
    [WellCopyID] INT NULL,
    [well_id_combined] NVARCHAR(MAX) NULL,
    [blnOffshore] INT NULL,
    [WaterDepth] FLOAT NULL,
    [blnPlatform] INT NULL,
    [blnSubsea] INT NULL,
    [WellheadDepth] FLOAT NULL,
    [extradata_compass] NVARCHAR(MAX) NULL,
    [trajectoryuid] NVARCHAR(MAX) NULL,
    [Settings] NVARCHAR(MAX) NULL,
    [TargetList] NVARCHAR(MAX) NULL,
    [MultiNudge] NVARCHAR(MAX) NULL,
    [parent_well_id] INT NULL,
    [int1] INT NULL,
    [int2] INT NULL,
    [text1] NVARCHAR(MAX) NULL,
    [text2] NVARCHAR(MAX) NULL,
    [Field1] NVARCHAR(MAX) NULL,
    [field2] NVARCHAR(MAX) NULL,
    [Field3] NVARCHAR(MAX) NULL,
    [Surveys] VARBINARY(MAX) NULL,
    CONSTRAINT [PK_survinfo] PRIMARY KEY ([Well_ID])
);
GO

CREATE TABLE [dbo].[tbkCASING] (
    [ID1] INT NOT NULL,
    [Size] NVARCHAR(MAX) NULL,
    [Weight] FLOAT NULL,
    [ID] FLOAT NULL,
    [OD] FLOAT NULL,
    CONSTRAINT [PK_tbkCASING] PRIMARY KEY ([ID1])
);
GO

CREATE TABLE [dbo].[tblBHAINFO] (
    [BHAInfoID] INT IDENTITY(1,1) NOT NULL,
    [job no id] NVARCHAR(MAX) NULL,
    [BHA #] INT NULL,
    CONSTRAINT [PK_tblBHAINFO] PRIMARY KEY ([BHAInfoID])
);
GO

CREATE TABLE [dbo].[tblBHAitems] (
    [BHAItemID] INT IDENTITY(1,1) NOT NULL,
    [Job no ID] NVARCHAR(MAX) NULL,
    [BHA #] INT NULL,
    [Item No] INT NULL,
    [Serial Number] NVARCHAR(MAX) NULL,
    [Description] NVARCHAR(MAX) NULL,
    [ID] FLOAT NULL,
    [OD] FLOAT NULL,
    [Length] FLOAT NULL,
    CONSTRAINT [PK_tblBHAitems] PRIMARY KEY ([BHAItemID])
);
GO

CREATE TABLE [dbo].[tblDatabaseVersion] (
    [Version] INT NOT NULL,
    [Field1] NVARCHAR(MAX) NULL,
    [Field2] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_tblDatabaseVersion] PRIMARY KEY ([Version])
);
GO

CREATE TABLE [dbo].[tblJOB] (
    [Job ID] NVARCHAR(100) NOT NULL,
    [Company] NVARCHAR(MAX) NULL,
    [Location] NVARCHAR(MAX) NULL,
    [API JOB #] NVARCHAR(MAX) NULL,
    [Rig Name] NVARCHAR(MAX) NULL,
    [State/Province] NVARCHAR(MAX) NULL,
    [County/Parish] NVARCHAR(MAX) NULL,
    [Country] NVARCHAR(MAX) NULL,
    [Comment] NVARCHAR(MAX) NULL,
    [UNUSEDSTR2] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_tblJOB] PRIMARY KEY ([Job ID])
);
GO

CREATE TABLE [dbo].[tblJOBUNITS] (
    [UnitID] INT IDENTITY(1,1) NOT NULL,
    [Job ID] NVARCHAR(MAX) NULL,
    [Measurement] NVARCHAR(MAX) NULL,
    [Unit] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_tblJOBUNITS] PRIMARY KEY ([UnitID])
);
GO

CREATE TABLE [dbo].[tblProjects] (
    [ProjectID] INT IDENTITY(1,1) NOT NULL,
    [FieldID] INT NULL,
    [Project_Name] NVARCHAR(MAX) NULL,
    [Project_Type] NVARCHAR(MAX) NULL,
    [Operator_Company_Name] NVARCHAR(MAX) NULL,
    [Service_Company] NVARCHAR(MAX) NULL,
    [Comments] NVARCHAR(MAX) NULL,
    [Description] NVARCHAR(MAX) NULL,
    [Date_Initiated] DATETIME NULL,
    [NorthRef] INT NULL,
    [LenUnit] INT NULL,
    [GEOMAGNETICS] NVARCHAR(MAX) NULL,
    [Field2] NVARCHAR(MAX) NULL,
    [Field4] INT NULL,
    [Field5] NVARCHAR(MAX) NULL,
    [Field6] INT NULL,
    [LastStructure] INT NULL,
    [LastDrillingSite] INT NULL,
    [LastPlotName] NVARCHAR(MAX) NULL,
    [RulesetName] NVARCHAR(MAX) NULL,
    [OriginEasting] FLOAT NULL,
    [OriginNorthing] FLOAT NULL,
    [RefTVDToMSL] FLOAT NULL,
    [blnUsingRefSlot] BIT NULL,
    [BinaryField] VARBINARY(MAX) NULL,
    CONSTRAINT [PK_tblProjects] PRIMARY KEY ([ProjectID])
);
GO

CREATE TABLE [dbo].[tblStructFormation] (
    [FormID] INT IDENTITY(1,1) NOT NULL,
    [Struct_ID] INT NULL,
    [Name] NVARCHAR(MAX) NULL,
    [Top] FLOAT NULL,
    [Bottom] FLOAT NULL,
    [Pattern] NVARCHAR(MAX) NULL,
    [Description] NVARCHAR(MAX) NULL,
    [Dip_Angle] FLOAT NULL,
    [Dip_Direction] FLOAT NULL,
    [Depth_Type] INT NULL,
    [PointsData] NVARCHAR(MAX) NULL,
    [Lith_Type] NVARCHAR(MAX) NULL,
    [CasingSize] NVARCHAR(MAX) NULL,
    [CasingOffset] FLOAT NULL,
    CONSTRAINT [PK_tblStructFormation] PRIMARY KEY ([FormID])
);
GO

CREATE TABLE [dbo].[tblWellPathCasing] (
    [CasingID] INT IDENTITY(1,1) NOT NULL,
    [Well_ID] INT NULL,
    [JobID] NVARCHAR(MAX) NULL,
    [Size] NVARCHAR(MAX) NULL,
    [Weight] FLOAT NULL,
    [ID] FLOAT NULL,
    [OD] FLOAT NULL,
    [ID mm] FLOAT NULL,
    [OD mm] FLOAT NULL,
    [Weight Kg/m] FLOAT NULL,
    [Top Depth] FLOAT NULL,
    [Set Depth] FLOAT NULL,
    [Color] INT NULL,
    [Depth_Flag] INT NULL,
    [Comment] NVARCHAR(MAX) NULL,
    [extra_data] NVARCHAR(MAX) NULL,
    [assembly_id] NVARCHAR(MAX) NULL,
    [Run_After_BHA_No] INT NULL,
    CONSTRAINT [PK_tblWellPathCasing] PRIMARY KEY ([CasingID])
);
GO

CREATE TABLE [dbo].[tblWellPlanning] (
    [PlanID] INT IDENTITY(1,1) NOT NULL,
    [WELLID] INT NULL,
    [IndexRow] INT NULL,
    [ProjectionType] NVARCHAR(MAX) NULL,
    [MD] FLOAT NULL,
    [Inc] FLOAT NULL,
    [Azm] FLOAT NULL,
    [TVD] FLOAT NULL,
    [NS] FLOAT NULL,
    [EW] FLOAT NULL,
    [DLS] FLOAT NULL,
    [DeltaMD] FLOAT NULL,
    [Easting] FLOAT NULL,
    [Northing] FLOAT NULL,
    [TargetID] INT NULL,
    [ProjectionData] NVARCHAR(MAX) NULL,
    [ExtraData] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_tblWellPlanning] PRIMARY KEY ([PlanID])
);
GO

CREATE TABLE [dbo].[tblWellpathFormation] (
    [FormID] INT IDENTITY(1,1) NOT NULL,
    [Struct_ID] INT NULL,
    [Name] NVARCHAR(MAX) NULL,
    [Top] FLOAT NULL,
    [Bottom] FLOAT NULL,
    [Pattern] NVARCHAR(MAX) NULL,
    [Description] NVARCHAR(MAX) NULL,
    [Dip_Angle] FLOAT NULL,
    [Dip_Direction] FLOAT NULL,
    [Depth_Type] INT NULL,
    [PointsData] NVARCHAR(MAX) NULL,
    [Lith_Type] NVARCHAR(MAX) NULL,
    [CasingSize] NVARCHAR(MAX) NULL,
    [CasingOffset] FLOAT NULL,
    CONSTRAINT [PK_tblWellpathFormation] PRIMARY KEY ([FormID])
);
GO

CREATE TABLE [dbo].[tbljobcasing] (
    [CasingID] INT IDENTITY(1,1) NOT NULL,
    [Job ID] NVARCHAR(MAX) NULL,
    [Size] NVARCHAR(MAX) NULL,
    [Weight] FLOAT NULL,
    [ID] FLOAT NULL,
    [OD] FLOAT NULL,
    [Top Depth] FLOAT NULL,
    [Set Depth] FLOAT NULL,
    [Color] INT NULL,
    [Depth_Flag] INT NULL,
    [Run_After_BHA_No] INT NULL,
    CONSTRAINT [PK_tbljobcasing] PRIMARY KEY ([CasingID])
);
GO

CREATE TABLE [dbo].[tbljobdate] (
    [JobDateID] INT IDENTITY(1,1) NOT NULL,
    [Job ID] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_tbljobdate] PRIMARY KEY ([JobDateID])
);
GO

CREATE TABLE [dbo].[tbljobdateitems] (
    [JobDateItemID] INT IDENTITY(1,1) NOT NULL,
    [Job ID] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_tbljobdateitems] PRIMARY KEY ([JobDateItemID])
);
GO

CREATE TABLE [dbo].[tblprojectitems] (
    [ItemID] INT IDENTITY(1,1) NOT NULL,
    [ProjectID] INT NULL,
    [StructID] INT NULL,
    [FieldID] INT NULL,
    [ItemName] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_tblprojectitems] PRIMARY KEY ([ItemID])
);
GO

CREATE TABLE [dbo].[tblLithology] (
    [LithologyID] INT IDENTITY(1,1) NOT NULL,
    [LithologyName] NVARCHAR(MAX) NULL,
    [Family] NVARCHAR(MAX) NULL,
    [Description] NVARCHAR(MAX) NULL,
    [ImageFile] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_tblLithology] PRIMARY KEY ([LithologyID])
);
GO

CREATE TABLE [dbo].[tblJobPumpsHydraulics] (
    [PumpID] INT IDENTITY(1,1) NOT NULL,
    [Job ID] NVARCHAR(MAX) NULL,
    [Cylinders] INT NULL,
    [Liner] FLOAT NULL,
    [Rod] FLOAT NULL,
    [Stroke] FLOAT NULL,
    [Efficiency] FLOAT NULL,
    CONSTRAINT [PK_tblJobPumpsHydraulics] PRIMARY KEY ([PumpID])
);
GO


-- Database: realtime

CREATE TABLE [dbo].[NavSurveysAnalysis] (
    [ID] NVARCHAR(100) NOT NULL,
    [objID] NVARCHAR(100) NOT NULL,
    [StartSurvey] FLOAT NOT NULL,
    [EndSurvey] FLOAT NOT NULL,
    [DateTimeCreated] DATETIME NULL,
    [DateTimeModified] DATETIME NULL,
    [SurveysTF] FLOAT NULL,
    [SurveysDLS] FLOAT NULL,
    [DrillProfile] NVARCHAR(MAX) NULL,
    [SlideLength] FLOAT NULL,
    [SlideFraction] FLOAT NULL,
    [MotorYield] FLOAT NULL,
    [PreviousMY] FLOAT NULL,
    [MinDistance] FLOAT NULL,
    [RotateWR] FLOAT NULL,
    [RotateBR] FLOAT NULL,
    [TFBias] FLOAT NULL,
    [TargetTF] FLOAT NULL,
    [TFEfficiency] FLOAT NULL,
    [SlideRPM] FLOAT NULL,
    [SlideROP] FLOAT NULL,
    [SlideTorque] FLOAT NULL,
    [SlideWOB] FLOAT NULL,
    [SlideFlowRate] FLOAT NULL,
    [SlideDiffPress] FLOAT NULL,
    [RotateRPM] FLOAT NULL,
    [RotateROP] FLOAT NULL,
    [RotateTorque] FLOAT NULL,
    [RotateWOB] FLOAT NULL,
    [RotateFlowRate] FLOAT NULL,
    [RotateDiffPress] FLOAT NULL,
    [dbl1] FLOAT NULL,
    [dbl2] FLOAT NULL,
    [dbl3] FLOAT NULL,
    [dbl4] FLOAT NULL,
    [dbl5] FLOAT NULL,
    [DeltaHLConnection] FLOAT NULL,
    [DeltaHLRotToSlide] FLOAT NULL,
    [str3] NVARCHAR(MAX) NULL,
    [DataPoints] NVARCHAR(MAX) NULL,
    [FastSerializedData] VARBINARY(MAX) NULL,
    [FastSerializedSlide] VARBINARY(MAX) NULL,
    CONSTRAINT [PK_NavSurveysAnalysis] PRIMARY KEY ([ID], [objID], [StartSurvey], [EndSurvey])
);
GO


-- Database: iscwsa

CREATE TABLE [dbo].[TOOLDESCRIPTION] (
    [ToolName] NVARCHAR(100) NOT NULL,
    [Description] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_TOOLDESCRIPTION] PRIMARY KEY ([ToolName])
);
GO


-- Database: utm
