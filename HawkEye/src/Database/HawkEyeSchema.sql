-- The tables and rows of HawkEye's four SQL Server databases: the tables of the typed DataSets (Dataset_Target,
-- RTDataSet, ISCWSADataSet) and every other table and column that the program's SQL and code read and write.
-- Each part below, from its "-- Database:" line to the next, makes one database: the build's SQL Server stand-in
-- (stubs/SqlServer) runs it into that database's file; on SQL Server, run the part in its database with sqlcmd.

-- Database: project -- project templates Database\Standard.hawkeye.mdf and Database\Standard.hawkeye, copied for each project file (GeneralModule.ConnectString)
SET NOCOUNT ON;
GO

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
    [Computers_Slot_Name] NVARCHAR(MAX) NULL,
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
    [OpenTargets] NVARCHAR(MAX) NULL,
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

INSERT INTO [dbo].[tblDatabaseVersion] ([Version], [Field1], [Field2]) VALUES
    (1, NULL, NULL);
GO

-- The default lithologies (family DEFAULT) that imported formations are drawn with, in order; DEFAULT last.
INSERT INTO [dbo].[tblLithology] ([LithologyName], [Family], [Description], [ImageFile]) VALUES
    ('SANDSTONE', 'DEFAULT', 'Sandstone', 'SANDSTONE'),
    ('SHALE', 'DEFAULT', 'Shale', 'SHALE'),
    ('LIMESTONE', 'DEFAULT', 'Limestone', 'LIMESTONE'),
    ('DEFAULT', 'DEFAULT', 'Default', 'DEFAULT');
GO


-- Database: realtime -- real-time server database (GeneralModule.RTConnect, AzureConnect)
SET NOCOUNT ON;
GO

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

CREATE TABLE [dbo].[NavDataPoints] (
    [ID] NVARCHAR(100) NOT NULL,
    [objID] NVARCHAR(100) NOT NULL,
    [StartDepth] FLOAT NOT NULL,
    [EndDepth] FLOAT NOT NULL,
    [DataPoints] NVARCHAR(MAX) NULL,
    [SlideData] NVARCHAR(MAX) NULL,
    [Dbl1] FLOAT NULL,
    [DateTimeCreated] DATETIME NULL,
    [DateTimeModified] DATETIME NULL,
    CONSTRAINT [PK_NavDataPoints] PRIMARY KEY ([ID], [objID], [StartDepth], [EndDepth])
);
GO

CREATE TABLE [dbo].[NavVirtualCurve] (
    [ID] NVARCHAR(100) NOT NULL,
    [objID] NVARCHAR(100) NOT NULL,
    [StartDepth] FLOAT NOT NULL,
    [EndDepth] FLOAT NULL,
    [DateTimeCreated] DATETIME NULL,
    [DateTimeModified] DATETIME NULL,
    [FastSerializedData] VARBINARY(MAX) NULL,
    [PreAvgRotRPM] FLOAT NULL,
    [PreAvgRotTorque] FLOAT NULL,
    [PreAvgRotROP] FLOAT NULL,
    [PreAvgSlideRPM] FLOAT NULL,
    [PreAvgSlideTorque] FLOAT NULL,
    [PreAvgSlideROP] FLOAT NULL,
    [AvgRPM] FLOAT NULL,
    [AvgTorque] FLOAT NULL,
    [AvgROP] FLOAT NULL,
    [intLastMode] INT NULL,
    CONSTRAINT [PK_NavVirtualCurve] PRIMARY KEY ([ID], [objID], [StartDepth])
);
GO

CREATE TABLE [dbo].[NavDrillCurve] (
    [ID] NVARCHAR(100) NOT NULL,
    [objID] NVARCHAR(100) NOT NULL,
    [TimeStamp] DATETIME NOT NULL,
    [SerializedData] VARBINARY(MAX) NULL
);
GO

CREATE TABLE [dbo].[NavBackbone] (
    [ID] NVARCHAR(100) NOT NULL,
    [objid] NVARCHAR(100) NOT NULL,
    [TimeStamp] DATETIME NOT NULL,
    [Properties] NVARCHAR(MAX) NULL,
    [DDAcct] NVARCHAR(100) NULL
);
GO

CREATE TABLE [dbo].[NavSetPts] (
    [ID] NVARCHAR(100) NOT NULL,
    [TimeStamp] DATETIME NOT NULL,
    [SmallInt1] SMALLINT NULL,
    [SetPointData] NVARCHAR(MAX) NULL,
    [Comment] NVARCHAR(MAX) NULL,
    [DDAcct] NVARCHAR(100) NULL,
    [Acknowledge] INT NULL,
    [TimeAcknowledge] DATETIME NULL,
    [DrillerAcct] NVARCHAR(100) NULL,
    CONSTRAINT [PK_NavSetPts] PRIMARY KEY ([ID], [TimeStamp])
);
GO

CREATE TABLE [dbo].[NavDDSetPoints] (
    [ID] NVARCHAR(100) NOT NULL,
    [TimeStamp] DATETIME NOT NULL,
    [Parameters] NVARCHAR(MAX) NULL,
    [Acknowledge] INT NULL,
    [TimeAcknowledge] DATETIME NULL,
    [DDAcct] NVARCHAR(100) NULL,
    CONSTRAINT [PK_NavDDSetPoints] PRIMARY KEY ([ID], [TimeStamp])
);
GO

CREATE TABLE [dbo].[NAVMotorYield] (
    [ID] NVARCHAR(100) NOT NULL,
    [ObjID] NVARCHAR(100) NOT NULL,
    [DateTimeCreated] DATETIME NOT NULL,
    [DDAcct] NVARCHAR(100) NULL,
    [MotorYield] FLOAT NULL,
    [HoleDepth] FLOAT NULL,
    [BitDepth] FLOAT NULL,
    [ResFloat1] FLOAT NULL,
    [ResFloat2] FLOAT NULL,
    [SmallInt1] SMALLINT NULL,
    [SmallInt2] SMALLINT NULL
);
GO

CREATE TABLE [dbo].[NAVActiveDD] (
    [ID] NVARCHAR(100) NOT NULL,
    [DDAccount] NVARCHAR(100) NULL,
    [TimeStamp] DATETIME NOT NULL,
    [HardwareID] NVARCHAR(100) NULL
);
GO

CREATE TABLE [dbo].[NavEnvelope] (
    [ID] NVARCHAR(100) NOT NULL,
    [TimeStamp] DATETIME NOT NULL,
    [EnvData] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_NavEnvelope] PRIMARY KEY ([ID], [TimeStamp])
);
GO

CREATE TABLE [dbo].[NAVJobDaily] (
    [ID] NVARCHAR(100) NOT NULL,
    [DateDrilled] DATETIME NOT NULL,
    [ClientName] NVARCHAR(MAX) NULL,
    [JobName] NVARCHAR(MAX) NULL,
    [RigName] NVARCHAR(MAX) NULL,
    [WellUID] NVARCHAR(100) NULL,
    [AFE] NVARCHAR(MAX) NULL,
    [MiddleCompanyName] NVARCHAR(MAX) NULL,
    [DateTimeCreated] DATETIME NULL,
    [FromTime] DATETIME NULL,
    [ToTime] DATETIME NULL,
    [FromDepth] FLOAT NULL,
    [ToDepth] FLOAT NULL,
    [DeltaTime] FLOAT NULL,
    [DeltaDepth] FLOAT NULL
);
GO

CREATE TABLE [dbo].[NAVJobReport] (
    [ID] NVARCHAR(100) NOT NULL,
    [DateDrilled] DATETIME NOT NULL,
    [ClientName] NVARCHAR(MAX) NULL,
    [JobName] NVARCHAR(MAX) NULL,
    [RigName] NVARCHAR(MAX) NULL,
    [WellUID] NVARCHAR(100) NULL,
    [AFE] NVARCHAR(MAX) NULL,
    [MiddleCompanyName] NVARCHAR(MAX) NULL,
    [DateTimeCreated] DATETIME NULL,
    [FromDepth] FLOAT NULL,
    [ToDepth] FLOAT NULL,
    [DeltaDepth] FLOAT NULL,
    [HasTimeLog] INT NULL,
    [HasDrilling] INT NULL,
    CONSTRAINT [PK_NAVJobReport] PRIMARY KEY ([ID], [DateDrilled])
);
GO

CREATE TABLE [dbo].[TablesTrack] (
    [ID] NVARCHAR(100) NOT NULL,
    [Times] NVARCHAR(100) NULL,
    [winfield] NVARCHAR(MAX) NULL,
    [tblprojects] NVARCHAR(MAX) NULL,
    [struct] NVARCHAR(MAX) NULL,
    [tblstructformation] NVARCHAR(MAX) NULL,
    [slots] NVARCHAR(MAX) NULL,
    [survinfo] NVARCHAR(MAX) NULL,
    [surveys] NVARCHAR(MAX) NULL,
    [annotationforcurves] NVARCHAR(MAX) NULL,
    [tblprojectitems] NVARCHAR(MAX) NULL,
    [targets] NVARCHAR(MAX) NULL,
    [winsurv3dsettings] NVARCHAR(MAX) NULL,
    [targpoly] NVARCHAR(MAX) NULL,
    [tblwellpathformation] NVARCHAR(MAX) NULL,
    [tblwellpathcasing] NVARCHAR(MAX) NULL,
    [tbljob] NVARCHAR(MAX) NULL,
    [tblbhainfo] NVARCHAR(MAX) NULL,
    [tblbhaitems] NVARCHAR(MAX) NULL,
    [tbljobunits] NVARCHAR(MAX) NULL,
    [tbljobdate] NVARCHAR(MAX) NULL,
    [tbljobdateitems] NVARCHAR(MAX) NULL,
    [tblbhahydinputs] NVARCHAR(MAX) NULL,
    [tbljobcasing] NVARCHAR(MAX) NULL,
    [tbkcasing] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_TablesTrack] PRIMARY KEY ([ID])
);
GO

CREATE TABLE [dbo].[NAVHawkEyeTables] (
    [ID] NVARCHAR(100) NOT NULL,
    [DateTimeCreated] DATETIME NULL,
    [DateTimeModified] DATETIME NULL,
    [winfield] VARBINARY(MAX) NULL,
    [tblprojects] VARBINARY(MAX) NULL,
    [struct] VARBINARY(MAX) NULL,
    [tblstructformation] VARBINARY(MAX) NULL,
    [slots] VARBINARY(MAX) NULL,
    [survinfo] VARBINARY(MAX) NULL,
    [surveys] VARBINARY(MAX) NULL,
    [annotationforcurves] VARBINARY(MAX) NULL,
    [tblprojectitems] VARBINARY(MAX) NULL,
    [targets] VARBINARY(MAX) NULL,
    [winsurv3dsettings] VARBINARY(MAX) NULL,
    [targpoly] VARBINARY(MAX) NULL,
    [tblwellpathformation] VARBINARY(MAX) NULL,
    [tblwellpathcasing] VARBINARY(MAX) NULL,
    [tbljob] VARBINARY(MAX) NULL,
    [tblbhainfo] VARBINARY(MAX) NULL,
    [tblbhaitems] VARBINARY(MAX) NULL,
    [tbljobunits] VARBINARY(MAX) NULL,
    [tbljobdate] VARBINARY(MAX) NULL,
    [tbljobdateitems] VARBINARY(MAX) NULL,
    [tblbhahydinputs] VARBINARY(MAX) NULL,
    [tbljobcasing] VARBINARY(MAX) NULL,
    [tbkcasing] VARBINARY(MAX) NULL,
    CONSTRAINT [PK_NAVHawkEyeTables] PRIMARY KEY ([ID])
);
GO

CREATE TABLE [dbo].[ChangesLog] (
    [ID] NVARCHAR(100) NOT NULL,
    [TableChange] NVARCHAR(100) NULL,
    [TimeChange] DATETIME NOT NULL,
    [ObjectID] NVARCHAR(100) NULL,
    [ObjectName] NVARCHAR(MAX) NULL,
    [UsernameChange] NVARCHAR(100) NULL,
    [MachineChange] NVARCHAR(100) NULL,
    [CodeChange] INT NULL,
    [Comment] NVARCHAR(MAX) NULL
);
GO

CREATE TABLE [dbo].[UniqueJob] (
    [ID] UNIQUEIDENTIFIER NOT NULL,
    [Company] NVARCHAR(100) NULL,
    [Job] NVARCHAR(200) NULL,
    [JobName] NVARCHAR(MAX) NULL,
    [ClientName] NVARCHAR(MAX) NULL,
    [RigName] NVARCHAR(MAX) NULL,
    [AFE] NVARCHAR(MAX) NULL,
    [MiddleCompanyName] NVARCHAR(MAX) NULL,
    [JobStatus] NVARCHAR(50) NULL,
    CONSTRAINT [PK_UniqueJob] PRIMARY KEY ([ID])
);
GO

CREATE TABLE [dbo].[JobData] (
    [ID] NVARCHAR(100) NOT NULL,
    [workingWbUID] NVARCHAR(100) NULL,
    [workingTrajUID] NVARCHAR(100) NULL,
    [WorkingTimeLog] NVARCHAR(100) NULL,
    [WorkingDepthLog] NVARCHAR(100) NULL,
    [UserCreated] NVARCHAR(100) NULL,
    [str1] NVARCHAR(100) NULL,
    [strWbList] NVARCHAR(MAX) NULL,
    [TimeOffset] FLOAT NULL,
    [BigStr] NVARCHAR(MAX) NULL,
    [BackupStr] NVARCHAR(MAX) NULL,
    [NAVJob] NVARCHAR(MAX) NULL,
    [MessageStr] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_JobData] PRIMARY KEY ([ID])
);
GO

CREATE TABLE [dbo].[TblTrajectory] (
    [ID] NVARCHAR(100) NOT NULL,
    [wbUID] NVARCHAR(100) NOT NULL,
    [trajUID] NVARCHAR(100) NOT NULL,
    [strXML] NVARCHAR(MAX) NULL,
    [wellboreIdOnSurcon] NVARCHAR(100) NULL,
    [wellboreSurcon] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_TblTrajectory] PRIMARY KEY ([ID], [wbUID], [trajUID])
);
GO

CREATE TABLE [dbo].[tblLogList] (
    [ID] NVARCHAR(100) NOT NULL,
    [wbUID] NVARCHAR(100) NOT NULL,
    [strXML] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_tblLogList] PRIMARY KEY ([ID], [wbUID])
);
GO

CREATE TABLE [dbo].[tblLogMaster] (
    [ID] NVARCHAR(100) NOT NULL,
    [wbUID] NVARCHAR(100) NOT NULL,
    [LogUID] NVARCHAR(100) NOT NULL,
    [strStart] NVARCHAR(50) NULL,
    [strEnd] NVARCHAR(100) NULL,
    [usingUID] BIT NULL,
    [strCurveInfos] NVARCHAR(MAX) NULL,
    [strXML] NVARCHAR(MAX) NULL,
    [FastSerializedData] VARBINARY(MAX) NULL,
    [StartDate] NVARCHAR(100) NULL,
    [EndDate] NVARCHAR(100) NULL,
    [MaxRow] INT NULL,
    [NoLogDates] NVARCHAR(MAX) NULL,
    [ValidDates] NVARCHAR(MAX) NULL,
    [MinDrilledDepth] FLOAT NULL,
    [MaxDrilledDepth] FLOAT NULL,
    CONSTRAINT [PK_tblLogMaster] PRIMARY KEY ([ID], [wbUID], [LogUID])
);
GO

CREATE TABLE [dbo].[tblLogDetail] (
    [ID] NVARCHAR(100) NOT NULL,
    [wbUID] NVARCHAR(100) NOT NULL,
    [LogUID] NVARCHAR(100) NOT NULL,
    [startStr] NVARCHAR(50) NULL,
    [endStr] NVARCHAR(50) NULL,
    [strXML] NVARCHAR(MAX) NULL,
    [FastSerializedData] VARBINARY(MAX) NULL,
    [BigEndValue] NVARCHAR(100) NULL,
    [BigModified] DATETIME NULL,
    [SmallXML] NVARCHAR(MAX) NULL,
    [SmallEndValue] NVARCHAR(100) NULL,
    [SmallModified] DATETIME NULL
);
GO

CREATE TABLE [dbo].[tblLogTemplates] (
    [Company] NVARCHAR(100) NOT NULL,
    [Name] NVARCHAR(200) NOT NULL,
    [LogType] NVARCHAR(50) NOT NULL,
    [usingUID] BIT NULL,
    [strCurveInfos] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_tblLogTemplates] PRIMARY KEY ([Company], [Name], [LogType])
);
GO

CREATE TABLE [dbo].[tblLogViewerTemplates] (
    [ID] NVARCHAR(100) NOT NULL,
    [TemplateID] NVARCHAR(100) NOT NULL,
    [strJson] NVARCHAR(MAX) NULL,
    [DateCreated] DATETIME NULL,
    [UserCreated] NVARCHAR(100) NULL,
    [DateModified] DATETIME NULL,
    [UserModified] NVARCHAR(100) NULL,
    CONSTRAINT [PK_tblLogViewerTemplates] PRIMARY KEY ([ID], [TemplateID])
);
GO

CREATE TABLE [dbo].[tblImages] (
    [ID] NVARCHAR(100) NOT NULL,
    [File1] NVARCHAR(MAX) NULL,
    [Image1] VARBINARY(MAX) NULL,
    [File2] NVARCHAR(MAX) NULL,
    [Image2] VARBINARY(MAX) NULL,
    CONSTRAINT [PK_tblImages] PRIMARY KEY ([ID])
);
GO

CREATE TABLE [dbo].[tblMessage] (
    [ID] NVARCHAR(100) NOT NULL,
    [MSTime] DATETIME NOT NULL,
    [Sender] NVARCHAR(100) NULL,
    [Receiver] NVARCHAR(100) NULL,
    [MSType] NVARCHAR(50) NULL,
    [Content] NVARCHAR(MAX) NULL
);
GO

-- The project tables that Merge2Databases (Form3D.ProjectFileExportAndMerge.vb) sends to the server (AzureConnect)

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

CREATE TABLE [dbo].[tblprojectitems] (
    [ItemID] INT IDENTITY(1,1) NOT NULL,
    [ProjectID] INT NULL,
    [StructID] INT NULL,
    [FieldID] INT NULL,
    [ItemName] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_tblprojectitems] PRIMARY KEY ([ItemID])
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
    [Computers_Slot_Name] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_Slots] PRIMARY KEY ([Slot_ID])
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


-- Database: iscwsa -- ISCWSA.mdf beside HawkEye.exe and in InstallFiles (conToIPM, ISCWSADataSet)
SET NOCOUNT ON;
GO

CREATE TABLE [dbo].[TOOLDESCRIPTION] (
    [ToolName] NVARCHAR(100) NOT NULL,
    [Description] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_TOOLDESCRIPTION] PRIMARY KEY ([ToolName])
);
GO

CREATE TABLE [dbo].[tblVector] (
    [Vector] NVARCHAR(50) NOT NULL,
    [Description] NVARCHAR(MAX) NULL,
    CONSTRAINT [PK_tblVector] PRIMARY KEY ([Vector])
);
GO

INSERT INTO [dbo].[TOOLDESCRIPTION] ([ToolName], [Description]) VALUES
    ('COMPASS', 'MWD');
GO


-- Database: utm -- UTM_HawkEye.mdf (My.Settings.UTM_HAWKEYEFilePath): ellipsoids, datums, groups, coordinate systems
SET NOCOUNT ON;
GO

CREATE TABLE [dbo].[tbkEllipse] (
    [ELLIPSEID] NVARCHAR(100) NOT NULL,
    [ELLIPSE_NAME] NVARCHAR(255) NULL,
    [MAJOR_R] FLOAT NULL,
    [FLATTENING] FLOAT NULL,
    [ECCENTRICITY] FLOAT NULL,
    CONSTRAINT [PK_tbkEllipse] PRIMARY KEY ([ELLIPSEID])
);
GO

CREATE TABLE [dbo].[tbkDATUMS] (
    [DATUMID] NVARCHAR(100) NOT NULL,
    [DATUM_NAME] NVARCHAR(255) NULL,
    [CALCULATION] NVARCHAR(50) NULL,
    [ELLIPSE_MODEL] NVARCHAR(100) NULL,
    [Field5] FLOAT NULL,
    [Field6] FLOAT NULL,
    [Field7] FLOAT NULL,
    [Field8] FLOAT NULL,
    [Field9] FLOAT NULL,
    [Field10] FLOAT NULL,
    [Field11] FLOAT NULL,
    CONSTRAINT [PK_tbkDATUMS] PRIMARY KEY ([DATUMID])
);
GO

CREATE TABLE [dbo].[TBKGROUP] (
    [GroupID] NVARCHAR(100) NOT NULL,
    [Group_Name] NVARCHAR(255) NULL,
    [Datum] NVARCHAR(255) NULL,
    [Projection] NVARCHAR(50) NULL,
    CONSTRAINT [PK_TBKGROUP] PRIMARY KEY ([GroupID])
);
GO

CREATE TABLE [dbo].[TBKSYSTEM] (
    [GEO_SYSTEMID] NVARCHAR(100) NOT NULL,
    [SYSTEM_NAME] NVARCHAR(255) NULL,
    [Datum] NVARCHAR(255) NULL,
    [Linear_Unit] NVARCHAR(50) NULL,
    [Projection] NVARCHAR(50) NULL,
    [TM_CentralMeridian] FLOAT NULL,
    [TM_OriginLat] FLOAT NULL,
    [TM_ScaleFactor] FLOAT NULL,
    [Lam_Parallel1] FLOAT NULL,
    [Lam_Parallel2] FLOAT NULL,
    [Lam_LatOrigin] FLOAT NULL,
    [Lam_LongOrigin] FLOAT NULL,
    [False_Easting] FLOAT NULL,
    [False_Northing] FLOAT NULL,
    [GROUP_ID] NVARCHAR(100) NULL,
    CONSTRAINT [PK_TBKSYSTEM] PRIMARY KEY ([GEO_SYSTEMID])
);
GO

CREATE TABLE [dbo].[SpcsToEPSG] (
    [SPCS_ID] INT NOT NULL,
    [EPSG_ID] INT NOT NULL,
    [DatumAndGridName] NVARCHAR(255) NULL,
    CONSTRAINT [PK_SpcsToEPSG] PRIMARY KEY ([EPSG_ID])
);
GO

INSERT INTO [dbo].[tbkEllipse] ([ELLIPSEID], [ELLIPSE_NAME], [MAJOR_R], [FLATTENING], [ECCENTRICITY]) VALUES
    ('WGS84', 'WGS 84', 6378137, 298.257223563, 0.0818191908426),
    ('GRS80', 'GRS 1980', 6378137, 298.257222101, 0.0818191910428),
    ('CLARKE 1866', 'Clarke 1866', 6378206.4, 294.9786982138982, 0.082271854223);
GO

INSERT INTO [dbo].[tbkDATUMS] ([DATUMID], [DATUM_NAME], [CALCULATION], [ELLIPSE_MODEL], [Field5], [Field6], [Field7], [Field8], [Field9], [Field10], [Field11]) VALUES
    ('WGS84', 'World Geodetic System 1984', 'MOLODENSKY', 'WGS84', 0, 0, 0, 0, 0, 0, 0),
    ('NAD83', 'North American Datum 1983', 'HARN', 'GRS80', 0, 0, 0, 0, 0, 0, 0),
    ('NAD27', 'North American Datum 1927', 'MOLODENSKY', 'CLARKE 1866', -8, 160, 176, 0, 0, 0, 0);
GO

INSERT INTO [dbo].[TBKGROUP] ([GroupID], [Group_Name], [Datum], [Projection]) VALUES
    ('UTM-WGS84', 'UTM WGS 84', '(WGS84)', 'TM'),
    ('UTM-NAD83', 'UTM NAD 83', '(NAD83)', 'TM'),
    ('SPCS83', 'State Plane NAD 83', '(NAD83)', 'ANY');
GO

INSERT INTO [dbo].[TBKSYSTEM] ([GEO_SYSTEMID], [SYSTEM_NAME], [Datum], [Linear_Unit], [Projection], [TM_CentralMeridian], [TM_OriginLat], [TM_ScaleFactor], [Lam_Parallel1], [Lam_Parallel2], [Lam_LatOrigin], [Lam_LongOrigin], [False_Easting], [False_Northing], [GROUP_ID]) VALUES
    ('WGS84-UTM-1N', 'WGS 84 / UTM zone 1N', '(WGS84)', 'METERS', 'TM', -177, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-1S', 'WGS 84 / UTM zone 1S', '(WGS84)', 'METERS', 'TM', -177, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-2N', 'WGS 84 / UTM zone 2N', '(WGS84)', 'METERS', 'TM', -171, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-2S', 'WGS 84 / UTM zone 2S', '(WGS84)', 'METERS', 'TM', -171, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-3N', 'WGS 84 / UTM zone 3N', '(WGS84)', 'METERS', 'TM', -165, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-3S', 'WGS 84 / UTM zone 3S', '(WGS84)', 'METERS', 'TM', -165, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-4N', 'WGS 84 / UTM zone 4N', '(WGS84)', 'METERS', 'TM', -159, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-4S', 'WGS 84 / UTM zone 4S', '(WGS84)', 'METERS', 'TM', -159, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-5N', 'WGS 84 / UTM zone 5N', '(WGS84)', 'METERS', 'TM', -153, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-5S', 'WGS 84 / UTM zone 5S', '(WGS84)', 'METERS', 'TM', -153, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-6N', 'WGS 84 / UTM zone 6N', '(WGS84)', 'METERS', 'TM', -147, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-6S', 'WGS 84 / UTM zone 6S', '(WGS84)', 'METERS', 'TM', -147, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-7N', 'WGS 84 / UTM zone 7N', '(WGS84)', 'METERS', 'TM', -141, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-7S', 'WGS 84 / UTM zone 7S', '(WGS84)', 'METERS', 'TM', -141, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-8N', 'WGS 84 / UTM zone 8N', '(WGS84)', 'METERS', 'TM', -135, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-8S', 'WGS 84 / UTM zone 8S', '(WGS84)', 'METERS', 'TM', -135, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-9N', 'WGS 84 / UTM zone 9N', '(WGS84)', 'METERS', 'TM', -129, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-9S', 'WGS 84 / UTM zone 9S', '(WGS84)', 'METERS', 'TM', -129, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-10N', 'WGS 84 / UTM zone 10N', '(WGS84)', 'METERS', 'TM', -123, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-10S', 'WGS 84 / UTM zone 10S', '(WGS84)', 'METERS', 'TM', -123, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-11N', 'WGS 84 / UTM zone 11N', '(WGS84)', 'METERS', 'TM', -117, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-11S', 'WGS 84 / UTM zone 11S', '(WGS84)', 'METERS', 'TM', -117, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-12N', 'WGS 84 / UTM zone 12N', '(WGS84)', 'METERS', 'TM', -111, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-12S', 'WGS 84 / UTM zone 12S', '(WGS84)', 'METERS', 'TM', -111, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-13N', 'WGS 84 / UTM zone 13N', '(WGS84)', 'METERS', 'TM', -105, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-13S', 'WGS 84 / UTM zone 13S', '(WGS84)', 'METERS', 'TM', -105, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-14N', 'WGS 84 / UTM zone 14N', '(WGS84)', 'METERS', 'TM', -99, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-14S', 'WGS 84 / UTM zone 14S', '(WGS84)', 'METERS', 'TM', -99, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-15N', 'WGS 84 / UTM zone 15N', '(WGS84)', 'METERS', 'TM', -93, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-15S', 'WGS 84 / UTM zone 15S', '(WGS84)', 'METERS', 'TM', -93, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-16N', 'WGS 84 / UTM zone 16N', '(WGS84)', 'METERS', 'TM', -87, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-16S', 'WGS 84 / UTM zone 16S', '(WGS84)', 'METERS', 'TM', -87, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-17N', 'WGS 84 / UTM zone 17N', '(WGS84)', 'METERS', 'TM', -81, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-17S', 'WGS 84 / UTM zone 17S', '(WGS84)', 'METERS', 'TM', -81, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-18N', 'WGS 84 / UTM zone 18N', '(WGS84)', 'METERS', 'TM', -75, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-18S', 'WGS 84 / UTM zone 18S', '(WGS84)', 'METERS', 'TM', -75, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-19N', 'WGS 84 / UTM zone 19N', '(WGS84)', 'METERS', 'TM', -69, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-19S', 'WGS 84 / UTM zone 19S', '(WGS84)', 'METERS', 'TM', -69, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-20N', 'WGS 84 / UTM zone 20N', '(WGS84)', 'METERS', 'TM', -63, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-20S', 'WGS 84 / UTM zone 20S', '(WGS84)', 'METERS', 'TM', -63, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-21N', 'WGS 84 / UTM zone 21N', '(WGS84)', 'METERS', 'TM', -57, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-21S', 'WGS 84 / UTM zone 21S', '(WGS84)', 'METERS', 'TM', -57, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-22N', 'WGS 84 / UTM zone 22N', '(WGS84)', 'METERS', 'TM', -51, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-22S', 'WGS 84 / UTM zone 22S', '(WGS84)', 'METERS', 'TM', -51, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-23N', 'WGS 84 / UTM zone 23N', '(WGS84)', 'METERS', 'TM', -45, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-23S', 'WGS 84 / UTM zone 23S', '(WGS84)', 'METERS', 'TM', -45, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-24N', 'WGS 84 / UTM zone 24N', '(WGS84)', 'METERS', 'TM', -39, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-24S', 'WGS 84 / UTM zone 24S', '(WGS84)', 'METERS', 'TM', -39, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-25N', 'WGS 84 / UTM zone 25N', '(WGS84)', 'METERS', 'TM', -33, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-25S', 'WGS 84 / UTM zone 25S', '(WGS84)', 'METERS', 'TM', -33, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-26N', 'WGS 84 / UTM zone 26N', '(WGS84)', 'METERS', 'TM', -27, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-26S', 'WGS 84 / UTM zone 26S', '(WGS84)', 'METERS', 'TM', -27, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-27N', 'WGS 84 / UTM zone 27N', '(WGS84)', 'METERS', 'TM', -21, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-27S', 'WGS 84 / UTM zone 27S', '(WGS84)', 'METERS', 'TM', -21, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-28N', 'WGS 84 / UTM zone 28N', '(WGS84)', 'METERS', 'TM', -15, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-28S', 'WGS 84 / UTM zone 28S', '(WGS84)', 'METERS', 'TM', -15, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-29N', 'WGS 84 / UTM zone 29N', '(WGS84)', 'METERS', 'TM', -9, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-29S', 'WGS 84 / UTM zone 29S', '(WGS84)', 'METERS', 'TM', -9, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-30N', 'WGS 84 / UTM zone 30N', '(WGS84)', 'METERS', 'TM', -3, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-30S', 'WGS 84 / UTM zone 30S', '(WGS84)', 'METERS', 'TM', -3, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-31N', 'WGS 84 / UTM zone 31N', '(WGS84)', 'METERS', 'TM', 3, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-31S', 'WGS 84 / UTM zone 31S', '(WGS84)', 'METERS', 'TM', 3, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-32N', 'WGS 84 / UTM zone 32N', '(WGS84)', 'METERS', 'TM', 9, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-32S', 'WGS 84 / UTM zone 32S', '(WGS84)', 'METERS', 'TM', 9, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-33N', 'WGS 84 / UTM zone 33N', '(WGS84)', 'METERS', 'TM', 15, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-33S', 'WGS 84 / UTM zone 33S', '(WGS84)', 'METERS', 'TM', 15, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-34N', 'WGS 84 / UTM zone 34N', '(WGS84)', 'METERS', 'TM', 21, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-34S', 'WGS 84 / UTM zone 34S', '(WGS84)', 'METERS', 'TM', 21, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-35N', 'WGS 84 / UTM zone 35N', '(WGS84)', 'METERS', 'TM', 27, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-35S', 'WGS 84 / UTM zone 35S', '(WGS84)', 'METERS', 'TM', 27, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-36N', 'WGS 84 / UTM zone 36N', '(WGS84)', 'METERS', 'TM', 33, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-36S', 'WGS 84 / UTM zone 36S', '(WGS84)', 'METERS', 'TM', 33, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-37N', 'WGS 84 / UTM zone 37N', '(WGS84)', 'METERS', 'TM', 39, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-37S', 'WGS 84 / UTM zone 37S', '(WGS84)', 'METERS', 'TM', 39, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-38N', 'WGS 84 / UTM zone 38N', '(WGS84)', 'METERS', 'TM', 45, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-38S', 'WGS 84 / UTM zone 38S', '(WGS84)', 'METERS', 'TM', 45, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-39N', 'WGS 84 / UTM zone 39N', '(WGS84)', 'METERS', 'TM', 51, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-39S', 'WGS 84 / UTM zone 39S', '(WGS84)', 'METERS', 'TM', 51, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-40N', 'WGS 84 / UTM zone 40N', '(WGS84)', 'METERS', 'TM', 57, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-40S', 'WGS 84 / UTM zone 40S', '(WGS84)', 'METERS', 'TM', 57, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-41N', 'WGS 84 / UTM zone 41N', '(WGS84)', 'METERS', 'TM', 63, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-41S', 'WGS 84 / UTM zone 41S', '(WGS84)', 'METERS', 'TM', 63, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-42N', 'WGS 84 / UTM zone 42N', '(WGS84)', 'METERS', 'TM', 69, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-42S', 'WGS 84 / UTM zone 42S', '(WGS84)', 'METERS', 'TM', 69, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-43N', 'WGS 84 / UTM zone 43N', '(WGS84)', 'METERS', 'TM', 75, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-43S', 'WGS 84 / UTM zone 43S', '(WGS84)', 'METERS', 'TM', 75, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-44N', 'WGS 84 / UTM zone 44N', '(WGS84)', 'METERS', 'TM', 81, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-44S', 'WGS 84 / UTM zone 44S', '(WGS84)', 'METERS', 'TM', 81, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-45N', 'WGS 84 / UTM zone 45N', '(WGS84)', 'METERS', 'TM', 87, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-45S', 'WGS 84 / UTM zone 45S', '(WGS84)', 'METERS', 'TM', 87, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-46N', 'WGS 84 / UTM zone 46N', '(WGS84)', 'METERS', 'TM', 93, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-46S', 'WGS 84 / UTM zone 46S', '(WGS84)', 'METERS', 'TM', 93, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-47N', 'WGS 84 / UTM zone 47N', '(WGS84)', 'METERS', 'TM', 99, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-47S', 'WGS 84 / UTM zone 47S', '(WGS84)', 'METERS', 'TM', 99, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-48N', 'WGS 84 / UTM zone 48N', '(WGS84)', 'METERS', 'TM', 105, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-48S', 'WGS 84 / UTM zone 48S', '(WGS84)', 'METERS', 'TM', 105, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-49N', 'WGS 84 / UTM zone 49N', '(WGS84)', 'METERS', 'TM', 111, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-49S', 'WGS 84 / UTM zone 49S', '(WGS84)', 'METERS', 'TM', 111, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-50N', 'WGS 84 / UTM zone 50N', '(WGS84)', 'METERS', 'TM', 117, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-50S', 'WGS 84 / UTM zone 50S', '(WGS84)', 'METERS', 'TM', 117, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-51N', 'WGS 84 / UTM zone 51N', '(WGS84)', 'METERS', 'TM', 123, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-51S', 'WGS 84 / UTM zone 51S', '(WGS84)', 'METERS', 'TM', 123, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-52N', 'WGS 84 / UTM zone 52N', '(WGS84)', 'METERS', 'TM', 129, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-52S', 'WGS 84 / UTM zone 52S', '(WGS84)', 'METERS', 'TM', 129, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-53N', 'WGS 84 / UTM zone 53N', '(WGS84)', 'METERS', 'TM', 135, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-53S', 'WGS 84 / UTM zone 53S', '(WGS84)', 'METERS', 'TM', 135, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-54N', 'WGS 84 / UTM zone 54N', '(WGS84)', 'METERS', 'TM', 141, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-54S', 'WGS 84 / UTM zone 54S', '(WGS84)', 'METERS', 'TM', 141, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-55N', 'WGS 84 / UTM zone 55N', '(WGS84)', 'METERS', 'TM', 147, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-55S', 'WGS 84 / UTM zone 55S', '(WGS84)', 'METERS', 'TM', 147, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-56N', 'WGS 84 / UTM zone 56N', '(WGS84)', 'METERS', 'TM', 153, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-56S', 'WGS 84 / UTM zone 56S', '(WGS84)', 'METERS', 'TM', 153, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-57N', 'WGS 84 / UTM zone 57N', '(WGS84)', 'METERS', 'TM', 159, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-57S', 'WGS 84 / UTM zone 57S', '(WGS84)', 'METERS', 'TM', 159, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-58N', 'WGS 84 / UTM zone 58N', '(WGS84)', 'METERS', 'TM', 165, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-58S', 'WGS 84 / UTM zone 58S', '(WGS84)', 'METERS', 'TM', 165, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-59N', 'WGS 84 / UTM zone 59N', '(WGS84)', 'METERS', 'TM', 171, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-59S', 'WGS 84 / UTM zone 59S', '(WGS84)', 'METERS', 'TM', 171, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('WGS84-UTM-60N', 'WGS 84 / UTM zone 60N', '(WGS84)', 'METERS', 'TM', 177, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-WGS84'),
    ('WGS84-UTM-60S', 'WGS 84 / UTM zone 60S', '(WGS84)', 'METERS', 'TM', 177, 0, 0.9996, 0, 0, 0, 0, 500000, 10000000, 'UTM-WGS84'),
    ('NAD83-UTM-1N', 'NAD83 / UTM zone 1N', '(NAD83)', 'METERS', 'TM', -177, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-2N', 'NAD83 / UTM zone 2N', '(NAD83)', 'METERS', 'TM', -171, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-3N', 'NAD83 / UTM zone 3N', '(NAD83)', 'METERS', 'TM', -165, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-4N', 'NAD83 / UTM zone 4N', '(NAD83)', 'METERS', 'TM', -159, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-5N', 'NAD83 / UTM zone 5N', '(NAD83)', 'METERS', 'TM', -153, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-6N', 'NAD83 / UTM zone 6N', '(NAD83)', 'METERS', 'TM', -147, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-7N', 'NAD83 / UTM zone 7N', '(NAD83)', 'METERS', 'TM', -141, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-8N', 'NAD83 / UTM zone 8N', '(NAD83)', 'METERS', 'TM', -135, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-9N', 'NAD83 / UTM zone 9N', '(NAD83)', 'METERS', 'TM', -129, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-10N', 'NAD83 / UTM zone 10N', '(NAD83)', 'METERS', 'TM', -123, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-11N', 'NAD83 / UTM zone 11N', '(NAD83)', 'METERS', 'TM', -117, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-12N', 'NAD83 / UTM zone 12N', '(NAD83)', 'METERS', 'TM', -111, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-13N', 'NAD83 / UTM zone 13N', '(NAD83)', 'METERS', 'TM', -105, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-14N', 'NAD83 / UTM zone 14N', '(NAD83)', 'METERS', 'TM', -99, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-15N', 'NAD83 / UTM zone 15N', '(NAD83)', 'METERS', 'TM', -93, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-16N', 'NAD83 / UTM zone 16N', '(NAD83)', 'METERS', 'TM', -87, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-17N', 'NAD83 / UTM zone 17N', '(NAD83)', 'METERS', 'TM', -81, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-18N', 'NAD83 / UTM zone 18N', '(NAD83)', 'METERS', 'TM', -75, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-19N', 'NAD83 / UTM zone 19N', '(NAD83)', 'METERS', 'TM', -69, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-20N', 'NAD83 / UTM zone 20N', '(NAD83)', 'METERS', 'TM', -63, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-21N', 'NAD83 / UTM zone 21N', '(NAD83)', 'METERS', 'TM', -57, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-22N', 'NAD83 / UTM zone 22N', '(NAD83)', 'METERS', 'TM', -51, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-UTM-23N', 'NAD83 / UTM zone 23N', '(NAD83)', 'METERS', 'TM', -45, 0, 0.9996, 0, 0, 0, 0, 500000, 0, 'UTM-NAD83'),
    ('NAD83-SPCS-1201', 'NAD83 / Illinois East', '(NAD83)', 'METERS', 'TM', -88.33333333333333, 36.666666666666664, 0.999975, 0, 0, 0, 0, 300000, 0, 'SPCS83'),
    ('NAD83-SPCS-4203', 'NAD83 / Texas Central', '(NAD83)', 'METERS', 'LAMBERT', -100.33333333333333, 29.666666666666668, 1, 30.116666666666667, 31.883333333333333, 29.666666666666668, -100.33333333333333, 700000, 3000000, 'SPCS83'),
    ('NAD83-SPCS-4301', 'NAD83 / Utah North', '(NAD83)', 'METERS', 'LAMBERT', -111.5, 40.333333333333336, 1, 40.71666666666667, 41.78333333333333, 40.333333333333336, -111.5, 500000, 1000000, 'SPCS83');
GO

INSERT INTO [dbo].[SpcsToEPSG] ([SPCS_ID], [EPSG_ID], [DatumAndGridName]) VALUES
    (1201, 26971, 'NAD83 / Illinois East'),
    (1201, 3435, 'NAD83 / Illinois East (ftUS)'),
    (4203, 32139, 'NAD83 / Texas Central'),
    (4203, 2277, 'NAD83 / Texas Central (ftUS)'),
    (4301, 32142, 'NAD83 / Utah North'),
    (4301, 3560, 'NAD83 / Utah North (ftUS)');
GO
