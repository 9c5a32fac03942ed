Imports ATVDrawUtils
Imports AspenTech.EDR.Drawing

Partial Module Drawings
    Private hdcMeta As Integer
    Private hdcPen1 As Integer
    Private hdcPen0 As Integer
    Private hdcPen2 As Integer
    Private hdcPenGrey As Integer
    Private mSimplifyDrawing As Boolean
    Private mCurrentUnit As Short   'set to 1 always

    Private PassSwitch As Short

    Private Const G_iFa As Short = 25
    Private Const G_iNz As Short = 5
    Private Const TA_RIGHT As Short = 2
    Private Const TA_LEFT As Short = 0
    Private Const TA_BOTTOM As Short = 8
    Private Const TA_CENTER As Short = 6
    Private Const TA_TOP As Short = 0
    Private Const C_fDlDm As Single = 227

    Private iDXF As Short
    Private fXc(3), fYc(3) As Single

    Private fDfXcFa(G_iFa), fDfYcFa(G_iFa), fDfZcFa(G_iFa) As Single
    Private fRrFe(4), fDfYcFe(4) As Single
    Private fDtRtPl, fRt As Single
    Private fXcUn0, fXcUn1 As Single
    Private fYcUn0, fYcUn1 As Single
    Private fXdCmOv As Single
    Private fYdCmOv As Single
    Private fXdCmPl As Single
    Private fYdCmPl As Single
    Private fDfXcFm(G_iFa, 3) As Object
    Private fDfYcFm(G_iFa, 3) As Object
    Private fDfZcFm(G_iFa, 3) As Object
    Private fDfXcBn(8), fDfYcBn(8), fDfZcBn(8) As Single
    Private fDfXcSf(8), fDfYcSf(8), fDfZcSf(8) As Single
    Private fDfXcLg(8, 4), fDfYcLg(8, 4), fDfZcLg(8, 4) As Single
    Private fDfXcHdI(8), fDfYcHdI(8), fDfZcHdI(8) As Single
    Private fDfXcHdO(8), fDfYcHdO(8), fDfZcHdO(8) As Single
    Private fDfXcNzI(G_iNz), fDfYcNzI(3), fDfZcNzI(3) As Single
    Private fDfXcNzO(G_iNz), fDfYcNzO(3), fDfZcNzO(3) As Single
    Private fDfXcPn(8), fDfYcPn(8), fDfZcPn(8) As Single
    Private fXdWwByWr(2), fDfXcWwFa(4), fDfYcWwFa(4), fDfZcWwFa(4) As Single
    Private fZdWwFaWr(2) As Single
    Private fDfXcWwBy(4), fDfYcWwBy(4), fDfZcWwBy(4) As Single
    Private fDfXcWwHdI(4), fDfYcWwHdI(4), fDfZcWwHdI(4) As Single
    Private fDfXcWwHdO(4), fDfYcWwHdO(4), fDfZcWwHdO(4) As Single
    Private fXdSfW, fYdBnH, fYdSfH As Single
    Private fZdSf As Single
    Private fZdTuY, fZdTuZ As Single
    Private fAnSf, fAnTu1, fXcSf1, fYcSf1, fZcSf1 As Single
    Private fRrRtFe As Single
    Private fDlDmUn As Single
    Private fXcUnMn, fXcUnMx, fYcUnMn, fYcUnMx, fZcUnMn, fZcUnMx As Single
    Private fXdWwBy, fXdWwHd As Single
    Private fZdWwFa As Single
    Private iNWrByHd As Short
    Private iNWrBy(2), iNWrFa(2) As Short
    Private iWw As Short

    Private iCl As Short
    Private lClBnL, lClBnS, lClBnU, lClFe, lClFm, lClHdL, lClHdS, lClHdU, lClLg, lClNzIL, lClNzIS, lClNzIU, lClNzOL, lClNzOS, lClNzOU, lClPnL As Integer
    Private lClPnS, lClPnU, lClWw As Integer

    Private iSwBn, iSwPr As Short

    Private Sub sb_IBlkWhite()
        lClBnL = RGB(255, 255, 255)
        lClBnS = RGB(255, 255, 255)
        lClBnU = RGB(255, 255, 255)
        lClFe = RGB(255, 255, 255)
        lClFm = RGB(255, 255, 255)
        lClHdL = RGB(255, 255, 255)
        lClHdS = RGB(255, 255, 255)
        lClHdU = RGB(255, 255, 255)
        lClLg = RGB(255, 255, 255)
        lClNzIL = RGB(255, 255, 255)
        lClNzIS = RGB(255, 255, 255)
        lClNzIU = RGB(255, 255, 255)
        lClNzOL = RGB(255, 255, 255)
        lClNzOS = RGB(255, 255, 255)
        lClNzOU = RGB(255, 255, 255)
        lClPnL = RGB(255, 255, 255)
        lClPnS = RGB(255, 255, 255)
        lClPnU = RGB(255, 255, 255)
        lClWw = RGB(255, 255, 255)
    End Sub

    Private Sub sb_IColours()
        lClBnL = RGB(255, 255, 0)
        lClBnS = RGB(255, 255, 0)
        lClBnU = RGB(255, 255, 0)
        lClFe = RGB(255, 0, 0)
        lClFm = RGB(127, 127, 127)  'GREY
        lClHdL = RGB(0, 0, 255)
        lClHdS = RGB(0, 0, 255)
        lClHdU = RGB(0, 0, 255)
        lClLg = RGB(127, 127, 127)  'GREY
        lClNzIL = RGB(127, 0, 0)
        lClNzIS = RGB(127, 0, 0)
        lClNzIU = RGB(127, 0, 0)
        lClNzOL = RGB(0, 127, 0)    'DARK GREEN
        lClNzOS = RGB(0, 127, 0)    'DARK GREEN
        lClNzOU = RGB(0, 127, 0)    'DARK GREEN
        lClPnL = RGB(0, 255, 0) 'NORMAL GREEN
        lClPnS = RGB(0, 255, 0) 'NORMAL GREEN
        lClPnU = RGB(0, 255, 0) 'NORMAL GREEN
        lClWw = RGB(127, 127, 127)  'GREY
    End Sub
    ''' <summary>
    ''' Draws the front (XY) view and returns the metafile handle. The parameters fXdCmOv, fYdCmOv
    ''' and iDXF share names with module fields, so inside this function those names refer to the
    ''' parameters and the fields are not changed.
    ''' </summary>
    Public Function UnitFront( _
                           ByRef ACDrawing As ACDrawings,
                            ByRef Drawing As EDRDraw,
                               ByRef sMetaFileName As Object,
                               ByRef Dataset As Dataset,
                               ByRef fXdCmOv As Single,
                               ByRef fYdCmOv As Single,
                               ByRef Colour As Boolean,
                               ByRef iDimns As Short,
                               ByRef iDXF As Short,
                               ByRef sMetaTempFileName As Object,
                               ByRef xLeft As Single,
                               ByRef xRight As Single,
                               ByRef YBottom As Single,
                               ByRef yTop As Single) As Integer

        mSimplifyDrawing = Dataset.SimplifyDrawing
        mCurrentUnit = 1

        'fPi is constant, type Single
        Dim fPi As Single
        Dim eXLeft As Single
        Dim eXRight As Single
        Dim eYBottom As Single
        Dim eYTop As Single

        ' 3.142857 is used as pi here, so ((0.1 * fPi) / 180) is 0.1 degree in radians, about
        ' 0.001746. Tilt angles below it count as level.
        fPi = 3.142857

        fAnSf = Dataset.SideFrameAngle
        ' fAnTu1 is the side frame angle plus the drainage angle. It is compared below against
        ' thresholds worked out in radians.
        fAnTu1 = Dataset.SideFrameAngle + Dataset.DrainageAngle

        'SET COLOUR ARRAY VALUES

        If Not Colour Then
            sb_IBlkWhite()
        Else
            sb_IColours()
        End If

        'SET MINIMUM SIZES FOR TUBE
        'SUPPORT AND WALKWAY TUBES
        'RADIUS OF TUBE (as a percentage of diameter)
        fRt = 0.1

        'SET UP ARRAYS OF BUNDLE CENTRE POINTS
        '...set up arrays to cope with staggered tubes
        sb_IBundle(Drawing, Dataset)

        'SET UP ARRAYS FOR HEADER ROWS
        sb_IHeaders(Drawing, Dataset)

        'SET UP ARRAYS FOR NOZZLES
        sb_INozzles(Drawing, Dataset)
        'SET UP ARRAYS FOR PLENUM
        sb_IPlenum(Drawing, Dataset)
        'SET UP ARRAYS FOR FANENTRY
        sb_IFanEntry(Drawing, Dataset)
        'YOU COULD HAVE TWO SETS
        'DEPENDS ON HOW RECEIVED GEOMETRY
        sb_IFanMotors(Drawing, Dataset)
        'SET UP ARRAYS FOR SUPPORT
        'ISperts can call other routine for this
        'and USE SAME ARRAY VALUES IN PLAN VIEW ARRAY
        sb_ISupport(Drawing, Dataset)
        'SET UP ARRAYS FOR WALKWAY
        sb_IWalkWays(Drawing, Dataset)
        'Calculate max/min value
        'USED FOR SCALING PICTURE
        sb_IMinMax(Drawing, Dataset)
        ' Every sb_I routine above, ending with sb_IMinMax, must run before this point, because
        ' sb_IPictureScale below scales from their results.
        If sMetaFileName = Nothing Then
            hdcMeta = Drawing.CreateFile
        Else
            Drawing.drawingType = 1
            hdcMeta = Drawing.CreateFile(sMetaFileName)
        End If

        ' hdcPen0 is created and deleted only in UnitFront. UnitPlan never touches it.
        hdcPen0 = Drawing.PenCreate(0, 1, RGB(255, 255, 255))    'used for erasing objects
        hdcPen1 = Drawing.PenCreate(0, 1, RGB(0, 0, 0))
        hdcPen2 = Drawing.PenCreate(0, 2, RGB(0, 0, 0))
        hdcPenGrey = Drawing.PenCreate(4, 1, RGB(128, 128, 128)) 'used to denote extended boundary of tube
        ' hdcPen2, the two-unit black pen, is the pen in use when drawing starts.
        Drawing.ObjectSelect(hdcPen2)

        'FIND OUT IF PICTURE SHOULD BE SCALED TO HEIGHT AND/OR WIDTH OF
        'CONTROL
        'IF SCALING CAN MAKE IT ANY BIGGER
        sb_IPictureScale(ACDrawing, Drawing, Dataset, "uXY", fXdCmOv, fYdCmOv, eXLeft, eXRight, eYBottom, eYTop)
        ' The scaled extents are copied out here because eXLeft to eYTop are overwritten below
        ' with the 0 to 1000 enclosing rectangle.
        xLeft = eXLeft
        xRight = eXRight
        YBottom = eYBottom
        yTop = eYTop
        ' This runs after scaling and before any part is drawn.
        Drawing.RecordFullDiagramSize()

        'SET UP VALUES FOR ADJUSTING
        'OBJECTS IN FRONT VIEW

        'SET CENTRE POINT OF OBJECT IN CODE
        'Whole diagram is drawn in code such if
        'placed at top, front of object was at 0,0,0
        '76071 Front Elevation Nozzles placed on lower left edge of bundle when fZcSf1 is 0.0
        '       When fZcSf1 is 0.0 nozzles are centered.  When negative then nozzles are moved to lower left of bundle
        '        when ever fZcSf1 is greater than 0.0 nozzles are placed in the center of bundles.
        fYcSf1 = Dataset.HeightOfBundleAboveGround
        fZcSf1 = Dataset.OriginOffsetZ

        ' Both tests here are strict, so an fAnTu1 exactly equal to the 0.1 degree threshold takes
        ' neither branch. The >= test further down still draws walkways and support first for that
        ' value.
        If fAnTu1 < ((0.1 * fPi) / 180) Then
            sb_MHeaders(Drawing, Dataset, "XY", "HdO")

            If PassSwitch = 1 Then
                sb_MNozzles(Drawing, Dataset, "XY", "NzO")
            End If

        ElseIf fAnTu1 > ((0.1 * fPi) / 180) Then

            If PassSwitch = 1 Then
                sb_MNozzles(Drawing, Dataset, "XY", "NzO")
            End If

            sb_MHeaders(Drawing, Dataset, "XY", "HdO")
        End If

        ' The call order decides which parts are drawn over which. With the tubes tilted by at
        ' least 0.1 degree, walkways and support go in before the bundle. Otherwise they go in
        ' after the plenum and fans.
        If fAnTu1 >= ((0.1 * fPi) / 180) Then

            sb_MWalkWays(Drawing, Dataset, "XY", 2)

            'Calls SuperSupport but gets same information
            sb_MSupport(Drawing, Dataset, "XY")
        End If

        sb_MBundle(Drawing, Dataset, "XY")

        sb_MPlenum(Drawing, Dataset, "XY")

        'this sub determines order of nozzles, headers, fans and motors

        '76071 Front elevation induced draft fan nozzles do not draw correctly

        If Dataset.FanMotorAngle0 > fPi And Dataset.HorizontalFanShafts > Dataset.FanDiameter / 2 Then
            sb_MFanEntry(Drawing, Dataset, "XY")
            'this gie fan and the motor(s)
            sb_MFanMotors(Drawing, Dataset, "XY")
        Else
            sb_MFanMotors(Drawing, Dataset, "XY")
            'this gives fan and the motor(s)
            sb_MFanEntry(Drawing, Dataset, "XY")
        End If

        If fAnTu1 < ((0.1 * fPi) / 180) Then

            sb_MWalkWays(Drawing, Dataset, "XY", 2)

            sb_MSupport(Drawing, Dataset, "XY")
        End If

        If fAnTu1 < ((0.1 * fPi) / 180) Then
            sb_MNozzles(Drawing, Dataset, "XY", "NzI")

            sb_MHeaders(Drawing, Dataset, "XY", "HdI")

            If PassSwitch = 0 Then
                sb_MNozzles(Drawing, Dataset, "XY", "NzO")
            End If
        ElseIf fAnTu1 > ((0.1 * fPi) / 180) Then

            If PassSwitch = 0 Then
                sb_MNozzles(Drawing, Dataset, "XY", "NzO")
            End If

            sb_MHeaders(Drawing, Dataset, "XY", "HdI")

            sb_MNozzles(Drawing, Dataset, "XY", "NzI")
        End If

        'Always put in dimensions
        sb_MWalkWays(Drawing, Dataset, "XY", 0)

        sb_MDimensions(Drawing, Dataset, "uXY")

        'ENCLOSING RECTANGLE
        Drawing.Define_Mapping(0, 0, 1000 / ACDrawing.PreferredAspectRatio, 1000)
        ' The width is 1000 divided by PreferredAspectRatio, so a ratio of 1.25 gives 800 by 1000.
        ' These values, not the scaled extents, are what sb_SimplifyText receives. A ratio of zero
        ' gives an infinite width.
        eXLeft = 0
        eXRight = 1000 / ACDrawing.PreferredAspectRatio
        eYTop = 1000
        eYBottom = 0
        '76071 Simplify text nolonger occurs here use sb_SimplifyText only after  sb_TextOut, the text is not to be added to the metafile but to the image
        sb_SimplifyText(ACDrawing, Drawing, Dataset, eXLeft, eXRight, eYTop, eYBottom)

        ' Only a named metafile is closed. Its handle from CloseFile becomes the return value, and
        ' drawingType goes back to 0 to undo the 1 set when it was opened. With no name, the
        ' handle from CreateFile is returned.
        If Not (sMetaFileName = Nothing) Then
            hdcMeta = Drawing.CloseFile
            Drawing.drawingType = 0
        End If

        ' The pens are deleted only after the metafile is closed, once nothing more is drawn with
        ' them.
        Drawing.ObjectDelete(hdcPen0)
        Drawing.ObjectDelete(hdcPen1)
        Drawing.ObjectDelete(hdcPen2)
        Drawing.ObjectDelete(hdcPenGrey)

        UnitFront = hdcMeta
    End Function

    ''' <summary>
    ''' Draws the plan (XZ) view. The same parameter names hide the module fields here as well.
    ''' Unlike UnitFront, it resets iSwPr and iSwBn, creates no hdcPen0 and draws no support.
    ''' </summary>
    Public Function UnitPlan( _
                          ByRef ACDrawing As ACDrawings,
                            ByRef Drawing As EDRDraw,
                              ByRef sMetaFileName As Object,
                              ByRef Dataset As Dataset,
                              ByRef fXdCmOv As Single,
                              ByRef fYdCmOv As Single,
                              ByRef Colour As Boolean,
                              ByRef iDimns As Short,
                              ByRef iDXF As Short,
                              ByRef sMetaTempFileName As Object,
                              ByRef xLeft As Single,
                              ByRef xRight As Single,
                              ByRef YBottom As Single,
                              ByRef yTop As Single) As Integer


        Dim fPi As Single
        Dim eXLeft As Single
        Dim eXRight As Single
        Dim eYBottom As Single
        Dim eYTop As Single

        'default system state
        mSimplifyDrawing = Dataset.SimplifyDrawing
        mCurrentUnit = 1

        fPi = 3.142857

        ' Reset so every plan drawing starts with both switches at 0.
        iSwPr = 0
        iSwBn = 0

        fAnSf = Dataset.SideFrameAngle
        fAnTu1 = Dataset.SideFrameAngle + Dataset.DrainageAngle

        'SET COLOUR ARRAY VALUES

        If Not Colour Then
            sb_IBlkWhite()
        Else
            sb_IColours()
        End If

        'SET MINIMUM SIZES FOR TUBE
        'SUPPORT AND WALKWAY TUBES

        'RADIUS OF TUBE (as a percentage of diameter)
        fRt = 0.1

        'SET UP ARRAYS OF BUNDLE CENTRE POINTS
        '...set up arrays to cope with staggered tubes
        sb_IBundle(Drawing, Dataset)

        'SET UP ARRAYS FOR HEADER ROWS
        sb_IHeaders(Drawing, Dataset)

        'SET UP ARRAYS FOR NOZZLES
        sb_INozzles(Drawing, Dataset)

        'SET UP ARRAYS FOR PLENUM
        sb_IPlenum(Drawing, Dataset)

        'SET UP ARRAYS FOR FAN ENTRY
        sb_IFanEntry(Drawing, Dataset)

        'SET UP ARRAYS FOR FANMOTOR
        sb_IFanMotors(Drawing, Dataset)
        'SET UP ARRAYS FOR WALKWAY
        sb_IWalkWays(Drawing, Dataset)
        'Calculate max/min value
        'USED FOR SCALING PICTURE
        sb_IMinMax(Drawing, Dataset)

        If sMetaFileName = Nothing Then
            hdcMeta = Drawing.CreateFile
        Else
            Drawing.drawingType = 1
            hdcMeta = Drawing.CreateFile(sMetaFileName)
        End If

        hdcPen1 = Drawing.PenCreate(0, 1, RGB(0, 0, 0))
        hdcPen2 = Drawing.PenCreate(0, 2, RGB(0, 0, 0))
        hdcPenGrey = Drawing.PenCreate(4, 1, RGB(128, 128, 128)) 'used to denote extended boundary of tube

        Drawing.ObjectSelect(hdcPen2)

        'FIND OUT IF PICTURE SHOULD BE SCALED TO HEIGHT AND/OR WIDTH OF
        sb_IPictureScale(ACDrawing, Drawing, Dataset, "uXZ", fXdCmOv, fYdCmOv, eXLeft, eXRight, eYBottom, eYTop)
        xLeft = eXLeft
        xRight = eXRight
        YBottom = eYBottom
        yTop = eYTop
        Drawing.RecordFullDiagramSize()

        '76071 Plan Elevation Nozzles placed on lower left edge of bundle when "fZcSf1" is 0.0
        '       When fZcSf1 is 0.0 nozzles are centered.  When negative then nozzles are moved to lower left of bundle
        '        when ever fZcSf1 is greater than 0.0 nozzles are placed in the center of bundles.
        fYcSf1 = Dataset.HeightOfBundleAboveGround
        fZcSf1 = Dataset.OriginOffsetZ

        ' In plan, the drawing order depends on the side frame angle alone, with a band of plus or
        ' minus 0.1 degree (0.001746 rad). Inside that band, outlet nozzles, headers, bundle and
        ' inlet parts are drawn in a fixed order, whatever OddPasses holds.
        If fAnSf < ((-0.1 * fPi) / 180) Then
            ' OddPasses decides whether the outlet nozzles are drawn before or after the bundle.
            ' The two tilt directions mirror each other.
            If Dataset.OddPasses = True Then
                sb_MNozzles(Drawing, Dataset, "XZ", "NzO")

            End If
            sb_MHeaders(Drawing, Dataset, "XZ", "HdO")

            sb_MBundle(Drawing, Dataset, "XZ")

            If Dataset.OddPasses = False Then
                sb_MNozzles(Drawing, Dataset, "XZ", "NzO")

            End If
            sb_MHeaders(Drawing, Dataset, "XZ", "HdI")

            sb_MNozzles(Drawing, Dataset, "XZ", "NzI")
        ElseIf fAnSf > ((0.1 * fPi) / 180) Then

            If Dataset.OddPasses = False Then
                sb_MNozzles(Drawing, Dataset, "XZ", "NzO")

            End If
            sb_MHeaders(Drawing, Dataset, "XZ", "HdI")

            sb_MNozzles(Drawing, Dataset, "XZ", "NzI")

            sb_MBundle(Drawing, Dataset, "XZ")

            If Dataset.OddPasses = True Then
                sb_MNozzles(Drawing, Dataset, "XZ", "NzO")

            End If
            sb_MHeaders(Drawing, Dataset, "XZ", "HdO")

        Else
            sb_MNozzles(Drawing, Dataset, "XZ", "NzO")

            sb_MHeaders(Drawing, Dataset, "XZ", "HdO")

            sb_MBundle(Drawing, Dataset, "XZ")

            sb_MHeaders(Drawing, Dataset, "XZ", "HdI")

            sb_MNozzles(Drawing, Dataset, "XZ", "NzI")

        End If
        ' FanType 1 draws the fan entry only, and FanType 2 adds the plenum and motors. Any other
        ' value draws none of them.
        If Dataset.FanType = 1 Then
            sb_MFanEntry(Drawing, Dataset, "XZ")
        End If
        If Dataset.FanType = 2 Then
            sb_MPlenum(Drawing, Dataset, "XZ")
            sb_MFanEntry(Drawing, Dataset, "XZ")
            sb_MFanMotors(Drawing, Dataset, "XZ")
        End If

        ' Walkways are drawn after every other part in plan, with argument 1. The front view uses
        ' 2 and 0 instead.
        sb_MWalkWays(Drawing, Dataset, "XZ", 1)

        sb_MDimensions(Drawing, Dataset, "uXZ")

        'ENCLOSING RECTANGLE
        Drawing.Define_Mapping(0, 0, 1000 / ACDrawing.PreferredAspectRatio, 1000)
        eXLeft = 0
        eXRight = 1000 / ACDrawing.PreferredAspectRatio
        eYTop = 1000
        eYBottom = 0
        '76071 Simplify text nolonger occurs here use sb_SimplifyText only after  sb_TextOut, the text is not to be added to the metafile but to the image
        sb_SimplifyText(ACDrawing, Drawing, Dataset, eXLeft, eXRight, eYTop, eYBottom)

        If Not (sMetaFileName = Nothing) Then
            hdcMeta = Drawing.CloseFile
            Drawing.drawingType = 0
        End If

        Drawing.ObjectDelete(hdcPen1)
        Drawing.ObjectDelete(hdcPen2)
        Drawing.ObjectDelete(hdcPenGrey)
        UnitPlan = hdcMeta
    End Function

End Module
