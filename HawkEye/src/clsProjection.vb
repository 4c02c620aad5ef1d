' Keeps a curve's projection settings as typed properties and turns them into, and back from, one
' string of separated values. The order of Fields sets where each value sits in that string, and
' both the string constructor and ToString(Separator) walk Fields and reach each property by its
' name through CallByName. Reading always starts from New(), so Target_1 and Target_2 begin at -1
' and every other property at zero or False. A value left empty in the string, or a field that the
' string stops short of, keeps that default.
Option Explicit On

''' <summary>
''' The settings of the projections of a curve. They are kept as one string, the values in the
''' order of Fields joined by a separator ("@"); New(String, String) reads it and ToString(String)
''' writes it.
''' </summary>
Public Class clsProjection
    ''' <summary>
    ''' The position of each name is its slot in the stored string, so inserting or reordering names
    ''' shifts every later value in strings already saved, while a name appended at the end leaves
    ''' them readable. Each name must match a property name exactly, or CallByName fails at run
    ''' time. Split runs on single spaces, so each joined piece ends with one space to keep
    ''' neighbouring names apart.
    ''' </summary>
    Private Shared ReadOnly Fields() As String = Split("AlignAZMProj AlignAutoFlag AlignDLS1Proj AlignDLS2Proj AlignExtensionAfter AlignExtensionBefore AlignExtensionNextTargetFlag AlignIncProj AlignSameDLS " &
        "AlignTangent AlignTargetLeftRight AlignTargetUpDown AlignedColor AligntoTarget2Flag BOTAutoFlag BOTColor BOTDistanceProj BOTExtensionFlag " &
        "BOTToWayPoint BOT_BOT_Color BOT_BOT_Flag BOT_TCL_Color BOT_TCL_Flag BOT_TOT_Color BOT_TOT_Flag BitColor BitDLSProj " &
        "BitExtensionDLS BitExtensionTFO BitProjAutoFlag BitQuijaFlag BitTFOProj BittoSensorProj HorExtension HorStrikeAzmFlag HorStrikeIncFlag " &
        "HorzAutoFlag HorzColor HorzMaxDipDir HorzMaxDipProj HorzRKBTVDProj HorzStrikeDir HorzStrikeInc Q1DLS Q1MD " &
        "Q1TFO Q2AZM Q2DLS Q2INC Q3DLS Q3TVD QuijaAutoFlag QuijaColor QuijaTypeFlag " &
        "SlantAngleProj SlantAutoFlag SlantChkHoldInc SlantColor SlantDLSProj SlantMinLonger SlantMinShorter SlantShorterPath SlantSolveMode " &
        "StraightAddedProj StraightAutoFlag StraightColor StraightTotalProj TLAutoFlag TLColor TLDLS1 TLDLS2 TLDist " &
        "TLTangent TLToWayPoint TVDADDEDProj TVDAutoFlag TVDColor TVDTotalProj Tar1EW Tar1NS Tar1TVD " &
        "Tar2EW Tar2NS Tar2TVD Target_1 Target_2", " ")

    ''' <summary>
    ''' Values are stored as text and converted back to each property's type when read, so a Boolean
    ''' such as SlantChkHoldInc is written as True or False, and text that can't convert to the
    ''' property's type throws in the constructor.
    ''' </summary>
    Public Property AlignAZMProj As Double
    Public Property AlignAutoFlag As Integer
    Public Property AlignDLS1Proj As Double
    Public Property AlignDLS2Proj As Double
    Public Property AlignExtensionAfter As Double
    Public Property AlignExtensionBefore As Double
    Public Property AlignExtensionNextTargetFlag As Integer
    Public Property AlignIncProj As Double
    Public Property AlignSameDLS As Integer
    Public Property AlignTangent As Double
    Public Property AlignTargetLeftRight As Double
    Public Property AlignTargetUpDown As Double
    Public Property AlignedColor As Integer
    Public Property AligntoTarget2Flag As Integer
    Public Property BOTAutoFlag As Integer
    Public Property BOTColor As Integer
    Public Property BOTDistanceProj As Double
    Public Property BOTExtensionFlag As Integer
    Public Property BOTToWayPoint As Integer
    Public Property BOT_BOT_Color As Integer
    Public Property BOT_BOT_Flag As Integer
    Public Property BOT_TCL_Color As Integer
    Public Property BOT_TCL_Flag As Integer
    Public Property BOT_TOT_Color As Integer
    Public Property BOT_TOT_Flag As Integer
    Public Property BitColor As Integer
    Public Property BitDLSProj As Double
    Public Property BitExtensionDLS As Double
    Public Property BitExtensionTFO As Double
    Public Property BitProjAutoFlag As Integer
    Public Property BitQuijaFlag As Integer
    Public Property BitTFOProj As Double
    Public Property BittoSensorProj As Double
    Public Property HorExtension As Double
    Public Property HorStrikeAzmFlag As Integer
    Public Property HorStrikeIncFlag As Integer
    Public Property HorzAutoFlag As Integer
    Public Property HorzColor As Integer
    Public Property HorzMaxDipDir As Double
    Public Property HorzMaxDipProj As Double
    Public Property HorzRKBTVDProj As Double
    Public Property HorzStrikeDir As Double
    Public Property HorzStrikeInc As Double
    Public Property Q1DLS As Double
    Public Property Q1MD As Double
    Public Property Q1TFO As Double
    Public Property Q2AZM As Double
    Public Property Q2DLS As Double
    Public Property Q2INC As Double
    Public Property Q3DLS As Double
    Public Property Q3TVD As Double
    Public Property QuijaAutoFlag As Integer
    Public Property QuijaColor As Integer
    Public Property QuijaTypeFlag As Integer
    Public Property SlantAngleProj As Double
    Public Property SlantAutoFlag As Integer
    Public Property SlantChkHoldInc As Boolean
    Public Property SlantColor As Integer
    Public Property SlantDLSProj As Double
    Public Property SlantMinLonger As Double
    Public Property SlantMinShorter As Double
    Public Property SlantShorterPath As Boolean
    Public Property SlantSolveMode As Integer
    Public Property StraightAddedProj As Double
    Public Property StraightAutoFlag As Integer
    Public Property StraightColor As Integer
    Public Property StraightTotalProj As Double
    Public Property TLAutoFlag As Integer
    Public Property TLColor As Integer
    Public Property TLDLS1 As Double
    Public Property TLDLS2 As Double
    Public Property TLDist As Double
    Public Property TLTangent As Double
    Public Property TLToWayPoint As Integer
    Public Property TVDADDEDProj As Double
    Public Property TVDAutoFlag As Integer
    Public Property TVDColor As Integer
    Public Property TVDTotalProj As Double
    Public Property Tar1EW As Double
    Public Property Tar1NS As Double
    Public Property Tar1TVD As Double
    Public Property Tar2EW As Double
    Public Property Tar2NS As Double
    Public Property Tar2TVD As Double
    Public Property Target_1 As Integer
    Public Property Target_2 As Integer

    ''' <summary>
    ''' These -1 defaults are the only non-zero starting values, and the string constructor relies
    ''' on them for the fields it leaves unset.
    ''' </summary>
    Public Sub New()
        Target_1 = -1
        Target_2 = -1
    End Sub

    ''' <summary>Reads settings that ToString wrote; fields missing at the end keep their defaults.</summary>
    Public Sub New(ByVal Settings As String, ByVal Separator As String)
        ' Runs first, so the -1 defaults are in place before any stored value is applied over
        ' them.
        Me.New()
        Dim values() As String = Split(Settings, Separator)
        ' Min bounds the loop by both lengths. Values beyond the last field are ignored, and
        ' fields past the last value keep their defaults: with "@" as separator, "1@2" sets only
        ' AlignAZMProj to 1 and AlignAutoFlag to 2.
        For i As Integer = 0 To Math.Min(values.Length, Fields.Length) - 1
            ' An empty value is skipped rather than converted, so "1@@3" leaves AlignDLS1Proj at
            ' its default while setting the fields on either side.
            If values(i) <> "" Then CallByName(Me, Fields(i), CallType.Let, values(i))
        Next
    End Sub

    ''' <summary>
    ''' Writes every field in Fields order, defaults included, so the string always has one value
    ''' per field and reads back through New(String, String) onto the same properties.
    ''' </summary>
    Public Overloads Function ToString(ByVal Separator As String) As String
        Return String.Join(Separator, Fields.Select(Function(f) CStr(CallByName(Me, f, CallType.Get))))
    End Function
End Class
