' Lays out and draws multi-view drawings of an ACHX bundle on an EDRDraw surface. Each public
' function first runs the sb_I* routines to build part geometry and sb_IMinMax to get overall
' extents, then opens the output file and creates four pens. For each view it sets a coordinate
' mapping and calls the sb_M* routines in an order that changes with the side frame angle, odd
' passes and fan motor position. sb_IPrintScale must run with "pXY" before "pZY" or "pXZ", because
' those cases read the view extents and gaps that the "pXY" case stores in the module fields
' below. Pens are deleted and the file is closed at the end.
Option Strict Off
Option Explicit On
Imports ATVDrawUtils
Imports AspenTech.EDR.Drawing

Partial Module Drawings

    Private fSpare1 As Single
    Private fSpare2 As Single
    ''' <summary>
    ''' Gaps between adjacent views, set by the "pXY" case of sb_IPrintScale to one eighth of the
    ''' summed extents of the two views they separate.
    ''' </summary>
    Private fXdViewGap As Single
    Private fYdViewGap As Single
    ''' <summary>
    ''' Padded extents of the plan (X-Y) view. The "pXY" case of sb_IPrintScale writes them and
    ''' later cases read them.
    ''' </summary>
    Private fYcPlanMn As Single
    Private fXcPlanMn As Single
    Private fXcPlanMx As Single
    Private fYcPlanMx As Single
    ''' <summary>
    ''' Padded extents of the front (X-Z) view. fZcElevMn later places that view vertically.
    ''' </summary>
    Private fZcElevMn As Single
    Private fXcElevMn As Single
    Private fXcElevMx As Single
    Private fZcElevMx As Single
    ''' <summary>
    ''' Padded extents of the side (Z-Y) view. fZcSideMx later places that view horizontally.
    ''' </summary>
    Private fYcSideMn As Single
    Private fZcSideMn As Single
    Private fZcSideMx As Single
    Private fYcSideMx As Single

    'The following function is used to draw the plan view of an ACHX bundle.
    Function UnitSettingPlan _
       (ByRef ACDrawing As ACDrawings, ByRef Drawing As EDRDraw, ByRef sMetaFileName As Object,
        ByRef Dataset As Dataset, ByRef fXdPrOv As Single, ByRef fYdPrOv As Single, ByRef Colour As Boolean,
        ByRef iDimns As Short, ByRef iDXF As Short,
        ByRef sMetaTempFileName As Object, ByRef xLeft As Single, ByRef xRight As Single, ByRef YBottom As Single,
        ByRef yTop As Single) As Integer
        'The units used by this function are the CAD drawing units
        '@FUNCTION: Drawings.UnitSettingPlan
        '@PURPOSE: Plan view of the bundle, followed by the Z-Y and X-Z views and the title block
        '@PARAMETERS: Drawing as EDRDraw
        '             Dataset contains the important parameters of the design.
        '@NOTES: None
        Dim fxLeft, fxRight, fyBottom, fyTop As Single
        ' 3.142857 is 22/7 as an approximation of pi, so 0.1 * fPi / 180 below is about 0.001746,
        ' a 0.1 degree threshold in radians.
        Dim fPi As Single = 3.142857

        mSimplifyDrawing = Dataset.SimplifyDrawing
        mCurrentUnit = 1

        With Drawing

            ' sb_IPrintScale declares its own locals with these names and sets them to 3, so these
            ' module-level values do not change its margins.
            iSwPr = 1
            iSwBn = 0

            fAnSf = Dataset.SideFrameAngle
            ' The tube angle is the side frame angle plus the drainage angle.
            fAnTu1 = Dataset.SideFrameAngle + Dataset.DrainageAngle
            If Not Colour Then sb_IBlkWhite() Else sb_IColours()
            fRt = 0.1

            ' All parts are initialised before sb_IMinMax so that the extents it computes cover
            ' every part.
            sb_IBundle(Drawing, Dataset)
            sb_IHeaders(Drawing, Dataset)
            sb_INozzles(Drawing, Dataset)
            sb_IPlenum(Drawing, Dataset)
            sb_IFanEntry(Drawing, Dataset)
            sb_IFanMotors(Drawing, Dataset)
            sb_ISupport(Drawing, Dataset)
            sb_IWalkWays(Drawing, Dataset)

            sb_IMinMax(Drawing, Dataset)

            ' With no file name the drawing goes to the surface's default target. With a name it
            ' is written as EMF, and only then is CloseFile called at the end.
            If sMetaFileName = Nothing Then
                hdcMeta = .CreateFile()
            Else
                .drawingType = 1 'EMF
                hdcMeta = .CreateFile(sMetaFileName)
            End If
            ' These pens are owned by this function: pen 2 is selected for drawing and all four
            ' are deleted before returning.
            hdcPen0 = .PenCreate(0, 1, RGB(255, 255, 255))
            hdcPen1 = .PenCreate(0, 1, RGB(0, 0, 0))
            hdcPen2 = .PenCreate(0, 2, RGB(0, 0, 0))
            hdcPenGrey = .PenCreate(4, 1, RGB(128, 128, 128))
            .ObjectSelect(hdcPen2)


            'Draw the plan view of the bundle
            sb_IPrintScale(ACDrawing, Drawing, Dataset, "pXY", fXdPrOv, fYdPrOv, fxLeft, fxRight, fyBottom, fyTop)
            ' The caller receives the plan layout bounds, which span all three views, through
            ' these ByRef arguments.
            xLeft = fxLeft
            xRight = fxRight
            YBottom = fyBottom
            yTop = fyTop
            ' Recorded right after the first mapping, while it still covers the whole three-view
            ' layout.
            .RecordFullDiagramSize() 'RT_RFDS

            ' The offsets are reloaded before every view because the "pZY" and "pXZ" calls of
            ' sb_IPrintScale rewrite Dataset.OriginOffsetZ.
            fYcSf1 = Dataset.HeightOfBundleAboveGround 'ZctoP
            fZcSf1 = Dataset.OriginOffsetZ 'ZctoP

            ' In the plan view, outlet headers come before the bundle for both signs of angle.
            ' Only the order of headers and odd-pass outlet nozzles swaps. If fAnSf equals the
            ' threshold exactly, neither branch runs, but the >= test below still draws walkways
            ' and supports.
            If fAnSf < 0.1 * fPi / 180 Then
                sb_MHeaders(Drawing, Dataset, "XY", "HdO")
                If Dataset.OddPasses Then
                    sb_MNozzles(Drawing, Dataset, "XY", "NzO")
                End If
            ElseIf fAnSf > 0.1 * fPi / 180 Then
                If Dataset.OddPasses Then
                    sb_MNozzles(Drawing, Dataset, "XY", "NzO")
                End If
                sb_MHeaders(Drawing, Dataset, "XY", "HdO")
            End If
            ' At or above 0.1 degree, walkways and supports are drawn before the bundle. Below it
            ' they are drawn after the bundle, plenum and fans.
            If fAnSf >= 0.1 * fPi / 180 Then
                sb_MWalkWays(Drawing, Dataset, "XY", 2)
                sb_MSupport(Drawing, Dataset, "XY")
            End If
            sb_MBundle(Drawing, Dataset, "XY")
            sb_MPlenum(Drawing, Dataset, "XY")
            ' With the motor angle above pi and shafts longer than half the fan diameter, the fan
            ' entry is drawn before the motors; otherwise the motors come first.
            If (Dataset.FanMotorAngle0 > fPi) And (Dataset.HorizontalFanShafts > (Dataset.FanDiameter / 2)) Then
                sb_MFanEntry(Drawing, Dataset, "XY")
                sb_MFanMotors(Drawing, Dataset, "XY")
            Else
                sb_MFanMotors(Drawing, Dataset, "XY")
                sb_MFanEntry(Drawing, Dataset, "XY")
            End If
            If fAnSf < 0.1 * fPi / 180 Then
                sb_MWalkWays(Drawing, Dataset, "XY", 2)
                sb_MSupport(Drawing, Dataset, "XY")
            End If
            ' Inlet headers and nozzles, and outlet nozzles for even pass counts, are drawn after
            ' the bundle. The order flips with the sign of the angle test.
            If fAnSf < 0.1 * fPi / 180 Then
                sb_MNozzles(Drawing, Dataset, "XY", "NzI")
                sb_MHeaders(Drawing, Dataset, "XY", "HdI")
                If Not Dataset.OddPasses Then
                    sb_MNozzles(Drawing, Dataset, "XY", "NzO")
                End If
            ElseIf fAnSf > 0.1 * fPi / 180 Then
                If Not Dataset.OddPasses Then
                    sb_MNozzles(Drawing, Dataset, "XY", "NzO")
                End If
                sb_MHeaders(Drawing, Dataset, "XY", "HdI")
                sb_MNozzles(Drawing, Dataset, "XY", "NzI")
            End If

            ' Walkways are drawn again with a final argument of 0 once every other plan part is in
            ' place.
            sb_MWalkWays(Drawing, Dataset, "XY", 0)

            sb_MDimensions(Drawing, Dataset, "uXY")

            'Draw the Z-Y view of the bundle
            sb_IPrintScale(ACDrawing, Drawing, Dataset, "pZY", fXdPrOv, fYdPrOv, fxLeft, fxRight, fyBottom, fyTop)
            ' Extents are recomputed after the "pZY" call has changed Dataset.OriginOffsetZ.
            sb_IMinMax(Drawing, Dataset)
            fYcSf1 = Dataset.HeightOfBundleAboveGround 'ZctoP
            fZcSf1 = Dataset.OriginOffsetZ 'ZctoP
            sb_MBundle(Drawing, Dataset, "ZY")
            sb_MHeaders(Drawing, Dataset, "ZY", "HdI")
            sb_MHeaders(Drawing, Dataset, "ZY", "HdO")
            sb_MNozzles(Drawing, Dataset, "ZY", "NzI")
            sb_MNozzles(Drawing, Dataset, "ZY", "NzO")
            sb_MPlenum(Drawing, Dataset, "ZY")
            ' The fan entry goes first when the motor angle lies below pi/2 or above 3pi/2 and the
            ' shafts exceed half the fan diameter. For example, angle 0.5 with shafts 1.2 and
            ' diameter 2 takes this branch.
            If ((Dataset.FanMotorAngle0 < (fPi / 2)) And (Dataset.HorizontalFanShafts > (Dataset.FanDiameter / 2))) Or ((Dataset.FanMotorAngle0 > (3 * fPi / 2)) And (Dataset.HorizontalFanShafts > (Dataset.FanDiameter / 2))) Then
                sb_MFanEntry(Drawing, Dataset, "ZY")
                sb_MFanMotors(Drawing, Dataset, "ZY")
            Else
                sb_MFanMotors(Drawing, Dataset, "ZY")
                sb_MFanEntry(Drawing, Dataset, "ZY")
            End If

            sb_MWalkWays(Drawing, Dataset, "ZY", 1)
            sb_MSupport(Drawing, Dataset, "ZY")
            sb_MDimensions(Drawing, Dataset, "uZY")

            'Draw the X-Z view of the bundle
            sb_IPrintScale(ACDrawing, Drawing, Dataset, "pXZ", fXdPrOv, fYdPrOv, fxLeft, fxRight, fyBottom, fyTop)
            sb_IMinMax(Drawing, Dataset)
            fYcSf1 = Dataset.HeightOfBundleAboveGround 'ZctoP
            fZcSf1 = Dataset.OriginOffsetZ 'ZctoP
            'The order of drawing the individual parts depends on the side frame angle

            If fAnSf < -0.1 * fPi / 180 Then
                ' Side frame angle below -0.1 degree: outlet parts are drawn before the bundle and
                ' inlet parts after it. Outlet nozzles go first for odd pass counts and after the
                ' bundle for even ones.
                If (Dataset.OddPasses) Then
                    sb_MNozzles(Drawing, Dataset, "XZ", "NzO")
                End If
                sb_MHeaders(Drawing, Dataset, "XZ", "HdO")
                sb_MBundle(Drawing, Dataset, "XZ")
                If Not Dataset.OddPasses Then
                    sb_MNozzles(Drawing, Dataset, "XZ", "NzO")
                End If
                sb_MHeaders(Drawing, Dataset, "XZ", "HdI")
                sb_MNozzles(Drawing, Dataset, "XZ", "NzI")

            ElseIf fAnSf > 0.1 * fPi / 180 Then
                ' Above +0.1 degree the roles swap, so inlet parts are drawn before the bundle and
                ' outlet parts after it.
                If Not Dataset.OddPasses Then
                    sb_MNozzles(Drawing, Dataset, "XZ", "NzO")
                End If
                sb_MHeaders(Drawing, Dataset, "XZ", "HdI")
                sb_MNozzles(Drawing, Dataset, "XZ", "NzI")
                sb_MBundle(Drawing, Dataset, "XZ")
                If Dataset.OddPasses Then
                    sb_MNozzles(Drawing, Dataset, "XZ", "NzO")
                End If
                sb_MHeaders(Drawing, Dataset, "XZ", "HdO")
            Else
                ' Within plus or minus 0.1 degree, both nozzle sets are drawn whatever the pass
                ' count, with outlet parts before the bundle.
                sb_MNozzles(Drawing, Dataset, "XZ", "NzO")
                sb_MHeaders(Drawing, Dataset, "XZ", "HdO")
                sb_MBundle(Drawing, Dataset, "XZ")
                sb_MHeaders(Drawing, Dataset, "XZ", "HdI")
                sb_MNozzles(Drawing, Dataset, "XZ", "NzI")
            End If

            ' FanType 1 adds only the fan entry and FanType 2 adds plenum, entry and motors. Any
            ' other value draws none of these in this view.
            If Dataset.FanType = 1 Then
                sb_MFanEntry(Drawing, Dataset, "XZ")
            End If
            If Dataset.FanType = 2 Then
                sb_MPlenum(Drawing, Dataset, "XZ")
                sb_MFanEntry(Drawing, Dataset, "XZ")
                sb_MFanMotors(Drawing, Dataset, "XZ")
            End If
            sb_MWalkWays(Drawing, Dataset, "XZ", 1)
            sb_MDimensions(Drawing, Dataset, "uXZ")
            'Add the title block
            Drawing.Define_Mapping(0, 0, 1000 / ACDrawing.PreferredAspectRatio, 1000)
            ' The title block uses its own mapping, 1000 units tall and 1000 /
            ' PreferredAspectRatio wide. For example, a ratio of 1.414 gives a width of about
            ' 707.2.
            fxLeft = 0
            fxRight = 1000 / ACDrawing.PreferredAspectRatio
            fyTop = 1000
            fyBottom = 0
            sb_TitleBlock(ACDrawing, Drawing, fxLeft, fxRight, fyTop, fyBottom)
            sb_SimplifyText(ACDrawing, Drawing, Dataset, fxLeft, fxRight, fyTop, fyBottom)

            If Not (sMetaFileName = Nothing) Then
                hdcMeta = .CloseFile()
                .drawingType = 0
            End If

            ' Resets the offsets this layout wrote into Dataset, so they do not carry over to the
            ' next drawing.
            Dataset.HeightOfBundleAboveGround = 0 'ZctoP
            Dataset.OriginOffsetZ = 0 'ZctoP

            .ObjectDelete(hdcPen0)
            .ObjectDelete(hdcPen1)
            .ObjectDelete(hdcPen2)
            .ObjectDelete(hdcPenGrey)
        End With

        ' Returns the handle from CloseFile when a file was named, otherwise the one from
        ' CreateFile.
        Return hdcMeta
    End Function

    'The following function is used to draw the side view of an ACHX bundle.
    Function UnitSide _
       (ByRef ACDrawing As ACDrawings, ByRef Drawing As EDRDraw, ByRef sMetaFileName As Object, ByRef Dataset As Dataset,
         ByRef fXdCmOv As Single, ByRef fYdCmOv As Single, ByRef Colour As Boolean, ByRef iDimns As Short,
         ByRef iDXF As Short, ByRef sMetaTempFileName As Object,
         ByRef xLeft As Single, ByRef xRight As Single, ByRef YBottom As Single, ByRef yTop As Single) As Integer
        'The units used by this function are the CAD drawing units
        'Returns the hdcMeta of the drawing
        '
        '@FUNCTION: Drawings.UnitSide
        '@PURPOSE: ACHX bundle side view
        '@PARAMETERS: Drawing as EDRDraw
        '             Dataset contains the important parameters of the design.
        '@NOTES: None
        Dim fxLeft, fxRight, fyBottom, fyTop As Single
        Dim fPi As Single = 3.142857

        mSimplifyDrawing = Dataset.SimplifyDrawing
        mCurrentUnit = 1

        ' Unlike the plan drawing, iSwPr is 0 here.
        iSwPr = 0
        iSwBn = 0

        fAnSf = Dataset.SideFrameAngle
        fAnTu1 = Dataset.SideFrameAngle + Dataset.DrainageAngle
        If Not Colour Then sb_IBlkWhite() Else sb_IColours()
        fRt = 0.1

        sb_IBundle(Drawing, Dataset)
        sb_IHeaders(Drawing, Dataset)
        sb_INozzles(Drawing, Dataset)
        sb_IPlenum(Drawing, Dataset)
        sb_IFanEntry(Drawing, Dataset)
        sb_IFanMotors(Drawing, Dataset)
        sb_ISupport(Drawing, Dataset)
        sb_IWalkWays(Drawing, Dataset)

        sb_IMinMax(Drawing, Dataset) 'Get Min Max x,y,z

        If sMetaFileName = Nothing Then
            hdcMeta = Drawing.CreateFile()
        Else
            Drawing.drawingType = 1 'EMF
            hdcMeta = Drawing.CreateFile(sMetaFileName)
        End If

        hdcPen0 = Drawing.PenCreate(0, 1, RGB(255, 255, 255))
        hdcPen1 = Drawing.PenCreate(0, 1, RGB(0, 0, 0))
        hdcPen2 = Drawing.PenCreate(0, 2, RGB(0, 0, 0))
        hdcPenGrey = Drawing.PenCreate(4, 1, RGB(128, 128, 128))
        Drawing.ObjectSelect(hdcPen2)

        'Draw default side view
        sb_IPictureScale(ACDrawing, Drawing, Dataset, "uZY", fXdCmOv, fYdCmOv, fxLeft, fxRight, fyBottom, fyTop)
        ' The bounds from sb_IPictureScale for the single "uZY" view go back to the caller.
        xLeft = fxLeft
        xRight = fxRight
        YBottom = fyBottom
        yTop = fyTop
        Drawing.RecordFullDiagramSize() 'RT_RFDS
        ' The offsets are copied from Dataset as in the plan drawing, but no layout call has
        ' changed them here.
        fYcSf1 = Dataset.HeightOfBundleAboveGround 'ZctoP
        fZcSf1 = Dataset.OriginOffsetZ 'ZctoP

        sb_MBundle(Drawing, Dataset, "ZY")
        sb_MHeaders(Drawing, Dataset, "ZY", "HdI")
        sb_MHeaders(Drawing, Dataset, "ZY", "HdO")
        sb_MNozzles(Drawing, Dataset, "ZY", "NzI")
        sb_MNozzles(Drawing, Dataset, "ZY", "NzO")
        sb_MPlenum(Drawing, Dataset, "ZY")

        ' Uses the same quadrant and shaft-length test as the Z-Y view of the plan drawing to
        ' choose between drawing the fan entry or the motors first.
        If ((Dataset.FanMotorAngle0 < (fPi / 2)) And (Dataset.HorizontalFanShafts > (Dataset.FanDiameter / 2))) Or ((Dataset.FanMotorAngle0 > (3 * fPi / 2)) And (Dataset.HorizontalFanShafts > (Dataset.FanDiameter / 2))) Then
            sb_MFanEntry(Drawing, Dataset, "ZY")
            sb_MFanMotors(Drawing, Dataset, "ZY")
        Else
            sb_MFanMotors(Drawing, Dataset, "ZY")
            sb_MFanEntry(Drawing, Dataset, "ZY")
        End If

        sb_MWalkWays(Drawing, Dataset, "ZY", 1)

        sb_MSupport(Drawing, Dataset, "ZY")
        sb_MDimensions(Drawing, Dataset, "uZY")

        ' Closes the file only when it was created with a name.
        If Not (sMetaFileName = Nothing) Then
            hdcMeta = Drawing.CloseFile()
            Drawing.drawingType = 0
        End If

        Drawing.ObjectDelete(hdcPen0)
        Drawing.ObjectDelete(hdcPen1)
        Drawing.ObjectDelete(hdcPen2)
        Drawing.ObjectDelete(hdcPenGrey)

        ' Returns the handle from CloseFile for a named file, otherwise the one from CreateFile.
        Return hdcMeta
    End Function

    ''' <summary>
    ''' Each view is called with its own sView. "pXY" computes padded extents for all three views,
    ''' the gaps between them and a mapping that fits the PreferredAspectRatio. "pZY" and "pXZ" only
    ''' set Dataset.OriginOffsetZ to shift the next view into its slot. Every call then recomputes
    ''' fDlDmUn from the bounds held in xLeft..yTop.
    ''' </summary>
    Private Sub sb_IPrintScale(ByRef ACDrawing As ACDrawings, ByRef Drawing As EDRDraw, ByRef Dataset As Dataset,
                               ByRef sView As String, ByRef fXdPrOv As Single, ByRef fYdPrOv As Single, ByRef xLeft As Single, ByRef xRight As Single, ByRef YBottom As Single, ByRef yTop As Single)
        'sPrintScale is called for each view of the bundle that is required
        '@PARAMETERS
        ' sView = pXY for print XY, pZY print ZY, pXZ print XZ
        Dim iMaxn As Short
        Dim iSwBn, iSwPr As Short
        Dim fDlDmUn0, fDlDmUn1, fDlDmUn2 As Single
        iSwPr = 3
        iSwBn = 3
        ' Margins are counted in steps of one eleventh of the unit extent, one count per side of
        ' each view.
        Dim iHeadersLF As Short = 4
        Dim iHeadersRT, iHeadersSide As Short
        Dim iNozzles As Short = 4
        iHeadersRT = 5
        Dim iPlenum As Short = 9
        Dim iWalkways As Short = 4
        iHeadersSide = 1
        Dim iWalkwaysSide As Short = 4
        '
        If Dataset.NumberOfInletNozzles < Dataset.NumberOfOutletNozzles Then
            iMaxn = Dataset.NumberOfOutletNozzles
        Else
            iMaxn = Dataset.NumberOfInletNozzles
        End If
        Dim iNozzlesHF As Short
        ' Margins grow with nozzle count. For example, 3 nozzles give iSupports 7 and iCASFrame 6.
        Dim iSupports As Short = 4 + iMaxn
        iNozzlesHF = 4
        Dim iCASFrame As Short = 3 + iMaxn

        ' Units narrower than 200 in X get five more support steps, so 7 becomes 12.
        If System.Math.Abs(fXcUnMx - fXcUnMn) < 200 Then
            iSupports = iSupports + 5
        End If

        Select Case sView

            Case "pXY"
                ' For example, an X extent of 1100 gives a step of 100, and the plan then spans
                ' XcUnMn - 300 to XcUnMx + 400. Plan and front margins use the X step, and side
                ' margins use the Z step.
                fDlDmUn0 = (fXcUnMx - fXcUnMn) / 11 'The X-Y view have the squared proportion
                fDlDmUn1 = (fYcUnMx - fYcUnMn) / 11
                fDlDmUn2 = (fZcUnMx - fZcUnMn) / 11

                'Plan view (X-Y)
                fXcPlanMn = fXcUnMn - iSwPr * fDlDmUn0
                fXcPlanMx = fXcUnMx + iNozzles * fDlDmUn0
                fYcPlanMn = fYcUnMn - iWalkways * fDlDmUn0
                fYcPlanMx = fYcUnMx + iSupports * fDlDmUn0
                'Front view (X-Z)
                fXcElevMn = fXcUnMn - iSwBn * fDlDmUn0
                fXcElevMx = fXcUnMx + iHeadersRT * fDlDmUn0
                fZcElevMn = fZcUnMn - iHeadersSide * fDlDmUn0
                fZcElevMx = fZcUnMx + iNozzlesHF * fDlDmUn0
                'Side view (Z-Y)
                fZcSideMn = fZcUnMn - iHeadersLF * fDlDmUn2
                fZcSideMx = fZcUnMx + iPlenum * fDlDmUn2
                fYcSideMn = fYcUnMn - iWalkwaysSide * fDlDmUn2
                fYcSideMx = fYcUnMx + iCASFrame * fDlDmUn2

                'Gaps between the views
                fXdViewGap = (System.Math.Abs(fXcPlanMx - fXcPlanMn) + System.Math.Abs(fZcSideMx - fZcSideMn)) / 8
                ' For example, a plan 2000 wide and a side view 400 wide give an X gap of (2000 +
                ' 400) / 8 = 300.
                fYdViewGap = (System.Math.Abs(fYcPlanMx - fYcPlanMn) + System.Math.Abs(fZcElevMx - fZcElevMn)) / 8

                ' The overall width is one gap, the plan, one gap and the side view. The right
                ' edge ends exactly at the side view's maximum plus one gap.
                fXcUn0 = fXcPlanMn - fXdViewGap
                fXcUn1 = fXcPlanMx + fZcSideMx - fZcSideMn + 2 * fXdViewGap
                fYcUn1 = fYcPlanMx + fYdViewGap
                ' When the plan and front heights differ by less than 200, the bottom gets three
                ' gaps instead of two.
                If System.Math.Abs(System.Math.Abs(fYcPlanMx - fYcPlanMn) - System.Math.Abs(fZcElevMx - fZcElevMn)) < 200 Then
                    fYcUn0 = fYcPlanMn - (fZcElevMx - fZcElevMn) - 3 * fYdViewGap
                Else
                    fYcUn0 = fYcPlanMn - (fZcElevMx - fZcElevMn) - 2 * fYdViewGap
                End If

                ' PreferredAspectRatio acts as height over width. For example, with width 5000,
                ' height 3000 and ratio 0.7, 3000 / 0.7 = 4286 is less than 5000, so the width is
                ' kept and the bottom moves to 3500 below the top.
                If System.Math.Abs(fYcUn1 - fYcUn0) / ACDrawing.PreferredAspectRatio > System.Math.Abs(fXcUn1 - fXcUn0) Then
                    'Use vertical scale
                    Drawing.Define_Mapping(fXcUn0, fYcUn0, fXcUn0 + (fYcUn1 - fYcUn0) / ACDrawing.PreferredAspectRatio, fYcUn1)
                    xLeft = fXcUn0
                    xRight = fXcUn0 + (fYcUn1 - fYcUn0) / ACDrawing.PreferredAspectRatio
                    ' The widened right edge is stored back because the "pZY" case positions the
                    ' side view from fXcUn1.
                    fXcUn1 = xRight
                    yTop = fYcUn1
                    YBottom = fYcUn0
                Else
                    'Use horizontal scale
                    Drawing.Define_Mapping(fXcUn0, fYcUn1 - (fXcUn1 - fXcUn0) * ACDrawing.PreferredAspectRatio, fXcUn1, fYcUn1)
                    xLeft = fXcUn0
                    xRight = fXcUn1
                    yTop = fYcUn1
                    YBottom = fYcUn1 - (fXcUn1 - fXcUn0) * ACDrawing.PreferredAspectRatio
                    fYcUn0 = YBottom
                End If

            Case "pZY"
                ' Shifts Z so the side view's maximum sits one gap left of the right layout edge.
                Dataset.OriginOffsetZ = fXcUn1 - fXdViewGap - fZcSideMx
            Case "pXZ"
                ' Shifts Z so the front view's minimum sits one gap above the layout bottom.
                Dataset.OriginOffsetZ = fYcUn0 + fYdViewGap - fZcElevMn
        End Select

        ' For "pZY" and "pXZ" the bounds are those the caller passed in, from the earlier "pXY"
        ' call. The result is the smaller of the two scaled spans: width 1000 gives 23.5 and
        ' height 700 gives 37.7, so the result is 23.5.
        fDlDmUn = 0.02349896480331263 * (xRight - xLeft) 'PrelimS
        If (0.05385527876631079 * (yTop - YBottom)) < (fDlDmUn) Then fDlDmUn = 0.05385527876631079 * (yTop - YBottom)
        ' It is halved when the side view spans more than the plan view in X.
        If System.Math.Abs(fZcSideMx - fZcSideMn) > System.Math.Abs(fXcPlanMx - fXcPlanMn) Then fDlDmUn = 0.5 * fDlDmUn

    End Sub
End Module
