' Holds the dimensions and options of a unit made of bays, tube bundles, fans, plenums, headers,
' nozzles and walkways, and renders one of four views of it into the DrawingBox hosted by
' ZDiagram. The constructor builds the EDRDraw renderer over that box, creates a Dataset that
' points back to this control, and loads defaults. Each resize fits the box to
' PreferredAspectRatio and calls Display. Display picks the Drawings routine for the current view,
' records the picture's world extents, and closes the output into the ghmf handle that
' ACDrawings_Paint replays. Export, printing and shell zoom all go through the same Drawing and
' Diagram objects, and printing reuses ghmf and OldAspectRatio from the last Display.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports AspenTech.EDR.Drawing
Imports AspenTech.EDR.Infrastructure.Events
Imports AspenTech.EDR.Infrastructure.Interfaces
Imports ATVDrawUtils
Imports ATVDrawUtils.EDRDraw

Partial Public Class ACDrawings
    Inherits System.Windows.Controls.UserControl
    Implements IShellZoomable
    Implements System.ComponentModel.INotifyPropertyChanged
    '#####################################################################################################################
    '##### Put your property declarations below
    '#####################################################################################################################

    Private moved As Boolean
    Private firstPosition As Point
    Private panFirstPosition As Point
    Private Const def_Margin As Double = 30
    Private zoomRectangle As System.Windows.Shapes.Rectangle
    Private zoomRectangleStrokeDashArray As Double() = New Double() {1, 1}

    ''' <summary>
    ''' Button codes carried by MouseClickEventArgs; the right-button handler sends
    ''' MouseRightButton, which is 2.
    ''' </summary>
    Private Const MouseLeftButton As Short = 1
    Private Const MouseRightButton As Short = 2
    Private Const vbTwips As Short = 1

#Region " Drawing Size Variables "

    ''' <summary>
    ''' Every property in this region writes straight into its m_ field, with no validation and no
    ''' redraw, so a new value shows only after Display runs again.
    ''' </summary>
    Public Property SideFrameAngle() As Single
        Get
            Return (m_SideFrameAngle)
        End Get
        Set(ByVal Value As Single)
            m_SideFrameAngle = Value
        End Set
    End Property

    Public Property DrainageAngle() As Single
        Get
            Return (m_DrainageAngle)
        End Get
        Set(ByVal Value As Single)
            m_DrainageAngle = Value
        End Set
    End Property

    Friend Property HeightOfBundleAboveGround() As Single
        Get
            Return (m_HeightOfBundleAboveGround)
        End Get
        Set(ByVal Value As Single)
            m_HeightOfBundleAboveGround = Value
        End Set
    End Property

    Friend Property OriginOffsetZ() As Single
        Get
            Return (m_OriginOffsetZ)
        End Get
        Set(ByVal Value As Single)
            m_OriginOffsetZ = Value
        End Set
    End Property

    Public Property FanMotorAngle0() As Single
        Get
            Return (m_FanMotorAngle0)
        End Get
        Set(ByVal Value As Single)
            m_FanMotorAngle0 = Value
        End Set
    End Property

    Public Property HorizontalFanShafts() As Single
        Get
            Return (m_HorizontalFanShafts)
        End Get
        Set(ByVal Value As Single)
            m_HorizontalFanShafts = Value
        End Set
    End Property

    Public Property FanDiameter() As Single
        Get
            Return (m_FanDiameter)
        End Get
        Set(ByVal Value As Single)
            m_FanDiameter = Value
        End Set
    End Property

    Public Property SharedSupports() As Boolean
        Get
            Return (m_SharedSupports)
        End Get
        Set(ByVal Value As Boolean)
            m_SharedSupports = Value
        End Set
    End Property

    ''' <summary>
    ''' SetUpDefaults starts this at 5.
    ''' </summary>
    Public Property NumberOfBaysPerUnit() As Short
        Get
            Return (m_NumberOfBaysPerUnit)
        End Get
        Set(ByVal Value As Short)
            m_NumberOfBaysPerUnit = Value
        End Set
    End Property

    Friend Property OriginOffsetX() As Single
        Get
            Return (m_OriginOffsetX)
        End Get
        Set(ByVal Value As Single)
            m_OriginOffsetX = Value
        End Set
    End Property

    Public Property OutputUnits() As Short
        Get
            Return (m_OutputUnits)
        End Get
        Set(ByVal Value As Short)
            m_OutputUnits = Value
        End Set
    End Property

    ''' <summary>
    ''' SetUpDefaults starts this at 2.
    ''' </summary>
    Public Property NumberOfBundlesPerBay() As Short
        Get
            Return (m_NumberOfBundlesPerBay)
        End Get
        Set(ByVal Value As Short)
            m_NumberOfBundlesPerBay = Value
        End Set
    End Property

    Public Property BundleToBundleClearance() As Single
        Get
            Return (m_BundleToBundleClearance)
        End Get
        Set(ByVal Value As Single)
            m_BundleToBundleClearance = Value
        End Set
    End Property

    Public Property BayToBayClearance() As Single
        Get
            Return (m_BayToBayClearance)
        End Get
        Set(ByVal Value As Single)
            m_BayToBayClearance = Value
        End Set
    End Property

    Public Property NumberOfInletNozzles() As Short
        Get
            Return (m_NumberOfInletNozzles)
        End Get
        Set(ByVal Value As Short)
            m_NumberOfInletNozzles = Value
        End Set
    End Property

    Public Property NumberOfOutletNozzles() As Short
        Get
            Return (m_NumberOfOutletNozzles)
        End Get
        Set(ByVal Value As Short)
            m_NumberOfOutletNozzles = Value
        End Set
    End Property

    Public Property InletNozzleOffsetToTubes() As Single
        Get
            Return (m_InletNozzleOffsetToTubes)
        End Get
        Set(ByVal Value As Single)
            m_InletNozzleOffsetToTubes = Value
        End Set
    End Property

    Public Property OutletNozzleOffsetToTubes() As Single
        Get
            Return (m_OutletNozzleOffsetToTubes)
        End Get
        Set(ByVal Value As Single)
            m_OutletNozzleOffsetToTubes = Value
        End Set
    End Property

    ''' <summary>
    ''' Default indexer, so ctl(i) reads or writes an inlet nozzle offset; the backing array is
    ''' declared with upper bound G_iNz (5), so only indices 0 to 5 are valid and anything else
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Default Friend Property InletNozzleOffset(ByVal Index As Short) As Single
        Get
            Return (m_InletNozzleOffset(Index))
        End Get
        Set(ByVal Value As Single)
            m_InletNozzleOffset(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Same bounds as the inlet offsets: indices 0 to 5, sized by G_iNz.
    ''' </summary>
    Friend Property OutletNozzleOffset(ByVal Index As Short) As Single
        Get
            Return (m_OutletNozzleOffset(Index))
        End Get
        Set(ByVal Value As Single)
            m_OutletNozzleOffset(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' SetUpDefaults starts this at 2.
    ''' </summary>
    Public Property NumberOfFansPerBay() As Short
        Get
            Return (m_NumberOfFansPerBay)
        End Get
        Set(ByVal Value As Short)
            m_NumberOfFansPerBay = Value
        End Set
    End Property

    Public Property NumberOfSupportLegs() As Short
        Get
            Return (m_NumberOfSupportLegs)
        End Get
        Set(ByVal Value As Short)
            m_NumberOfSupportLegs = Value
        End Set
    End Property

    ''' <summary>
    ''' Display treats walkways as requested when any of the three walkway flags is True, and then
    ''' draws only if MaxRailingPostSpacing is positive.
    ''' </summary>
    Public Property DrawWalkwaysBetweenBays() As Boolean
        Get
            Return (m_DrawWalkwaysBetweenBays)
        End Get
        Set(ByVal Value As Boolean)
            m_DrawWalkwaysBetweenBays = Value
        End Set
    End Property

    Public Property DrawWalkwaysUnderFans() As Boolean
        Get
            Return (m_DrawWalkwaysUnderFans)
        End Get
        Set(ByVal Value As Boolean)
            m_DrawWalkwaysUnderFans = Value
        End Set
    End Property

    ''' <summary>
    ''' Display draws nothing while this is 3; SetUpDefaults starts it at 1.
    ''' </summary>
    Public Property FanType() As Short
        Get
            Return (m_FanType)
        End Get
        Set(ByVal Value As Short)
            m_FanType = Value
        End Set
    End Property

    Public Property DrawHeaderWalkways() As Boolean
        Get
            Return (m_DrawHeaderWalkways)
        End Get
        Set(ByVal Value As Boolean)
            m_DrawHeaderWalkways = Value
        End Set
    End Property

    Public Property InletNozzleFlangeDiameter() As Single
        Get
            Return (m_InletNozzleFlangeDiameter)
        End Get
        Set(ByVal Value As Single)
            m_InletNozzleFlangeDiameter = Value
        End Set
    End Property

    Public Property OutletNozzleFlangeDiameter() As Single
        Get
            Return (m_OutletNozzleFlangeDiameter)
        End Get
        Set(ByVal Value As Single)
            m_OutletNozzleFlangeDiameter = Value
        End Set
    End Property

    Public Property NumberOfTubesidePasses() As Short
        Get
            Return (m_NumberOfTubesidePasses)
        End Get
        Set(ByVal Value As Short)
            ' Setting the pass count also recomputes OddPasses, and this overwrites any earlier
            ' direct assignment to OddPasses.
            m_NumberOfTubesidePasses = Value
            m_OddPasses = True
            ' Int(n / 2) drops the half, so n - 2 * Int(n / 2) is the remainder: 3 passes give 3 -
            ' 2 = 1, so OddPasses stays True; 4 passes give 4 - 4 = 0, which is below 0.1, so it
            ' becomes False.
            If m_NumberOfTubesidePasses - 2 * Int(m_NumberOfTubesidePasses / 2) < 0.1 Then m_OddPasses = False
        End Set
    End Property

    ''' <summary>
    ''' Can also be set directly, but the next NumberOfTubesidePasses assignment replaces it.
    ''' </summary>
    Friend Property OddPasses() As Boolean
        Get
            Return (m_OddPasses)
        End Get
        Set(ByVal Value As Boolean)
            m_OddPasses = Value
        End Set
    End Property

    ''' <summary>
    ''' SetUpDefaults starts this at 9000.
    ''' </summary>
    Public Property TubeLength() As Single
        Get
            Return (m_TubeLength)
        End Get
        Set(ByVal Value As Single)
            m_TubeLength = Value
        End Set
    End Property

    Friend Property MotorBelowFans() As Boolean
        Get
            Return (m_MotorBelowFans)
        End Get
        Set(ByVal Value As Boolean)
            m_MotorBelowFans = Value
        End Set
    End Property

    Public Property FanMotorOrientation() As Short
        Get
            Return (m_FanMotorOrientation)
        End Get
        Set(ByVal Value As Short)
            m_FanMotorOrientation = Value
        End Set
    End Property

    Public Property FanMotorDiameter() As Single
        Get
            Return (m_FanMotorDiameter)
        End Get
        Set(ByVal Value As Single)
            m_FanMotorDiameter = Value
        End Set
    End Property

    Public Property MotorDiameterRatio1() As Single
        Get
            Return (m_MotorDiameterRatio1)
        End Get
        Set(ByVal Value As Single)
            m_MotorDiameterRatio1 = Value
        End Set
    End Property

    Public Property MotorDiameterRatio0() As Single
        Get
            Return (m_MotorDiameterRatio0)
        End Get
        Set(ByVal Value As Single)
            m_MotorDiameterRatio0 = Value
        End Set
    End Property

    Public Property FanMotorShaftDiameter() As Single
        Get
            Return (m_FanMotorShaftDiameter)
        End Get
        Set(ByVal Value As Single)
            m_FanMotorShaftDiameter = Value
        End Set
    End Property

    Public Property FanMotorAngle1() As Single
        Get
            Return (m_FanMotorAngle1)
        End Get
        Set(ByVal Value As Single)
            m_FanMotorAngle1 = Value
        End Set
    End Property

    Public Property FanMotorShaftLength() As Single
        Get
            Return (m_FanMotorShaftLength)
        End Get
        Set(ByVal Value As Single)
            m_FanMotorShaftLength = Value
        End Set
    End Property

    Public Property FanMotorLength() As Single
        Get
            Return (m_FanMotorLength)
        End Get
        Set(ByVal Value As Single)
            m_FanMotorLength = Value
        End Set
    End Property

    Public Property CornerRadiusRatio0() As Single
        Get
            Return (m_CornerRadiusRatio0)
        End Get
        Set(ByVal Value As Single)
            m_CornerRadiusRatio0 = Value
        End Set
    End Property

    Public Property CornerRadiusRatio1() As Single
        Get
            Return (m_CornerRadiusRatio1)
        End Get
        Set(ByVal Value As Single)
            m_CornerRadiusRatio1 = Value
        End Set
    End Property

    Public Property MotorLengthRatio0() As Single
        Get
            Return (m_MotorLengthRatio0)
        End Get
        Set(ByVal Value As Single)
            m_MotorLengthRatio0 = Value
        End Set
    End Property

    Public Property MotorLengthRatio1() As Single
        Get
            Return (m_MotorLengthRatio1)
        End Get
        Set(ByVal Value As Single)
            m_MotorLengthRatio1 = Value
        End Set
    End Property

    Public Property FanEntryType() As Short
        Get
            Return (m_FanEntryType)
        End Get
        Set(ByVal Value As Short)
            m_FanEntryType = Value
        End Set
    End Property

    Friend Property FanEntryRatio() As Single
        Get
            Return (m_FanEntryRatio)
        End Get
        Set(ByVal Value As Single)
            m_FanEntryRatio = Value
        End Set
    End Property

    Public Property PlenumType() As Short
        Get
            Return (m_PlenumType)
        End Get
        Set(ByVal Value As Short)
            m_PlenumType = Value
        End Set
    End Property

    Public Property FanDiameterRatio() As Single
        Get
            Return (m_FanDiameterRatio)
        End Get
        Set(ByVal Value As Single)
            m_FanDiameterRatio = Value
        End Set
    End Property

    Public Property SingleSideFrameWidth() As Single
        Get
            Return (m_SingleSideFrameWidth)
        End Get
        Set(ByVal Value As Single)
            m_SingleSideFrameWidth = Value
        End Set
    End Property

    Public Property WalkwayThickness() As Single
        Get
            Return (m_WalkwayThickness)
        End Get
        Set(ByVal Value As Single)
            m_WalkwayThickness = Value
        End Set
    End Property

    Public Property RailingHeight() As Single
        Get
            Return (m_RailingHeight)
        End Get
        Set(ByVal Value As Single)
            m_RailingHeight = Value
        End Set
    End Property

    Public Property FanWalkwayWidth() As Single
        Get
            Return (m_FanWalkwayWidth)
        End Get
        Set(ByVal Value As Single)
            m_FanWalkwayWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' With any walkway flag on, Display draws only when this is greater than zero; SetUpDefaults
    ''' does not set it, so it is 0 on a new control.
    ''' </summary>
    Public Property MaxRailingPostSpacing() As Single
        Get
            Return (m_MaxRailingPostSpacing)
        End Get
        Set(ByVal Value As Single)
            m_MaxRailingPostSpacing = Value
        End Set
    End Property

    Public Property HeaderWalkwayWidth() As Single
        Get
            Return (m_HeaderWalkwayWidth)
        End Get
        Set(ByVal Value As Single)
            m_HeaderWalkwayWidth = Value
        End Set
    End Property

    Public Property BayWalkwayWidth() As Single
        Get
            Return (m_BayWalkwayWidth)
        End Get
        Set(ByVal Value As Single)
            m_BayWalkwayWidth = Value
        End Set
    End Property

    Public Property InletNozzleOrientation() As Single
        Get
            Return (m_InletNozzleOrientation)
        End Get
        Set(ByVal Value As Single)
            m_InletNozzleOrientation = Value
        End Set
    End Property

    Public Property OutletNozzleOrientation() As Single
        Get
            Return (m_OutletNozzleOrientation)
        End Get
        Set(ByVal Value As Single)
            m_OutletNozzleOrientation = Value
        End Set
    End Property

    Public Property InletNozzleOutsideDiameter() As Single
        Get
            Return (m_InletNozzleOutsideDiameter)
        End Get
        Set(ByVal Value As Single)
            m_InletNozzleOutsideDiameter = Value
        End Set
    End Property

    Public Property OutletNozzleOutsideDiameter() As Single
        Get
            Return (m_OutletNozzleOutsideDiameter)
        End Get
        Set(ByVal Value As Single)
            m_OutletNozzleOutsideDiameter = Value
        End Set
    End Property

    Public Property InletNozzleInsideDiameter() As Single
        Get
            Return (m_InletNozzleInsideDiameter)
        End Get
        Set(ByVal Value As Single)
            m_InletNozzleInsideDiameter = Value
        End Set
    End Property

    Public Property OutletNozzleInsideDiameter() As Single
        Get
            Return (m_OutletNozzleInsideDiameter)
        End Get
        Set(ByVal Value As Single)
            m_OutletNozzleInsideDiameter = Value
        End Set
    End Property

    Friend Property LeftMargin() As Single
        Get
            Return (m_LeftMargin)
        End Get
        Set(ByVal Value As Single)
            m_LeftMargin = Value
        End Set
    End Property

    Friend Property RightMargin() As Single
        Get
            Return (m_RightMargin)
        End Get
        Set(ByVal Value As Single)
            m_RightMargin = Value
        End Set
    End Property

    Friend Property BottomMargin() As Single
        Get
            Return (m_BottomMargin)
        End Get
        Set(ByVal Value As Single)
            m_BottomMargin = Value
        End Set
    End Property

    Friend Property TopMargin() As Single
        Get
            Return (m_TopMargin)
        End Get
        Set(ByVal Value As Single)
            m_TopMargin = Value
        End Set
    End Property

    Public Property DistanceHeaderToWalkwayFloor() As Single
        Get
            Return (m_DistanceHeaderToWalkwayFloor)
        End Get
        Set(ByVal Value As Single)
            m_DistanceHeaderToWalkwayFloor = Value
        End Set
    End Property

    Public Property OffsetHeaderWalkwaysToHeaders() As Single
        Get
            Return (m_OffsetHeaderWalkwaysToHeaders)
        End Get
        Set(ByVal Value As Single)
            m_OffsetHeaderWalkwaysToHeaders = Value
        End Set
    End Property

    Public Property OffsetOfFanWalkwaysFromFan() As Single
        Get
            Return (m_OffsetOfFanWalkwaysFromFan)
        End Get
        Set(ByVal Value As Single)
            m_OffsetOfFanWalkwaysFromFan = Value
        End Set
    End Property

    Public Property XOffsetOfFanFromPlenum() As Single
        Get
            Return (m_XOffsetOfFanFromPlenum)
        End Get
        Set(ByVal Value As Single)
            m_XOffsetOfFanFromPlenum = Value
        End Set
    End Property

    Public Property BayAndFanWalkwaysBelowFanRings() As Single
        Get
            Return (m_BayAndFanWalkwaysBelowFanRings)
        End Get
        Set(ByVal Value As Single)
            m_BayAndFanWalkwaysBelowFanRings = Value
        End Set
    End Property

    Public Property OffsetOfBayWalkways() As Single
        Get
            Return (m_OffsetOfBayWalkways)
        End Get
        Set(ByVal Value As Single)
            m_OffsetOfBayWalkways = Value
        End Set
    End Property

    Public Property LengthOfFanWalkwaysBeyondFirstAndLastFan() As Single
        Get
            Return (m_LengthOfFanWalkwaysBeyondFirstAndLastFan)
        End Get
        Set(ByVal Value As Single)
            m_LengthOfFanWalkwaysBeyondFirstAndLastFan = Value
        End Set
    End Property
#End Region


#Region "Added from DrawingBoxProperty"


    ''' <summary>
    ''' Set to False on each right-button press and sent out with ExcelEnabled.
    ''' </summary>
    Dim bExcel As Boolean

    Private m_OutputUnits As Short


    ''' <summary>
    ''' Raised only by the right-button handler, and only while the right button is reported as
    ''' pressed.
    ''' </summary>
    Public Event MouseClick(ByVal Sender As Object, ByVal e As MouseClickEventArgs)


    ''' <summary>
    ''' Raised by Display when the new ratio differs from OldAspectRatio by more than 0.0001.
    ''' </summary>
    Public Event AspectRatioChanged(ByVal Sender As Object, ByVal e As AspectRatioChangedEventArgs)

    ''' <summary>
    ''' Raised on every right-button press made while not printing, always carrying False.
    ''' </summary>
    Public Event ExcelEnabled(ByVal Sender As Object, ByVal e As ExcelEnabledEventArgs)


    ''' <summary>
    ''' Selects which Drawings routine Display and SaveAsDXF call: Plan uses UnitPlan, Front uses
    ''' UnitFront, Side uses UnitSide and Unit uses UnitSettingPlan.
    ''' </summary>
    Public Enum eACDisplayType
        acdtPlan
        acdtFront
        acdtSide
        acdtUnit
    End Enum

    ''' <summary>
    ''' SavePictureAs handles DXF and the raster types; the obsolete members match no Case there, so
    ''' nothing is written for them. dtMetaFile is the zero value, so an unassigned m_DrawingType
    ''' equals it.
    ''' </summary>
    Public Enum eDrawingType
        <Obsolete("MetaFile not supported yet. ")>
        dtMetaFile
        dtDXF
        <Obsolete("SVG not supported yet. ")>
        dtSVG
        <Obsolete("VML not supported yet. ")>
        dtVML
        dtBMP
        <Obsolete("MetaFile not supported yet. ")>
        dtPlaceableMetafile
        dtPNG
        dtJPEG
        dtGIF
        dtTIFF
        dtWMP
    End Enum

    ''' <summary>
    ''' Sends the last closed picture (hMf) to a printer context, passing the inverse of the ratio
    ''' saved by the last successful Display; before that OldAspectRatio is 0 and the Single
    ''' division yields infinity.
    ''' </summary>
    Public Function PrintToDeviceContext(ByRef hdcPrint As Integer,
                                               ByRef XStart As Single,
                                               ByRef yStart As Single,
                                               ByRef XSize As Single,
                                               ByRef YSize As Single) As Integer

        Drawing.PrintToDeviceContext(hdcPrint, XStart, yStart, XSize, YSize, hMf, 1 / OldAspectRatio)

    End Function

    ''' <summary>
    ''' Every render, print, save and zoom call reaches the drawing surface through this box inside
    ''' the ZDiagram element.
    ''' </summary>
    Public ReadOnly Property Diagram As DrawingBox
        Get
            Return Me.ZDiagram.Drawing_Box
        End Get
    End Property

    ''' <summary>
    ''' Height-to-width ratio used to size the box; every current view returns the same constant,
    ''' and a display type outside the enum falls through with 0.
    ''' </summary>
    Public ReadOnly Property PreferredAspectRatio As Single
        Get
            Dim dDefault As Single
            Select Case m_DisplayType
                Case eACDisplayType.acdtPlan
                    dDefault = 0.73913043478260874#
                Case eACDisplayType.acdtFront
                    dDefault = 0.73913043478260874#
                Case eACDisplayType.acdtSide
                    dDefault = 0.73913043478260874#
                Case eACDisplayType.acdtUnit
                    dDefault = 0.73913043478260874#
            End Select

            Return dDefault

        End Get
    End Property

    ''' <summary>
    ''' Handle from Drawing.CloseFile after the last successful Display; it is used as a Boolean, so
    ''' zero means there is nothing to replay or print.
    ''' </summary>
    Private ghmf As Integer
    Public ReadOnly Property hMf() As Integer
        Get
            Return ghmf
        End Get

    End Property

    ''' <summary>
    ''' The flag is stored even when Diagram is missing; while it is True, right clicks are ignored
    ''' and setting EnableScrollBar switches the box's scroll bar off.
    ''' </summary>
    Public WriteOnly Property IsPrinting() As Boolean
        Set(ByVal value As Boolean)
            m_bPrinting = value
            If Not Diagram Is Nothing Then Diagram.IsPrinting = value
        End Set
    End Property

    ''' <summary>
    ''' Raises PropertyChanged on every set; while printing, the box's scroll bar is forced off
    ''' whatever value is given.
    ''' </summary>
    Public Property EnableScrollBar() As Boolean
        Get
            Return m_bEnableScrollBar
        End Get
        Set(ByVal value As Boolean)
            m_bEnableScrollBar = value
            OnPropertyChanged("EnableScrollBar")
            If m_bPrinting Then Diagram.EnableScrollBar(False)
        End Set
    End Property

    ''' <summary>
    ''' Backs the DXF property only; SaveAsDXF drives export through Drawing.DXF instead.
    ''' </summary>
    Dim giDXF As Boolean

    ''' <summary>
    ''' Ratio recorded by the last successful Display, 0 before that; Display compares against it to
    ''' decide on AspectRatioChanged, and the print paths invert it.
    ''' </summary>
    Dim OldAspectRatio As Single

    ''' <summary>
    ''' When True, ACDrawings_Paint clears the box but replays nothing.
    ''' </summary>
    Dim m_InhibitDrawing As Boolean

    Dim m_DisplayType As eACDisplayType

#End Region




#Region " Print Unit "


#End Region
#Region " Private Variable Declarations "

    ''' <summary>
    ''' Display compares this with m_DisplayType and drops the zoom state when the two differ.
    ''' </summary>
    Private m_OldDisplayType As eACDisplayType

    Private m_DrawingType As eDrawingType

    Private m_FileName As String
    Private sInputFile As String
    ''' <summary>
    ''' Target file handed to the Drawings routines; it is empty for on-screen drawing and holds the
    ''' export name only while SaveAsDXF runs.
    ''' </summary>
    Private gsMetaFileName As String
    Private gsFileName As String
    Private gsDXFFilename As String
    Private gsWeightsFilename As String

    ''' <summary>
    ''' When Zoomed is True, ACDrawings_Paint replays at fScale, restores lPos and tPos from the
    ''' saved copies, and then applies the Zoomed* extents as the scale.
    ''' </summary>
    Private Zoomed As Boolean
    Private lPos As Single
    Private tPos As Single
    Private SavedlPos As Single
    Private SavedtPos As Single

    ''' <summary>
    ''' Renderer bound to Diagram, created in UserControl_Initialize and released in
    ''' UserControl_Terminate.
    ''' </summary>
    Private Drawing As EDRDraw

    ''' <summary>
    ''' Passed to every Drawings routine; its Drawings member points back to this control, and
    ''' Display skips drawing when its BundleType equals -30000.
    ''' </summary>
    Private m_Dataset As Dataset


    ''' <summary>
    ''' World extents applied with Diagram.Scale on a zoomed repaint.
    ''' </summary>
    Private ZoomedRight As Single
    Private ZoomedLeft As Single
    Private ZoomedTop As Single
    Private ZoomedBottom As Single

    ''' <summary>
    ''' Multiplies the client width and height when the zoomed picture is replayed.
    ''' </summary>
    Dim fScale As Single


    Dim XL As Single
    Dim XS As Single
    Dim YS As Single
    Dim YL As Single
    Dim bBox As Boolean

    ''' <summary>
    ''' World extents of the last drawing, set by Display from the routine's outputs; an unzoomed
    ''' repaint maps the box onto them so later coordinates line up with the picture.
    ''' </summary>
    Dim gsXSize As Single
    Dim gsLeft As Single
    Dim gsTop As Single
    Dim gsYSize As Single

    ''' <summary>
    ''' G_iFa sizes the fan Z-offset array (26 slots, 0 to 25) and G_iNz sizes the nozzle offset
    ''' arrays (6 slots); TA_LEFT and TA_TOP are the alignment arguments Display passes to
    ''' WriteTextAlign.
    ''' </summary>
    Const G_iFa As Short = 25, G_iNz As Short = 5, TA_LEFT As Short = 0, TA_TOP As Short = 0

#End Region


#Region " Property variables "

    Private m_HeightOfBundleAboveGround As Single

    Private m_OriginOffsetX As Single
    Private m_OriginOffsetZ As Single

    Private m_NumberOfBaysPerUnit As Short


    Private m_NumberOfBundlesPerBay As Short

    Private m_NumberOfFansPerBay As Short


    Private m_NumberOfTubesidePasses As Short
    Private m_OddPasses As Boolean

    Private m_LeftMargin As Single
    Private m_RightMargin As Single
    Private m_BottomMargin As Single
    Private m_TopMargin As Single
    ''' <summary>
    ''' Both lists are created lazily by their getters, so they are never Nothing when read through
    ''' the properties.
    ''' </summary>
    Private m_TitleHeadings As List(Of String)
    Private m_Notes As List(Of String)
    Private mSimplifyDrawingText As String
    Private m_SideFrameAngle As Single

    Private m_DrainageAngle As Single
    Private m_BundleToBundleClearance As Single

    Private m_BayToBayClearance As Single

    Private m_TubeLength As Single

    Private m_SingleSideFrameWidth As Single

    Private m_FinOutsideDiameter As Single
    Private m_TubeOutsideDiameter As Single

    Private m_BundleType As Short

    Private m_MaximumNumberOfTubesPerRow As Short
    Private m_TransverseTubePitch As Single
    Private m_LongitudinalTubePitch As Single
    Private m_TubePerBund As Short
    Private m_NumberOfTubeRows As Short
    Private m_TubeLayoutAngle As Single

    Private m_BundleToFirstTubeRowClearance As Single
    Private m_BundleToLastTubeRowClearance As Single
    Private m_FrameType As Single
    Private m_EquipType As Short

    Private m_InletHeaderWallThickness As Single
    Private m_InletHeaderDepth As Single
    Private m_OtherHeaderWallThickness As Single
    Private m_OtherHeaderDepth As Single
    Private m_BottomHeaderToTubeClearance As Single

    Private m_TopHeaderToTubeClearance As Single
    Private m_InletHeaderTubesheetThickness As Single
    Private m_OtherHeaderTubesheetThickness As Single
    Private m_HeaderToBundleClearance As Single

    Private m_FanType As Short
    Private m_FanDiameter As Single

    Dim m_FanEntryType As Short

    Private m_FanEntryRatio As Single

    Private m_PlenumType As Short

    Private m_FanDiameterRatio As Single
    Private m_XOffsetOfFanFromPlenum As Single

    ''' <summary>
    ''' Upper bound G_iFa gives indices 0 to 25; SetUpDefaults zeroes only 1 to 6.
    ''' </summary>
    Private m_ZOffsetOfFanFromPlenum(G_iFa) As Single

    Private m_FanRingToDiameterRatio As Single

    Private m_RatioFanRingToPlenum As Single

    Private m_FanEntryLipWidth As Single


    Private m_PlenumToBundleClearance As Single
    Private m_PlenumToFanDiameterRatio As Single
    Private m_PlenumToTubesheetClearance As Single
    Private m_FanMotorAngle0 As Single
    Private m_FanMotorAngle1 As Single
    Private m_HorizontalFanShafts As Single
    Private m_FanMotorDiameter As Single
    Private m_FanMotorLength As Single
    Private m_FanMotorShaftDiameter As Single
    Private m_FanMotorShaftLength As Single
    Private m_FanMotorOrientation As Short

    Private m_MotorLengthRatio0 As Single
    Private m_MotorLengthRatio1 As Single

    Private m_MotorDiameterRatio0 As Single
    Private m_MotorDiameterRatio1 As Single

    Dim m_CornerRadiusRatio0 As Single
    Dim m_CornerRadiusRatio1 As Single

    Dim m_MotorBelowFans As Boolean

    Private m_DistanceFanShaftFromCentre As Single
    Private m_SharedSupports As Boolean
    Dim m_NumberOfSupportLegs As Short

    Private m_FanEntryDiameterRatio As Single

    Private m_LegsToPlenumClearance As Single
    Private m_CornerSupportLegWidth As Single
    Private m_CornerSupportLegDepth As Single
    Private m_LegsToPlenumEndsClearance As Single


    Private m_InletNozzleFlangeDiameter As Single
    Private m_OutletNozzleFlangeDiameter As Single
    ''' <summary>
    ''' Upper bound G_iNz gives six offsets per side, indices 0 to 5.
    ''' </summary>
    Private m_InletNozzleOffset(G_iNz) As Single
    Private m_OutletNozzleOffset(G_iNz) As Single
    Private m_InletNozzleOffsetToTubes As Single
    Private m_OutletNozzleOffsetToTubes As Single
    Private m_NumberOfInletNozzles As Short
    Private m_NumberOfOutletNozzles As Short
    Private m_InletNozzleOrientation As Single
    Private m_OutletNozzleOrientation As Single

    Private m_InletNozzleOutsideDiameter As Single
    Private m_OutletNozzleOutsideDiameter As Single

    Private m_InletNozzleInsideDiameter As Single
    Private m_OutletNozzleInsideDiameter As Single
    Private m_InletNozzleLength As Single
    Private m_OutletNozzleLength As Single
    Private m_InletNozzleFlangeThickness As Single
    Private m_OutletNozzleFlangeThickness As Single


    Private m_DrawWalkwaysBetweenBays As Boolean
    Private m_DrawWalkwaysUnderFans As Boolean
    Private m_DrawHeaderWalkways As Boolean

    Private m_WalkwayThickness As Single
    Private m_RailingHeight As Single
    Private m_FanWalkwayWidth As Single
    Dim m_MaxRailingPostSpacing As Single
    Dim m_HeaderWalkwayWidth As Single
    Dim m_BayWalkwayWidth As Single
    Dim m_DistanceHeaderToWalkwayFloor As Single
    Dim m_OffsetHeaderWalkwaysToHeaders As Single
    Dim m_OffsetOfFanWalkwaysFromFan As Single
    Dim m_BayAndFanWalkwaysBelowFanRings As Single

    Dim m_OffsetOfBayWalkways As Single
    Dim m_LengthOfFanWalkwaysBeyondFirstAndLastFan As Single

    ''' <summary>
    ''' Set only through IsPrinting; it blocks right-click handling and forces the scroll bar off.
    ''' </summary>
    Private m_bPrinting As Boolean = False

    Public Property FanEntryDiameterRatio() As Single
        Get
            Return (m_FanEntryDiameterRatio)
        End Get
        Set(ByVal Value As Single)
            m_FanEntryDiameterRatio = Value
        End Set
    End Property

    Public Property LegsToPlenumClearance() As Single
        Get
            Return (m_LegsToPlenumClearance)
        End Get
        Set(ByVal Value As Single)
            m_LegsToPlenumClearance = Value
        End Set
    End Property

    Public Property CornerSupportLegWidth() As Single
        Get
            Return (m_CornerSupportLegWidth)
        End Get
        Set(ByVal Value As Single)
            m_CornerSupportLegWidth = Value
        End Set
    End Property

    Public Property LegsToPlenumEndsClearance() As Single
        Get
            Return (m_LegsToPlenumEndsClearance)
        End Get
        Set(ByVal Value As Single)
            m_LegsToPlenumEndsClearance = Value
        End Set
    End Property

    Public Property CornerSupportLegDepth() As Single
        Get
            Return (m_CornerSupportLegDepth)
        End Get
        Set(ByVal Value As Single)
            m_CornerSupportLegDepth = Value
        End Set
    End Property


    Public Property DistanceFanShaftFromCentre() As Single
        Get
            Return (m_DistanceFanShaftFromCentre)
        End Get
        Set(ByVal Value As Single)
            m_DistanceFanShaftFromCentre = Value
        End Set
    End Property

    Public Property FanRingToDiameterRatio() As Single
        Get
            Return (m_FanRingToDiameterRatio)
        End Get
        Set(ByVal Value As Single)
            m_FanRingToDiameterRatio = Value
        End Set
    End Property

    Public Property RatioFanRingToPlenum() As Single
        Get
            Return (m_RatioFanRingToPlenum)
        End Get
        Set(ByVal Value As Single)
            m_RatioFanRingToPlenum = Value
        End Set
    End Property

    ''' <summary>
    ''' Indices 0 to 25 are valid; other values throw IndexOutOfRangeException.
    ''' </summary>
    Friend Property ZOffsetOfFanFromPlenum(ByVal Index As Short) As Single
        Get
            Return (m_ZOffsetOfFanFromPlenum(Index))
        End Get
        Set(ByVal Value As Single)
            m_ZOffsetOfFanFromPlenum(Index) = Value
        End Set
    End Property

    Public Property FanEntryLipWidth() As Single
        Get
            Return (m_FanEntryLipWidth)
        End Get
        Set(ByVal Value As Single)
            m_FanEntryLipWidth = Value
        End Set
    End Property


    Public Property PlenumToBundleClearance() As Single
        Get
            Return (m_PlenumToBundleClearance)
        End Get
        Set(ByVal Value As Single)
            m_PlenumToBundleClearance = Value
        End Set
    End Property

    Public Property PlenumToFanDiameterRatio() As Single
        Get
            Return (m_PlenumToFanDiameterRatio)
        End Get
        Set(ByVal Value As Single)
            m_PlenumToFanDiameterRatio = Value
        End Set
    End Property

    Public Property PlenumToTubesheetClearance() As Single
        Get
            Return (m_PlenumToTubesheetClearance)
        End Get
        Set(ByVal Value As Single)
            m_PlenumToTubesheetClearance = Value
        End Set
    End Property


    Public Property InletHeaderWallThickness() As Single
        Get
            Return (m_InletHeaderWallThickness)
        End Get
        Set(ByVal Value As Single)
            m_InletHeaderWallThickness = Value
        End Set
    End Property

    Public Property InletHeaderDepth() As Single
        Get
            Return (m_InletHeaderDepth)
        End Get
        Set(ByVal Value As Single)
            m_InletHeaderDepth = Value
        End Set
    End Property

    Public Property InletNozzleLength() As Single
        Get
            Return (m_InletNozzleLength)
        End Get
        Set(ByVal Value As Single)
            m_InletNozzleLength = Value
        End Set
    End Property

    Public Property InletNozzleFlangeThickness() As Single
        Get
            Return (m_InletNozzleFlangeThickness)
        End Get
        Set(ByVal Value As Single)
            m_InletNozzleFlangeThickness = Value
        End Set
    End Property

    Public Property OutletNozzleFlangeThickness() As Single
        Get
            Return (m_OutletNozzleFlangeThickness)
        End Get
        Set(ByVal Value As Single)
            m_OutletNozzleFlangeThickness = Value
        End Set
    End Property


    Public Property OutletNozzleLength() As Single
        Get
            Return (m_OutletNozzleLength)
        End Get
        Set(ByVal Value As Single)
            m_OutletNozzleLength = Value
        End Set
    End Property


    Public Property OtherHeaderWallThickness() As Single
        Get
            Return (m_OtherHeaderWallThickness)
        End Get
        Set(ByVal Value As Single)
            m_OtherHeaderWallThickness = Value
        End Set
    End Property

    Public Property OtherHeaderDepth() As Single
        Get
            Return (m_OtherHeaderDepth)
        End Get
        Set(ByVal Value As Single)
            m_OtherHeaderDepth = Value
        End Set
    End Property

    Public Property BottomHeaderToTubeClearance() As Single
        Get
            Return (m_BottomHeaderToTubeClearance)
        End Get
        Set(ByVal Value As Single)
            m_BottomHeaderToTubeClearance = Value
        End Set
    End Property

    Public Property FinOutsideDiameter() As Single
        Get
            Return (m_FinOutsideDiameter)
        End Get
        Set(ByVal Value As Single)
            m_FinOutsideDiameter = Value
        End Set
    End Property

    Public Property TubeOutsideDiameter() As Single
        Get
            Return (m_TubeOutsideDiameter)
        End Get
        Set(ByVal Value As Single)
            m_TubeOutsideDiameter = Value
        End Set
    End Property

    Public Property TopHeaderToTubeClearance() As Single
        Get
            Return (m_TopHeaderToTubeClearance)
        End Get
        Set(ByVal Value As Single)
            m_TopHeaderToTubeClearance = Value
        End Set
    End Property

    Public Property InletHeaderTubesheetThickness() As Single
        Get
            Return (m_InletHeaderTubesheetThickness)
        End Get
        Set(ByVal Value As Single)
            m_InletHeaderTubesheetThickness = Value
        End Set
    End Property


    Public Property OtherHeaderTubesheetThickness() As Single
        Get
            Return (m_OtherHeaderTubesheetThickness)
        End Get
        Set(ByVal Value As Single)
            m_OtherHeaderTubesheetThickness = Value
        End Set
    End Property

    Public Property HeaderToBundleClearance() As Single
        Get
            Return (m_HeaderToBundleClearance)
        End Get
        Set(ByVal Value As Single)
            m_HeaderToBundleClearance = Value
        End Set
    End Property

    ''' <summary>
    ''' SetUpDefaults starts this at 2; the -30000 check in Display reads m_Dataset.BundleType, not
    ''' this field.
    ''' </summary>
    Public Property BundleType() As Short
        Get
            Return (m_BundleType)
        End Get
        Set(ByVal Value As Short)
            m_BundleType = Value
        End Set
    End Property

    Public Property MaximumNumberOfTubesPerRow() As Short
        Get
            Return (m_MaximumNumberOfTubesPerRow)
        End Get
        Set(ByVal Value As Short)
            m_MaximumNumberOfTubesPerRow = Value
        End Set
    End Property
    Public Property TransverseTubePitch() As Single
        Get
            Return (m_TransverseTubePitch)
        End Get
        Set(ByVal Value As Single)
            m_TransverseTubePitch = Value
        End Set
    End Property

    Public Property TubePerBund() As Short
        Get
            Return (m_TubePerBund)
        End Get
        Set(ByVal Value As Short)
            m_TubePerBund = Value
        End Set
    End Property

    Public Property NumberOfTubeRows() As Short
        Get
            Return (m_NumberOfTubeRows)
        End Get
        Set(ByVal Value As Short)
            m_NumberOfTubeRows = Value
        End Set
    End Property

    Public Property LongitudinalTubePitch() As Single
        Get
            Return (m_LongitudinalTubePitch)
        End Get
        Set(ByVal Value As Single)
            m_LongitudinalTubePitch = Value
        End Set
    End Property

    Public Property TubeLayoutAngle() As Single
        Get
            Return (m_TubeLayoutAngle)
        End Get
        Set(ByVal Value As Single)
            m_TubeLayoutAngle = Value
        End Set
    End Property

    Public Property BundleToFirstTubeRowClearance() As Single
        Get
            Return (m_BundleToFirstTubeRowClearance)
        End Get
        Set(ByVal Value As Single)
            m_BundleToFirstTubeRowClearance = Value
        End Set
    End Property

    ''' <summary>
    ''' Display draws nothing while this is 1.
    ''' </summary>
    Public Property FrameType() As Single
        Get
            Return (m_FrameType)
        End Get
        Set(ByVal Value As Single)
            m_FrameType = Value
        End Set
    End Property

    ''' <summary>
    ''' Display draws nothing while this is 2.
    ''' </summary>
    Public Property EquipType() As Short
        Get
            Return (m_EquipType)
        End Get
        Set(ByVal Value As Short)
            m_EquipType = Value
        End Set
    End Property

    Public Property BundleToLastTubeRowClearance() As Single
        Get
            Return (m_BundleToLastTubeRowClearance)
        End Get
        Set(ByVal Value As Single)
            m_BundleToLastTubeRowClearance = Value
        End Set
    End Property

#End Region

    Public Property SimplifyDrawingText() As String
        Get
            Return (mSimplifyDrawingText)
        End Get
        Set(ByVal value As String)
            mSimplifyDrawingText = value
        End Set
    End Property

#Region " Method Declarations "

    ''' <summary>
    ''' Changing the view does not redraw; call Display afterwards, which also clears the zoom state
    ''' for the new view.
    ''' </summary>
    Public Property DisplayType() As eACDisplayType
        Get
            Return (m_DisplayType)
        End Get
        Set(ByVal Value As eACDisplayType)
            m_DisplayType = Value
        End Set
    End Property

    Public Property DXFFilename() As String
        Get
            Return (gsDXFFilename)
        End Get
        Set(ByVal Value As String)
            gsDXFFilename = Value
        End Set
    End Property

    ''' <summary>
    ''' Only stores the flag; SaveAsDXF switches the renderer's own DXF mode around the export.
    ''' </summary>
    Public Property DXF() As Boolean
        Get
            Return (giDXF)
        End Get
        Set(ByVal Value As Boolean)
            giDXF = Value
        End Set
    End Property

    ''' <summary>
    ''' Creates an empty list on first read so callers can Add without a null check; assigning
    ''' Nothing just makes the next read create a new empty list.
    ''' </summary>
    Public Property TitleHeadings() As List(Of String)
        Get
            If m_TitleHeadings Is Nothing Then
                m_TitleHeadings = New List(Of String)
            End If
            Return (m_TitleHeadings)
        End Get
        Set(ByVal Value As List(Of String))
            m_TitleHeadings = Value
        End Set
    End Property

    ''' <summary>
    ''' Lazily created in the same way as TitleHeadings.
    ''' </summary>
    Public Property Notes() As List(Of String)

        Get
            If m_Notes Is Nothing Then
                m_Notes = New List(Of String)
            End If

            Return (m_Notes)
        End Get
        Set(ByVal Value As List(Of String))
            m_Notes = Value
        End Set
    End Property
#End Region



#Region " Method Declarations "


    '##########################################################################################
    'PlayPictureToPrinterDeviceContext
    '##########################################################################################

    Public Function PlayPictureToPrinterDeviceContext(ByRef hdcPrint As Integer,
                                               Optional ByRef LMarg As Object = Nothing,
                                               Optional ByRef RMarg As Object = Nothing,
                                               Optional ByRef TMarg As Object = Nothing,
                                               Optional ByRef BMarg As Object = Nothing) As Integer

        ' The margins stay 0 unless LMarg is supplied.
        Dim XL1 As Single, XR1 As Single, YT1 As Single, YB1 As Single
        ' Only LMarg is tested; once it is given, all four Object margins are converted implicitly
        ' to Single, so an omitted one (Nothing) becomes 0 and a non-numeric one throws
        ' InvalidCastException.
        If IsNothing(LMarg) Then
        Else

            YT1 = TMarg
            YB1 = BMarg
            XL1 = LMarg
            XR1 = RMarg
        End If

        ' Replays the last closed picture into the given rectangle, inverting the ratio from the
        ' last successful Display in the same way as PrintToDeviceContext.
        Drawing.PlayRectangularPictureToPrinterDeviceContext(hdcPrint, XL1, XR1, YT1, YB1, hMf, 1 / OldAspectRatio)
    End Function

#End Region




    ' Name:     Copy
    '
    ' Inputs:   hwnd  Window handle
    '
    ' Returns:  Error constant or hMF
    '
    Public Function Copy(ByRef hWnd As Integer) As Integer

        'load the image and put it in the clipboard in
        'enhanced metafile format

        Copy = Drawing.ClipboardCopyRectangularPicture(Diagram, ghmf, hWnd)
    End Function

    '##########################################################################################
    'PrintPicture
    '##########################################################################################
    Public Function PrintPicture(Optional ByRef LMarg As Object = Nothing,
                              Optional ByRef RMarg As Object = Nothing,
                              Optional ByRef TMarg As Object = Nothing,
                              Optional ByRef BMarg As Object = Nothing) As Integer


        ' The margin arguments play no part; the box prints itself in landscape.
        Diagram.Print(DrawingBox.DrawingOrientation.Landscape)

    End Function

    '##########################################################################################
    'SavePictureAs
    '   iPictureType       Integer
    '   sFilename          String
    '##########################################################################################
    Public Function SavePictureAs(ByRef iPictureType As eDrawingType, ByRef sFilename As String) As Integer

        ' DXF regenerates the drawing through SaveAsDXF, while each raster type asks the box to
        ' save its current content in that format.
        Select Case iPictureType

            Case eDrawingType.dtDXF
                SaveAsDXF(sFilename)
            Case eDrawingType.dtBMP
                Diagram.Save(sFilename, FileType.BMP)
            Case eDrawingType.dtPNG
                Diagram.Save(sFilename, FileType.PNG)
            Case eDrawingType.dtJPEG
                Diagram.Save(sFilename, FileType.JPEG)
            Case eDrawingType.dtGIF
                Diagram.Save(sFilename, FileType.GIF)
            Case eDrawingType.dtTIFF
                Diagram.Save(sFilename, FileType.TIFF)
            Case eDrawingType.dtWMP
                Diagram.Save(sFilename, FileType.WMP)
        End Select

    End Function

    Public Function Save() As Integer

    End Function


    Public Function SaveAsDXF(ByRef sDXFFilename As String) As Integer


        ' Export depends on this order: DXF mode and the target name are set before the Drawings
        ' routine runs and cleared after it, so later on-screen Display calls go back to drawing
        ' with an empty file name.
        Drawing.DXF = -1
        gsMetaFileName = sDXFFilename

        Dim iRet As Integer
        ' The extents the routine reports are not needed for export and are discarded.
        Dim x1, x2, y1, y2 As Single

        Select Case m_DisplayType
            Case eACDisplayType.acdtPlan
                ' Uses the control's own Width and Height, whereas Display passes the box's client
                ' rectangle.
                iRet = Drawings.UnitPlan(Me, Drawing, gsMetaFileName, m_Dataset, CSng(Me.Width), CSng(Me.Height), False, 0, 0, "", x1, x2, y1, y2)    'Save As DXF using moved origin at Left Top corner
            Case eACDisplayType.acdtFront
                iRet = Drawings.UnitFront(Me, Drawing, gsMetaFileName, m_Dataset, CSng(Me.Width), CSng(Me.Height), False, 0, 0, "", x1, x2, y1, y2)    'Save As DXF using moved origin at Left Top corner
            Case eACDisplayType.acdtSide
                iRet = Drawings.UnitSide(Me, Drawing, gsMetaFileName, m_Dataset, CSng(Me.Width), CSng(Me.Height), False, 0, 0, "", x1, x2, y1, y2)    'Save As DXF using moved origin at Left Top corner
            Case eACDisplayType.acdtUnit
                iRet = Drawings.UnitSettingPlan(Me, Drawing, gsMetaFileName, m_Dataset, CSng(Me.Width), CSng(Me.Height), False, 0, 0, "", x1, x2, y1, y2)    'Save As DXF using moved origin at Left Top corner
        End Select

        ' Turns DXF mode off again and empties the target name.
        Drawing.DXF = 0
        gsMetaFileName = vbNullString

    End Function

#Region " Draw the section "


    ''' <summary>
    ''' Rebuilds the current view: it repaints the old picture, drops stale state, runs the view's
    ''' Drawings routine under the guard below, stores the new extents, closes the output into ghmf,
    ''' repaints, and refreshes the box. It returns 0 on success or the nonzero iRet code.
    ''' </summary>
    Public Function Display() As Integer
        Dim x As Single
        Dim y As Single
        Dim x1 As Single
        Dim sngAspectRatio As Single
        Dim iRet As Integer
        Dim z As Single

        ' Clears the box and, if a handle exists, replays the previous picture before it is
        ' rebuilt.
        ACDrawings_Paint(Me, New System.EventArgs())

        ' For on-screen drawing of the metafile type, the renderer deletes the old handle before a
        ' new one is produced.
        If gsMetaFileName = vbNullString Then
            If m_DrawingType = eDrawingType.dtMetaFile Then
                If ghmf Then 'Delete any existing metafile
                    Drawing.DeleteFile(ghmf)
                End If
            End If
        End If

        ' A change of view must not inherit the old view's zoom extents, so the new view is
        ' painted unzoomed.
        If m_OldDisplayType <> m_DisplayType Then
            Zoomed = False
        End If

        ' bDraw ends up False only when all three walkway flags are off.
        Dim bDraw As Boolean
        bDraw = True
        If Not DrawWalkwaysUnderFans And Not DrawHeaderWalkways And Not DrawWalkwaysBetweenBays Then
            bDraw = False
        End If

        ' Twips is the scale used while the routine draws; the repaint later replaces it with the
        ' picture's extents.
        Diagram.ScaleMode = DrawingBox.DrawScaleModeConstants.vbTwips


        ' Draws only when every condition holds. For example, with the defaults (all walkways on
        ' and railing post spacing 0) the last clause fails and nothing is drawn until the spacing
        ' is set above zero or every walkway flag is turned off.
        If m_Dataset.BundleType <> -30000 And
                    (m_FanType <> 3 And
                   m_FrameType <> 1 And m_EquipType <> 2 And
                   (m_MaxRailingPostSpacing > 0 Or Not bDraw)) Then

            ' Each routine receives this control for its dimensions, the renderer, the target file
            ' name (empty here), the dataset and the box's client size; x, x1, y and z are read
            ' afterwards as the picture's extents.
            Dim iDX As Integer
            Select Case m_DisplayType

                Case eACDisplayType.acdtPlan
                    iDX = Drawings.UnitPlan(Me, Drawing, gsMetaFileName, m_Dataset, Diagram.ClientRectangle.Width, Diagram.ClientRectangle.Height, False, 0, 0, "", x, x1, y, z)    'Do plan drawing
                    sngAspectRatio = PreferredAspectRatio
                Case eACDisplayType.acdtFront
                    iDX = Drawings.UnitFront(Me, Drawing, gsMetaFileName, m_Dataset, Diagram.ClientRectangle.Width, Diagram.ClientRectangle.Height, False, 0, 0, "", x, x1, y, z)    'Do front drawing
                    sngAspectRatio = PreferredAspectRatio
                Case eACDisplayType.acdtSide
                    iDX = Drawings.UnitSide(Me, Drawing, gsMetaFileName, m_Dataset, Diagram.ClientRectangle.Width, Diagram.ClientRectangle.Height, False, 0, 0, "", x, x1, y, z)    'Do side drawing
                    sngAspectRatio = PreferredAspectRatio
                Case eACDisplayType.acdtUnit
                    iDX = Drawings.UnitSettingPlan(Me, Drawing, gsMetaFileName, m_Dataset, Diagram.ClientRectangle.Width, Diagram.ClientRectangle.Height, False, 0, 0, "", x, x1, y, z)
                    sngAspectRatio = PreferredAspectRatio
            End Select

            Drawing.WriteTextAlign(TA_LEFT, TA_TOP, 0, 0, 0, 0, "")

            ' The 0.0001 tolerance keeps rounding noise from raising the event; the first
            ' successful Display always raises it, because OldAspectRatio starts at 0.
            If Math.Abs(OldAspectRatio - sngAspectRatio) > 0.0001 Then
                RaiseEvent AspectRatioChanged(Me, New AspectRatioChangedEventArgs(sngAspectRatio))
            End If


            ' Left is x, top is z, width is x1 - x and height is z - y; for example x = 0, x1 =
            ' 20, y = -2 and z = 10 give width 20 and height 12, which the repaint maps as
            ' Scale(0, 10, 20, -2).
            gsLeft = x
            gsTop = z
            gsXSize = x1 - x
            gsYSize = z - y
        End If

        ' A nonzero iRet is returned as the result and the handle is dropped, so later paints only
        ' clear the box; otherwise the renderer's output is closed into ghmf first so the repaint
        ' below has a picture to replay.
        If iRet Then
            Display = iRet
            ghmf = Nothing
        Else
            'Close metafile and create placeable metafile
            ghmf = Drawing.CloseFile()
            ' This second paint replays the new picture and applies the extents stored above.
            ACDrawings_Paint(Me, New System.EventArgs())
            Diagram.AutoRedraw = True
            ' Recorded only on success, so the next Display raises AspectRatioChanged only on a
            ' real change and the print paths use this ratio.
            OldAspectRatio = sngAspectRatio

            Display = 0
        End If

        ' Runs on both branches so the box refreshes against its current size.
        RestoreDiagram()

    End Function

#End Region




    ''' <summary>
    ''' Called from both the constructor and OnInitialized, so it must tolerate running more than
    ''' once; each run replaces Drawing and m_Dataset and reapplies the defaults over any values set
    ''' in between.
    ''' </summary>
    Private Sub UserControl_Initialize()

        OldAspectRatio = 0

        Zoomed = False

        giDXF = False

        m_InhibitDrawing = False

        ' Diagram comes from ZDiagram, so this needs InitializeComponent to have run first, as it
        ' has in the constructor.
        Drawing = New EDRDraw(Diagram)

        Diagram.BackColor = Colors.White


        ' The back-reference is set before SetUpDefaults so the dataset is complete before any
        ' drawing can happen.
        m_Dataset = New Dataset()
        m_Dataset.Drawings = Me
        SetUpDefaults()


    End Sub

    '*******************************************************************************
    '*                             ACDrawings_PAINT                               *
    '* Paint the latest Metafile saved to memory.                                  *
    '*******************************************************************************
    Private Sub ACDrawings_Paint(ByVal eventSender As Object, ByVal eventArgs As EventArgs)


        'Clear the picture
        Diagram.Cls()


        ' Replays only with a nonzero handle and when drawing is not inhibited; otherwise the box
        ' stays cleared.
        If ghmf Then
            If Not m_InhibitDrawing Then
                ' The zoomed branch switches to millimetres, restores the saved offsets, replays
                ' the picture scaled by fScale at those offsets, and then maps the box to the
                ' zoomed extents.
                If (Zoomed) Then
                    Diagram.ScaleMode = DrawingBox.DrawScaleModeConstants.vbMillimeters    'Set ScaleMode to mm
                    lPos = SavedlPos
                    tPos = SavedtPos
                    Drawing.PlayRectangularPicture(Diagram, ghmf, fScale * Diagram.ClientRectangle.Width, fScale * Diagram.ClientRectangle.Height, lPos, tPos)

                    Diagram.Scale(ZoomedLeft, ZoomedTop, ZoomedRight, ZoomedBottom)
                Else
                    ' Replays the picture to fit the box.
                    Drawing.PlayRectangularPicture(Diagram, ghmf)

                    ' The scale is applied when either extent is nonzero, so an empty extent
                    ' leaves the box in its current scale mode.
                    If Math.Abs(gsXSize) > 0.0001 Or Math.Abs(gsYSize) > 0.0001 Then
                        Diagram.Scale(gsLeft, gsTop, gsLeft + gsXSize, gsTop - gsYSize)
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The base call runs first so the Initialized event fires before the control is reset.
    ''' </summary>
    Protected Overrides Sub OnInitialized(ByVal e As EventArgs)
        MyBase.OnInitialized(e)
        UserControl_Initialize()
    End Sub


    'Dereference any class or form
    Private Sub UserControl_Terminate()

        ' Display, the save methods and the print methods all call into Drawing, so none of them
        ' may run after this.
        Drawing = Nothing
        m_Dataset = Nothing
    End Sub

    Private Sub RestoreDiagram()
        ' The box may be missing, so the refresh is skipped in that case.
        If Not Diagram Is Nothing Then
            Diagram.RefreshDiagramOnSizeChanged()
        End If
    End Sub


    ''' <summary>
    ''' Fits the drawing area to the preferred ratio r inside the actual size. With r of about 0.739
    ''' and a 1000 x 600 box, 600 &lt; 739.1, so the width becomes 600 / 0.739, about 811.8, and the
    ''' height 600. A 1000 x 900 box gives height 739.1 and width 1000. Each resize then clears the
    ''' box and rebuilds the picture.
    ''' </summary>
    Private Sub drawingBox_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles ZDiagram.SizeChanged
        Dim shellAspectRatio As Single = PreferredAspectRatio
        Dim inverseAspectRatio As Single = 1.0 / shellAspectRatio
        If Diagram.ActualHeight < (shellAspectRatio * Diagram.ActualWidth) Then
            Diagram.DiagramWidth = inverseAspectRatio * Diagram.ActualHeight
            Diagram.DiagramHeight = Diagram.ActualHeight
        Else
            Diagram.DiagramHeight = shellAspectRatio * Diagram.ActualWidth
            Diagram.DiagramWidth = Diagram.ActualWidth
        End If

        Diagram.PreferredAspectRatio = PreferredAspectRatio
        Diagram.Cls()
        Display()
    End Sub

    ''' <summary>
    ''' Raised when the box itself zooms; the flag makes any Zoom callback from the shell during the
    ''' event return at once, so the factor the box already applied is not applied again.
    ''' </summary>
    Private Sub DrawingBox_OnZoomChangedEvent(oldZoomFactor As Double, newZoomFactor As Double) Handles ZDiagram.ZoomChangedEvent
        'set shell zoom and raise event to shell, else do nothing and preserve control zoom
        m_bIgnoreShellZoom = True
        RaiseEvent ShellZoomChanged(Me, New ShellZoomChangedEventArgs(newZoomFactor))
        m_bIgnoreShellZoom = False
    End Sub

#Region "Methods"

    ''' <summary>
    ''' Resets only the fields listed here; every other dimension keeps its current value, which is
    ''' zero or False on a new control.
    ''' </summary>
    Private Function SetUpDefaults() As Integer

        Dim PI As Single

        ' Angles are kept in radians, so the 30 degree layout angle is stored as 30 * PI / 180,
        ' about 0.5236.
        PI = CSng(Math.PI)

        m_HeightOfBundleAboveGround = 0

        m_OriginOffsetX = 0
        m_OriginOffsetZ = 0
        ' Starting layout: 5 bays, 2 bundles per bay and 2 fans per bay.
        m_NumberOfBaysPerUnit = 5
        m_NumberOfBundlesPerBay = 2
        m_NumberOfFansPerBay = 2

        ' Margins start at 0.02 on each side.
        m_LeftMargin = 0.02
        m_RightMargin = 0.02
        m_BottomMargin = 0.02
        m_TopMargin = 0.02


        m_BundleType = 2
        m_MaximumNumberOfTubesPerRow = 35
        m_TubePerBund = 60
        m_NumberOfTubeRows = 4
        m_TubeLayoutAngle = 30 * PI / 180
        m_TransverseTubePitch = 0.06
        m_LongitudinalTubePitch = 0.06
        m_TubeLength = 9000
        m_TubeOutsideDiameter = 0.0254
        m_FinOutsideDiameter = 0.0572


        m_SingleSideFrameWidth = 0.105

        m_InletHeaderDepth = 0.25
        m_OtherHeaderDepth = 0.25

        m_NumberOfInletNozzles = 2
        m_InletNozzleInsideDiameter = 0.16

        m_NumberOfOutletNozzles = 2
        m_OutletNozzleInsideDiameter = 0.16

        m_FanType = 1
        m_PlenumType = 1
        m_FanEntryType = 6

        ' 10 * 0.3048 gives a starting fan diameter of 3.048.
        m_FanDiameter = 10 * 0.3048


        ' Only slots 1 to 6 of the 26-slot array are reset; slot 0 and slots 7 to 25 keep their
        ' values.
        m_ZOffsetOfFanFromPlenum(1) = 0
        m_ZOffsetOfFanFromPlenum(2) = 0
        m_ZOffsetOfFanFromPlenum(3) = 0
        m_ZOffsetOfFanFromPlenum(4) = 0
        m_ZOffsetOfFanFromPlenum(5) = 0
        m_ZOffsetOfFanFromPlenum(6) = 0

        ' Every walkway starts switched on, which with the zero railing post spacing makes
        ' Display's guard fail until one of them changes.
        m_MotorBelowFans = True

        m_DrawHeaderWalkways = True
        m_DrawWalkwaysBetweenBays = True
        m_DrawWalkwaysUnderFans = True

    End Function

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.

        InitializeComponent()
        ' Fügen Sie die Initialisierung nach dem InitializeComponent()-Aufruf hinzu.
        UserControl_Initialize()
        ' Shell zoom requests are accepted from the end of construction onwards.
        m_bIgnoreShellZoom = False

    End Sub

#End Region
#Region "Events"

    ''' <summary>
    ''' While printing, the click is ignored. Otherwise ExcelEnabled(False) is always raised first,
    ''' and MouseClick follows only if the right button is reported as pressed.
    ''' </summary>
    Private Sub drawingBox_MouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) Handles ZDiagram.MouseRightButtonDown
        If m_bPrinting Then
            Return
        End If
        bExcel = False
        RaiseEvent ExcelEnabled(Me, New ExcelEnabledEventArgs(bExcel))

        If e.RightButton = MouseButtonState.Pressed Then
            RaiseEvent MouseClick(Me, New MouseClickEventArgs(MouseRightButton))
        End If
    End Sub

#End Region


#Region "IShellZoomable implementation"
    ''' <summary>
    ''' True only while DrawingBox_OnZoomChangedEvent is raising ShellZoomChanged.
    ''' </summary>
    Private m_bIgnoreShellZoom As Boolean = False
    Public Event ShellZoomChanged(ByVal Sender As System.Object, ByVal e As ShellZoomChangedEventArgs) Implements IShellZoomable.ShellZoomChanged

    ''' <summary>
    ''' The shell may always offer zoom for this control.
    ''' </summary>
    Public ReadOnly Property SupportsZoom() As Boolean Implements IShellZoomable.SupportsZoom
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' oldValue is not used. The box's current factor is saved as the previous one before it is
    ''' overwritten, the box zooms about its screen centre, and both scroll bars are updated to the
    ''' new extent.
    ''' </summary>
    Public Sub Zoom(ByVal oldValue As Double, ByVal newValue As Double) Implements IShellZoomable.Zoom
        If m_bIgnoreShellZoom Then Return
        Diagram.PreviousZoomFactor = Diagram.CurrentZoomFactor
        Diagram.CurrentZoomFactor = newValue
        Diagram.Zoom(newValue, Diagram.ScreenCenter)
        Diagram.UpdateHorizontalScrollbarInfo()
        Diagram.UpdateVerticalScrollbarInfo()
    End Sub

    ''' <summary>
    ''' Fitting is left entirely to the box's ResetZoom.
    ''' </summary>
    Public Sub ZoomToFit() Implements IShellZoomable.ZoomToFit
        Diagram.ResetZoom()
    End Sub

    ''' <summary>
    ''' Reads the factor from the box, so it reflects zooms started by either the box or the shell.
    ''' </summary>
    Public Function GetCurrentZoomFactor() As Double Implements IShellZoomable.GetCurrentZoomFactor
        Return Diagram.CurrentZoomFactor
    End Function


    ''' <summary>
    ''' Starts True; EnableScrollBar overrides it, and the scroll bar is forced off while printing.
    ''' </summary>
    Private m_bEnableScrollBar As Boolean = True
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Of the properties here, only EnableScrollBar calls this, so bindings to the other properties
    ''' are not notified when they change.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
#End Region


#Region "Inner Class"

    ''' <summary>
    ''' The ProgId gives this argument type a COM identity; the constructor copies the ByRef value
    ''' into the public field.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("AspectRatioChangedEventArgs_NET.AspectRatioChangedEventArgs")>
    Public NotInheritable Class AspectRatioChangedEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' The ratio Display has just computed, which is the same as the later OldAspectRatio when
        ''' the draw succeeds.
        ''' </summary>
        Public NewAspectRatio As Single

        Public Sub New(ByRef NewAspectRatio As Single)
            Me.NewAspectRatio = NewAspectRatio
        End Sub
    End Class
    ''' <summary>
    ''' The ProgId gives this argument type a COM identity.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("ExcelEnabledEventArgs_NET.ExcelEnabledEventArgs")>
    Public NotInheritable Class ExcelEnabledEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' The right-button handler always sets this to False.
        ''' </summary>
        Public Enabled_Renamed As Boolean


        Public Sub New(ByRef Enabled_Renamed As Boolean)
            Me.Enabled_Renamed = Enabled_Renamed
        End Sub
    End Class

    ''' <summary>
    ''' The ProgId gives this argument type a COM identity.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("MouseClickEventArgs_NET.MouseClickEventArgs")>
    Public NotInheritable Class MouseClickEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Holds one of the button codes declared at the top of the control; the right-button
        ''' handler sends 2.
        ''' </summary>
        Public Button As Short

        Public Sub New(ByRef Button As Short)
            Me.Button = Button
        End Sub
    End Class
#End Region

End Class
