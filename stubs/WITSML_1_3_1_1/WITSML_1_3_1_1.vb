' Stand-in for the WITSML 1.3.1.1 data-object classes: XmlSerializer classes with the schema's
' element names, namespace and order, holding the members the program uses (elements it does not
' use are skipped when an answer is read). cs_customData holds the program's own custom elements
' and TargetScope its two line kinds. The program tests the type name
' "HawkEye.WITSML_1_3_1_1+cs_projectionx", so the classes sit in a module of that name.
Namespace HawkEye

    Public Module WITSML_1_3_1_1
        Friend Const NS As String = "http://www.witsml.org/schemas/131"
        Friend Const Version As String = "1.3.1.1"

        Public Enum ItemState
            actual
            model
            plan
            unknown
            active
            closed
        End Enum

        Public Enum AziRef
            <XmlEnum("magnetic north")> magneticnorth
            <XmlEnum("grid north")> gridnorth
            <XmlEnum("true north")> truenorth
        End Enum

        Public Enum TargetScope
            <XmlEnum("3D volume")> Item3Dvolume
            ellipsoid
            elliptical
            irregular
            plane
            point
            rectangular
            unknown
            hardLine
            leaseline
        End Enum

        Public Enum LogIndexType
            <XmlEnum("date time")> datetime
            <XmlEnum("elapsed time")> elapsedtime
            <XmlEnum("measured depth")> measureddepth
            <XmlEnum("vertical depth")> verticaldepth
            other
            unknown
        End Enum

        Public Enum LogDataType
            <XmlEnum("date time")> datetime
            [double]
            [long]
            [string]
        End Enum

        ''' <summary>
        ''' lengthUom lists only eight of the schema's length units, so an answer that uses any
        ''' other length unit makes the whole read fail, because XmlSerializer throws on an enum
        ''' text it has no member for; it does not skip it the way it skips elements the stub lacks.
        ''' </summary>
        Public Enum lengthUom
            m
            ft
            ftUS
            cm
            mm
            km
            [in]
            mi
        End Enum

        ''' <summary>
        ''' The schema's measured-depth unit list is longer than these three, and an answer carrying
        ''' another of its units fails to read here rather than being skipped.
        ''' </summary>
        Public Enum MeasuredDepthUom
            m
            ft
            ftUS
        End Enum

        ''' <summary>
        ''' Only three vertical-coordinate units are listed, fewer than the schema allows, so a
        ''' datum elevation, ground elevation or tvd in another unit stops the whole answer from
        ''' being read.
        ''' </summary>
        Public Enum WellVerticalCoordinateUom
            m
            ft
            ftUS
        End Enum

        ''' <summary>
        ''' Of the schema's many plane-angle units only rad and dega are members here, so an angle
        ''' in any other unit makes the read of the answer throw.
        ''' </summary>
        Public Enum planeAngleUom
            rad
            dega
        End Enum

        ''' <summary>
        ''' Only two of the schema's mass-per-length units are mapped, so a wtPerLen in another unit
        ''' makes the whole wbGeometry answer fail to read.
        ''' </summary>
        Public Enum massPerLengthUom
            <XmlEnum("kg/m")> kgm
            <XmlEnum("lbm/ft")> lbmft
        End Enum

        <XmlType("ItemsChoiceType", [Namespace]:=NS, IncludeInSchema:=False)>
        Public Enum ItemsChoiceType
            latitude
            longitude
            easting
            northing
            westing
            southing
            projectedX
            projectedY
            localX
            localY
        End Enum

        <XmlType([Namespace]:=NS)> Public Class lengthMeasure
            <XmlAttribute> Public uom As lengthUom
            <XmlText> Public Value As Double
        End Class

        <XmlType([Namespace]:=NS)> Public Class measuredDepthCoord
            <XmlAttribute> Public uom As MeasuredDepthUom
            <XmlAttribute> Public datum As String
            <XmlText> Public Value As Double
        End Class

        <XmlType([Namespace]:=NS)> Public Class wellVerticalDepthCoord
            <XmlAttribute> Public uom As WellVerticalCoordinateUom
            <XmlAttribute> Public datum As String
            <XmlText> Public Value As Double
        End Class

        <XmlType([Namespace]:=NS)> Public Class planeAngleMeasure
            <XmlAttribute> Public uom As planeAngleUom
            <XmlText> Public Value As Double
        End Class

        <XmlType([Namespace]:=NS)> Public Class massPerLengthMeasure
            <XmlAttribute> Public uom As massPerLengthUom
            <XmlText> Public Value As Double
        End Class

        <XmlType([Namespace]:=NS)> Public Class genericMeasure
            <XmlAttribute> Public uom As String
            <XmlText> Public Value As Double
        End Class

        <XmlType([Namespace]:=NS)> Public Class refNameString
            <XmlAttribute> Public uidRef As String
            <XmlText> Public Value As String
        End Class

        <XmlType([Namespace]:=NS)> Public Class wellKnownNameStruct
            <XmlAttribute> Public namingSystem As String
            <XmlAttribute> Public code As String
            <XmlText> Public Value As String
        End Class

        <XmlType([Namespace]:=NS)> Public Class indexCurve
            <XmlAttribute> Public columnIndex As Short
            <XmlText> Public Value As String
        End Class

        <XmlType([Namespace]:=NS)> Public Class cs_commonData
            Public itemState As ItemState
            <XmlIgnore> Public itemStateSpecified As Boolean
            Public comments As String
        End Class

        ''' <summary>The program's own custom elements.</summary>
        <XmlType([Namespace]:=NS)> Public Class cs_customData
            Public trajectoryuid, Texture, Color, Translucency, IsInner, curveType, curveRKB, currentWorkCurve, currentPlanCurve, VSAngle As String
        End Class

        <XmlType([Namespace]:=NS)> Public Class cs_location
            Public wellCRS As refNameString
            <XmlElement("latitude", GetType(planeAngleMeasure)), XmlElement("longitude", GetType(planeAngleMeasure)),
             XmlElement("easting", GetType(lengthMeasure)), XmlElement("northing", GetType(lengthMeasure)),
             XmlElement("westing", GetType(lengthMeasure)), XmlElement("southing", GetType(lengthMeasure)),
             XmlElement("projectedX", GetType(lengthMeasure)), XmlElement("projectedY", GetType(lengthMeasure)),
             XmlElement("localX", GetType(lengthMeasure)), XmlElement("localY", GetType(lengthMeasure)), XmlChoiceIdentifier("ItemsElementName")>
            Public Items As Object()
            <XmlIgnore> Public ItemsElementName As ItemsChoiceType()
            <XmlAttribute> Public uid As String
        End Class

        ''' <summary>A vertical datum of the well: code KB, RB, RT, DF, GL, SL ..., elevation above its reference.</summary>
        <XmlType([Namespace]:=NS)> Public Class cs_wellDatum
            Public name, code As String
            Public elevation As wellVerticalDepthCoord
            <XmlAttribute> Public uid As String
        End Class

        <XmlType([Namespace]:=NS)> Public Class cs_projectionx
            Public nameCRS As wellKnownNameStruct
        End Class

        <XmlType([Namespace]:=NS)> Public Class cs_geodeticModel
            Public nameCRS As wellKnownNameStruct
        End Class

        <XmlType([Namespace]:=NS)> Public Class cs_wellCRS
            Public name As String
            <XmlElement("mapProjection", GetType(cs_projectionx)), XmlElement("geographic", GetType(cs_geodeticModel))>
            Public Item As Object
            <XmlAttribute> Public uid As String
        End Class

        <XmlRoot("wells", [Namespace]:=NS), XmlType([Namespace]:=NS)> Public Class obj_wells
            <XmlElement("well")> Public well As obj_well()
            <XmlAttribute> Public version As String = WITSML_1_3_1_1.Version
        End Class

        <XmlType([Namespace]:=NS)> Public Class obj_well
            Public name As String
            <XmlElement("wellDatum")> Public wellDatum As cs_wellDatum()
            Public groundElevation As wellVerticalDepthCoord
            <XmlElement("wellLocation")> Public wellLocation As cs_location()
            <XmlElement("wellCRS")> Public wellCRS As cs_wellCRS()
            Public commonData As cs_commonData
            Public customData As cs_customData
            <XmlAttribute> Public uid As String
        End Class

        <XmlRoot("wellbores", [Namespace]:=NS), XmlType([Namespace]:=NS)> Public Class obj_wellbores
            <XmlElement("wellbore")> Public wellbore As obj_wellbore()
            <XmlAttribute> Public version As String = WITSML_1_3_1_1.Version
        End Class

        <XmlType([Namespace]:=NS)> Public Class obj_wellbore
            Public nameWell, name As String
            Public commonData As cs_commonData
            Public customData As cs_customData
            <XmlAttribute> Public uidWell, uid As String
        End Class

        <XmlRoot("trajectorys", [Namespace]:=NS), XmlType([Namespace]:=NS)> Public Class obj_trajectorys
            <XmlElement("trajectory")> Public trajectory As obj_trajectory()
            <XmlAttribute> Public version As String = WITSML_1_3_1_1.Version
        End Class

        <XmlType([Namespace]:=NS)> Public Class obj_trajectory
            Public nameWell, nameWellbore, name As String
            Public aziRef As AziRef
            <XmlIgnore> Public aziRefSpecified As Boolean
            <XmlElement("trajectoryStation")> Public trajectoryStation As cs_trajectoryStation()
            Public commonData As cs_commonData
            Public customData As cs_customData
            <XmlAttribute> Public uidWell, uidWellbore, uid As String
        End Class

        <XmlType([Namespace]:=NS)> Public Class cs_trajectoryStation
            Public dTimStn As DateTime
            <XmlIgnore> Public dTimStnSpecified As Boolean
            Public md As measuredDepthCoord
            Public tvd As wellVerticalDepthCoord
            Public incl, azi As planeAngleMeasure
            Public dispNs, dispEw As lengthMeasure
            Public commonData As cs_commonData
            <XmlAttribute> Public uid As String
        End Class

        <XmlRoot("logs", [Namespace]:=NS), XmlType([Namespace]:=NS)> Public Class obj_logs
            <XmlElement("log")> Public log As obj_log()
            <XmlAttribute> Public version As String = WITSML_1_3_1_1.Version
        End Class

        <XmlType([Namespace]:=NS)> Public Class obj_log
            Public nameWell, nameWellbore, name As String
            Public dataRowCount As Integer
            <XmlIgnore> Public dataRowCountSpecified As Boolean
            Public indexType As LogIndexType
            <XmlIgnore> Public indexTypeSpecified As Boolean
            Public startIndex, endIndex As genericMeasure
            Public startDateTimeIndex, endDateTimeIndex As DateTime
            <XmlIgnore> Public startDateTimeIndexSpecified, endDateTimeIndexSpecified As Boolean
            Public indexCurve As indexCurve
            <XmlElement("logCurveInfo")> Public logCurveInfo As cs_logCurveInfo()
            <XmlArrayItem("data", IsNullable:=False)> Public logData As String()
            <XmlAttribute> Public uidWell, uidWellbore, uid As String
        End Class

        <XmlType([Namespace]:=NS)> Public Class cs_logCurveInfo
            Public mnemonic, unit, nullValue As String
            Public columnIndex As Short
            <XmlIgnore> Public columnIndexSpecified As Boolean
            Public curveDescription As String
            Public typeLogData As LogDataType
            <XmlIgnore> Public typeLogDataSpecified As Boolean
            <XmlAttribute> Public uid As String
        End Class

        <XmlRoot("targets", [Namespace]:=NS), XmlType([Namespace]:=NS)> Public Class obj_targets
            <XmlElement("target")> Public target As obj_target()
            <XmlAttribute> Public version As String = WITSML_1_3_1_1.Version
        End Class

        <XmlType([Namespace]:=NS)> Public Class obj_target
            Public nameWell, nameWellbore, name As String
            Public dispNsCenter, dispEwCenter As lengthMeasure
            Public tvd As wellVerticalDepthCoord
            Public dispNsOffset, dispEwOffset, thickAbove, thickBelow As lengthMeasure
            Public dip, strike, rotation As planeAngleMeasure
            Public lenMajorAxis, widMinorAxis As lengthMeasure
            Public typeTargetScope As TargetScope
            <XmlIgnore> Public typeTargetScopeSpecified As Boolean
            Public dispNsSectOrig, dispEwSectOrig As lengthMeasure
            Public aziRef As AziRef
            Public catTarg As String
            <XmlElement("location")> Public location As cs_location()
            <XmlElement("targetSection")> Public targetSection As cs_targetSection()
            Public commonData As cs_commonData
            Public customData As cs_customData
            <XmlAttribute> Public uidWell, uidWellbore, uid As String
        End Class

        <XmlType([Namespace]:=NS)> Public Class cs_targetSection
            Public sectNumber As Integer
            <XmlElement("location")> Public location As cs_location()
            <XmlAttribute> Public uid As String
        End Class

        <XmlRoot("messages", [Namespace]:=NS), XmlType([Namespace]:=NS)> Public Class obj_messages
            <XmlElement("message")> Public message As obj_message()
            <XmlAttribute> Public version As String = WITSML_1_3_1_1.Version
        End Class

        <XmlType([Namespace]:=NS)> Public Class obj_message
            Public nameWell, nameWellbore, name As String
            Public dTim As DateTime
            Public messageText As String
            Public commonData As cs_commonData
            <XmlAttribute> Public uidWell, uidWellbore, uid As String
        End Class

        <XmlRoot("formationMarkers", [Namespace]:=NS), XmlType([Namespace]:=NS)> Public Class obj_formationMarkers
            <XmlElement("formationMarker")> Public formationMarker As obj_formationMarker()
            <XmlAttribute> Public version As String = WITSML_1_3_1_1.Version
        End Class

        <XmlType([Namespace]:=NS)> Public Class obj_formationMarker
            Public nameWell, nameWellbore, name As String
            Public tvdPrognosed As wellVerticalDepthCoord
            Public mdTopSample As measuredDepthCoord
            Public thicknessBed As lengthMeasure
            Public dip, dipDirection As planeAngleMeasure
            Public nameFormation, description As String
            Public commonData As cs_commonData
            Public customData As cs_customData
            <XmlAttribute> Public uidWell, uidWellbore, uid As String
        End Class

        <XmlRoot("wbGeometrys", [Namespace]:=NS), XmlType([Namespace]:=NS)> Public Class obj_wbGeometrys
            <XmlElement("wbGeometry")> Public wbGeometry As obj_wbGeometry()
            <XmlAttribute> Public version As String = WITSML_1_3_1_1.Version
        End Class

        <XmlType([Namespace]:=NS)> Public Class obj_wbGeometry
            Public nameWell, nameWellbore, name As String
            Public dTimReport As DateTime
            <XmlElement("wbGeometrySection")> Public wbGeometrySection As cs_wbGeometrySection()
            Public commonData As cs_commonData
            <XmlAttribute> Public uidWell, uidWellbore, uid As String
        End Class

        <XmlType([Namespace]:=NS)> Public Class cs_wbGeometrySection
            Public typeHoleCasing As String
            Public mdTop, mdBottom As measuredDepthCoord
            Public idSection, odSection As lengthMeasure
            Public wtPerLen As massPerLengthMeasure
            Public diaDrift As lengthMeasure
            <XmlAttribute> Public uid As String
        End Class

    End Module

End Namespace
