' Computes corner coordinates for a tube bundle with side frames, two headers, inlet and outlet
' nozzles and a fan plenum. The results go into shared module-level arrays rather than being
' returned. Each box has eight corners: left and right X values at a near and far end, on a lower
' and an upper face. Y and Z come from rotating lengths through the tube angle fAnTu1 or the frame
' angle fAnSf. The routines pass values to one another through these arrays, so sb_IBundle must
' run before sb_IHeaders and sb_IPlenum, and sb_IHeaders before sb_INozzles.
Option Strict Off
Option Explicit On

Imports System.Windows
Imports System.Math
Imports System.Windows.Media.Color
Imports BelneLia.EDR.Drawing
Imports [REDIM] = DORLAZADrawUtils.ArrayRedim
Imports STR = DORLAZADrawUtils.StringUtils

Partial Module Drawings


    'common redraw variables for dimensions used in nozzles, plenum, and handrail


#Region " Plenum "

    ''' <summary>
    ''' Fills the eight plenum corners fDfXcPn/fDfYcPn/fDfZcPn from the frame width fXdSfW, frame
    ''' length fZdSf and frame angle fAnSf, and for forced draft also from frame corner 5. A FanType
    ''' other than 1 or 2 leaves the arrays as they were.
    ''' </summary>
    Private Sub sb_IPlenum(ByRef Drawing As ATVDrawUtils.EDRDraw, ByRef Dataset As Dataset)

        Dim Pi As Single
        ' XdPlWid spans all the bundle frames of a bay plus the gaps between them, less one plenum
        ' clearance at each side; e.g. 2 frames of width 100, gap 10 and clearance 5 give 200 + 10
        ' - 10 = 200, so the corners run from X 5 to 205.
        Dim XdPlWid As Single
        Dim XdPlDep As Single
        Dim FanRadius As Single

        ' Pi here only serves to express the -0.1 degree slope threshold in radians for the tests
        ' below.
        Pi = 22 / 7

        'Variables used in redraw:
        'fZdSf
        'fXdSfW

        XdPlWid = (Dataset.NumberOfBundlesPerBay * fXdSfW) + (Dataset.BundleToBundleClearance * (Dataset.NumberOfBundlesPerBay - 1)) - (2 * Dataset.PlenumToBundleClearance)

        ' Plenum depth is the fan diameter scaled by the ratio, e.g. ratio 0.4 and diameter 3000
        ' give 1200.
        XdPlDep = Dataset.PlenumToFanDiameterRatio * Dataset.FanDiameter

        ' FanRadius adds to the depth the rise, at angle fAnSf, of the plenum's sloped length
        ' (frame length less a clearance at each end), giving the deeper projection used with a
        ' tilted frame.
        FanRadius = XdPlDep + (Abs(Sin(fAnSf) * (fZdSf - (2 * Dataset.PlenumToTubesheetClearance))))

        If Dataset.FanType = 1 Then 'induced

            Dim YdPlnmFanDiaProjection As Single

            ' Induced draft: a slope below -0.1 degrees takes the deeper projection, otherwise the
            ' plain depth; the forced branch makes the opposite choice.
            If fAnSf < (-0.1 * Pi / 180) Then
                YdPlnmFanDiaProjection = FanRadius
            Else
                YdPlnmFanDiaProjection = XdPlDep
            End If

            ' Corners 1 to 4 form a flat lower face hung below the tubesheet-clearance point by
            ' the chosen projection. Corners 1, 2, 5 and 6 sit at the near end and 3, 4, 7 and 8
            ' at the far end, one plenum clearance in from each end of the frame length.
            fDfXcPn(1) = Dataset.PlenumToBundleClearance
            fDfYcPn(1) = (Dataset.PlenumToTubesheetClearance * Sin(fAnSf)) - YdPlnmFanDiaProjection
            fDfZcPn(1) = Dataset.PlenumToTubesheetClearance * Cos(fAnSf)

            fDfXcPn(2) = Dataset.PlenumToBundleClearance + XdPlWid
            fDfYcPn(2) = fDfYcPn(1)
            fDfZcPn(2) = fDfZcPn(1)

            fDfXcPn(3) = fDfXcPn(1)
            fDfYcPn(3) = fDfYcPn(1)
            fDfZcPn(3) = (fZdSf - Dataset.PlenumToTubesheetClearance) * Cos(fAnSf)

            fDfXcPn(4) = fDfXcPn(2)
            fDfYcPn(4) = fDfYcPn(1)
            fDfZcPn(4) = fDfZcPn(3)

            fDfXcPn(5) = fDfXcPn(1)
            ' Corners 5 to 8 form the upper face, which follows the frame slope; 7 and 8 are
            ' raised by the slope's rise over the plenum length.
            fDfYcPn(5) = (Dataset.PlenumToTubesheetClearance * Sin(fAnSf))
            fDfZcPn(5) = fDfZcPn(1)

            fDfXcPn(6) = fDfXcPn(2)
            fDfYcPn(6) = fDfYcPn(5)
            fDfZcPn(6) = fDfZcPn(1)

            fDfXcPn(7) = fDfXcPn(1)
            fDfYcPn(7) = fDfYcPn(5) + (Sin(fAnSf) * (fZdSf - (2 * Dataset.PlenumToTubesheetClearance)))
            fDfZcPn(7) = fDfZcPn(3)

            fDfXcPn(8) = fDfXcPn(2)
            fDfYcPn(8) = fDfYcPn(7)
            fDfZcPn(8) = fDfZcPn(3)

        ElseIf Dataset.FanType = 2 Then 'forced

            Dim YdPlnmFanDiaProjection As Single

            If fAnSf < (-0.1 * Pi / 180) Then
                YdPlnmFanDiaProjection = XdPlDep
            Else
                YdPlnmFanDiaProjection = FanRadius
            End If

            fDfXcPn(1) = Dataset.PlenumToBundleClearance
            ' Forced draft starts from frame corner 5, the upper near frame corner set by
            ' sb_IBundle, so the plenum sits above the frame.
            fDfYcPn(1) = fDfYcSf(5) + (Dataset.PlenumToTubesheetClearance * Sin(fAnSf))
            fDfZcPn(1) = fDfZcSf(5) + Dataset.PlenumToTubesheetClearance * Cos(fAnSf)

            fDfXcPn(2) = Dataset.PlenumToBundleClearance + XdPlWid
            fDfYcPn(2) = fDfYcPn(1)
            fDfZcPn(2) = fDfZcPn(1)

            fDfXcPn(3) = fDfXcPn(1)
            ' Here the lower face follows the slope, and the upper face (corners 5 to 8) is flat,
            ' lifted above corner 1 by the chosen projection.
            fDfYcPn(3) = fDfYcPn(1) + (Sin(fAnSf) * (fZdSf - (2 * Dataset.PlenumToTubesheetClearance)))
            fDfZcPn(3) = (fZdSf - Dataset.PlenumToTubesheetClearance) * Cos(fAnSf)

            fDfXcPn(4) = fDfXcPn(2)
            fDfYcPn(4) = fDfYcPn(3)
            fDfZcPn(4) = fDfZcPn(3)

            fDfXcPn(5) = fDfXcPn(1)
            fDfYcPn(5) = fDfYcPn(1) + YdPlnmFanDiaProjection
            fDfZcPn(5) = fDfZcPn(1)

            fDfXcPn(6) = fDfXcPn(2)
            fDfYcPn(6) = fDfYcPn(5)
            fDfZcPn(6) = fDfZcPn(1)

            fDfXcPn(7) = fDfXcPn(1)
            fDfYcPn(7) = fDfYcPn(5)
            fDfZcPn(7) = fDfZcPn(3)

            fDfXcPn(8) = fDfXcPn(2)
            fDfYcPn(8) = fDfYcPn(7)
            fDfZcPn(8) = fDfZcPn(3)

        End If

    End Sub

#End Region

#Region " Nozzles "

    ''' <summary>
    ''' Places the nozzles on the header boxes from sb_IHeaders. X is stored per nozzle, while each
    ''' side shares three Y/Z points: nozzle root, flange face and nozzle end.
    ''' </summary>
    Private Sub sb_INozzles(ByRef Drawing As ATVDrawUtils.EDRDraw, ByRef Dataset As Dataset)

        Dim PI As Single
        'Variables used in redraw:
        'fAnTu1
        'fAnTu1 - 1.592
        'fXdSfW
        'fXdBnW
        'fYdBnH
        'fYdSfH
        'fZdCaYat
        'fZdCaZat
        'fYdRhH / 2
        'fZdTuY
        'fZdTuZ
        'fAnSf
        'fXdHrW
        'fZdTuY
        'fZdTuZ
        'fXdPlWid
        'fYdPlnmFanDiaProjection
        'fAnTu1 - 1.592
        'fZdCaYat
        'fZdCaZat
        '*fZdSf
        'fZdTuY
        'fZdTuZ
        'fZdTuY
        'fZdTuZ
        'fZdSf
        'fZdCaYat
        'fZdCaZat
        'fZdSf
        'fZdTuY
        'fZdTuZ
        '*fZdRh


        Dim val As Single
        Dim I As Short
        Dim OutXdNz As Single
        Dim sMsg As String
        Dim sTitle As String

        PI = CSng(Math.PI)

        ' Clears X for all G_iNz slots, so slots beyond the current nozzle counts hold 0 rather
        ' than values from an earlier call.
        For I = 1 To G_iNz
            fDfXcNzI(I) = 0
            fDfXcNzO(I) = 0 'the nozzle X dimensions in the table are displayed as "rows"
        Next

        ' Orientations are radians added to the tube angle fAnTu1. The test allows one degree
        ' beyond the 30 to 150 range in the message. An out-of-range value is overwritten in
        ' Dataset, so the 90 degree default remains after the call.
        If Dataset.InletNozzleOrientation < (29 * PI / 180) Or Dataset.InletNozzleOrientation > (151 * PI / 180) Then
            sMsg = "Inlet nozzle angles outside the range 30 to 150 deg" & vbCr & _
                "have not been implemented." & vbCr & _
                "An angle of 90 deg will be assumed."
            sTitle = "Exchanger Designer"
            MsgBox(sMsg, MsgBoxStyle.Exclamation, sTitle)
            Dataset.InletNozzleOrientation = 90 * PI / 180
        End If

        ' Outlet angles must be negative, between -151 and -29 degrees; otherwise -90 degrees is
        ' stored back into Dataset.
        If Dataset.OutletNozzleOrientation > (-29 * PI / 180) Or Dataset.OutletNozzleOrientation < (-151 * PI / 180) Then
            sMsg = "Outlet nozzle angles outside the range -30 to -150 deg" & vbCr & _
                "have not been implemented." & vbCr & _
                "An angle of -90 deg will be assumed."
            sTitle = "Exchanger Designer"
            MsgBox(sMsg, MsgBoxStyle.Exclamation, sTitle)
            Dataset.OutletNozzleOrientation = -90 * PI / 180
        End If

        'INLET NOZZLES

        val = (fDfXcHdI(8) - fDfXcHdI(7) - (2 * Dataset.InletHeaderWallThickness))

        ' Nozzles are centred in equal slots across the inner width val (header corners 7 to 8
        ' less both walls), then shifted by Dataset(I); e.g. corners at 0 and 1000 with wall 10
        ' give val 980, and 2 nozzles land at 10 + 245 = 255 and 255 + 490 = 745.
        For I = 1 To Dataset.NumberOfInletNozzles
            fDfXcNzI(I) = fDfXcHdI(7) + Dataset.InletHeaderWallThickness + _
                            val / (2 * Dataset.NumberOfInletNozzles) + _
                            ((val * (I - 1)) / Dataset.NumberOfInletNozzles) + Dataset(I)
        Next

        'inlet nozzle coord
        fDfYcNzI(1) = fDfYcHdI(5) + ((Dataset.InletHeaderWallThickness + (Dataset.InletHeaderDepth / 2) + Dataset.InletNozzleOffsetToTubes) * Sin(fAnTu1))
        ' Nozzle root: from inlet header corner 5 on the outer face, move inward along fAnTu1 by
        ' the wall, half the header depth and the offset, reaching the middle of the header depth.
        fDfZcNzI(1) = fDfZcHdI(5) + ((Dataset.InletHeaderWallThickness + (Dataset.InletHeaderDepth / 2) + Dataset.InletNozzleOffsetToTubes) * Cos(fAnTu1))

        ' Points 2 and 3 run from the root along angle fAnTu1 + orientation; point 2 stops one
        ' flange thickness short of the full length reached by point 3.
        fDfYcNzI(2) = fDfYcNzI(1) + ((Sin(fAnTu1 + Dataset.InletNozzleOrientation) * (Dataset.InletNozzleLength - Dataset.InletNozzleFlangeThickness)))
        fDfZcNzI(2) = fDfZcNzI(1) + ((Cos(fAnTu1 + Dataset.InletNozzleOrientation) * (Dataset.InletNozzleLength - Dataset.InletNozzleFlangeThickness)))
        fDfYcNzI(3) = fDfYcNzI(1) + (Sin(fAnTu1 + Dataset.InletNozzleOrientation) * (Dataset.InletNozzleLength))
        fDfZcNzI(3) = fDfZcNzI(1) + (Cos(fAnTu1 + Dataset.InletNozzleOrientation) * (Dataset.InletNozzleLength))

        'OUTLET NOZZLES

        PassSwitch = 1
        ' PassSwitch is 0 for an even pass count (4 - 2*2 = 0) and stays 1 for an odd count (3 -
        ' 2*1 = 1); the 0.1 tolerance absorbs floating-point remainders. An even count puts the
        ' outlet on the inlet header, an odd count on the other header.
        If Dataset.NumberOfTubesidePasses - 2 * Int(Dataset.NumberOfTubesidePasses / 2) < 0.1 Then PassSwitch = 0
        If PassSwitch = 0 Then
            ' Single pass @ 314
            val = fDfXcHdI(4) - fDfXcHdI(3) - (2 * Dataset.InletHeaderWallThickness)

            ' Uses the same equal-slot spacing as the inlet, between inlet header corners 3 and 4
            ' (which share X with corners 7 and 8), shifted by OutletNozzleOffset(I).
            For I = 1 To Dataset.NumberOfOutletNozzles
                fDfXcNzO(I) = fDfXcHdI(3) + Dataset.InletHeaderWallThickness + _
                                val / (2 * Dataset.NumberOfOutletNozzles) + _
                                ((val * (I - 1)) / Dataset.NumberOfOutletNozzles) + _
                                Dataset.OutletNozzleOffset(I)
            Next

            'outlet nozzle coord
            fDfYcNzO(1) = fDfYcHdI(1) + ((Dataset.InletHeaderWallThickness + (Dataset.InletHeaderDepth / 2) + Dataset.OutletNozzleOffsetToTubes) * Sin(fAnTu1))
            ' The root starts from inlet header corner 1 on the outer face and moves inward along
            ' the tube axis, as the inlet nozzle does.
            fDfZcNzO(1) = fDfZcHdI(1) + ((Dataset.InletHeaderWallThickness + (Dataset.InletHeaderDepth / 2) + Dataset.OutletNozzleOffsetToTubes) * Cos(fAnTu1))
            fDfYcNzO(2) = fDfYcNzO(1) + ((Sin(fAnTu1 + Dataset.OutletNozzleOrientation) * (Dataset.OutletNozzleLength - Dataset.OutletNozzleFlangeThickness)))
            fDfZcNzO(2) = fDfZcNzO(1) + ((Cos(fAnTu1 + Dataset.OutletNozzleOrientation) * (Dataset.OutletNozzleLength - Dataset.OutletNozzleFlangeThickness)))
            fDfYcNzO(3) = fDfYcNzO(1) + (Sin(fAnTu1 + Dataset.OutletNozzleOrientation) * (Dataset.OutletNozzleLength))
            fDfZcNzO(3) = fDfZcNzO(1) + (Cos(fAnTu1 + Dataset.OutletNozzleOrientation) * (Dataset.OutletNozzleLength))

        Else
            ' Multi pass other header @ 304
            OutXdNz = fDfXcHdO(4) - fDfXcHdO(3) - (2 * Dataset.OtherHeaderWallThickness)

            ' Spacing uses the other header's corners 3 and 4 and that header's own wall
            ' thickness.
            For I = 1 To Dataset.NumberOfOutletNozzles
                fDfXcNzO(I) = fDfXcHdO(3) + Dataset.OtherHeaderWallThickness + _
                                OutXdNz / (2 * Dataset.NumberOfOutletNozzles) + _
                                ((OutXdNz * (I - 1)) / Dataset.NumberOfOutletNozzles) + _
                                Dataset.OutletNozzleOffset(I)
            Next

            'outlet nozzle coord
            fDfYcNzO(1) = fDfYcHdO(3) - ((Dataset.OtherHeaderWallThickness + (Dataset.OtherHeaderDepth / 2) + Dataset.OutletNozzleOffsetToTubes) * Sin(fAnTu1))
            ' Corner 3 of the other header lies on its outer face beyond the tube ends, so the
            ' root is found by subtracting along the tube axis instead of adding.
            fDfZcNzO(1) = fDfZcHdO(3) - ((Dataset.OtherHeaderWallThickness + (Dataset.OtherHeaderDepth / 2) + Dataset.OutletNozzleOffsetToTubes) * Cos(fAnTu1))

            ' Points 2 and 3 follow as for the inlet, along fAnTu1 + OutletNozzleOrientation.
            fDfYcNzO(2) = fDfYcNzO(1) + ((Sin(fAnTu1 + Dataset.OutletNozzleOrientation) * (Dataset.OutletNozzleLength - Dataset.OutletNozzleFlangeThickness)))
            fDfZcNzO(2) = fDfZcNzO(1) + ((Cos(fAnTu1 + Dataset.OutletNozzleOrientation) * (Dataset.OutletNozzleLength - Dataset.OutletNozzleFlangeThickness)))
            fDfYcNzO(3) = fDfYcNzO(1) + (Sin(fAnTu1 + Dataset.OutletNozzleOrientation) * (Dataset.OutletNozzleLength))
            fDfZcNzO(3) = fDfZcNzO(1) + (Cos(fAnTu1 + Dataset.OutletNozzleOrientation) * (Dataset.OutletNozzleLength))

        End If

    End Sub

#End Region

#Region " Headers "

    ''' <summary>
    ''' Builds the inlet header box (fDfXcHdI..) and the other header box (fDfXcHdO..) around the
    ''' two tube ends. It uses bundle corners 1 and 2, bundle height fYdBnH and the tube-length
    ''' projections fZdTuY and fZdTuZ, all set by sb_IBundle.
    ''' </summary>
    Private Sub sb_IHeaders(ByRef Drawing As ATVDrawUtils.EDRDraw, ByRef Dataset As Dataset)

        '''''''''''''''''''''''''''''''''
        ' Variables used in redraw:
        'fAnTu1

        'fAnTu1
        'fZdTuY
        'fZdTuZ
        'fZdTuY
        'fZdTuZ
        '''''''''''''''''''''''''''''''''

        Dim XdHdB As Single
        Dim YdHdB As Single
        Dim ZdHdB As Single
        Dim YdHdDepProjI As Single
        Dim ZdHdDepProjI As Single
        Dim YdHdTubeSht As Single
        Dim ZdHdTubeSht As Single
        Dim YdHdDepProjO As Single
        Dim ZdHdDepProjO As Single

        ' Header height across the tube rows is the bundle height less the fin overhang (fin minus
        ' tube diameter), plus the top and bottom clearances and two walls; YdHdB and ZdHdB rotate
        ' it perpendicular to the tubes.
        XdHdB = (Dataset.BottomHeaderToTubeClearance + fYdBnH - (Dataset.FinOutsideDiameter - Dataset.TubeOutsideDiameter) + Dataset.TopHeaderToTubeClearance + (2 * Dataset.InletHeaderWallThickness))

        YdHdB = Cos(fAnTu1) * XdHdB
        ZdHdB = -Sin(fAnTu1) * XdHdB

        ' The depth projection along the tube axis covers header depth, tubesheet and wall; it
        ' sets the outer face back from the tube ends.
        YdHdDepProjI = Sin(fAnTu1) * (Dataset.InletHeaderDepth + Dataset.InletHeaderTubesheetThickness + Dataset.InletHeaderWallThickness)
        ZdHdDepProjI = Cos(fAnTu1) * (Dataset.InletHeaderDepth + Dataset.InletHeaderTubesheetThickness + Dataset.InletHeaderWallThickness)

        'Left top header I (upper left)
        '1
        fDfXcHdI(3) = fDfXcBn(1) + ((Dataset.FinOutsideDiameter - Dataset.TubeOutsideDiameter) / 2) - Dataset.HeaderToBundleClearance - Dataset.InletHeaderWallThickness
        ' Corner 3 is the lower corner of the inlet header's tube-side face. Its X is the bundle's
        ' left edge, moved out by clearance and wall and in by half the fin overhang. Its Y/Z move
        ' perpendicular to the tubes by the same half overhang less the bottom clearance and wall.
        fDfYcHdI(3) = fDfYcBn(1) + (((Dataset.FinOutsideDiameter - Dataset.TubeOutsideDiameter) / 2) - Dataset.BottomHeaderToTubeClearance - Dataset.InletHeaderWallThickness) * Cos(fAnTu1)
        fDfZcHdI(3) = fDfZcBn(1) - (((Dataset.FinOutsideDiameter - Dataset.TubeOutsideDiameter) / 2) - Dataset.BottomHeaderToTubeClearance - Dataset.InletHeaderWallThickness) * Sin(fAnTu1)

        ' Right top header I (upper right)
        '2
        fDfXcHdI(4) = fDfXcBn(2) - ((Dataset.FinOutsideDiameter - Dataset.TubeOutsideDiameter) / 2) + Dataset.HeaderToBundleClearance + Dataset.InletHeaderWallThickness
        ' Corner 4 mirrors corner 3 at the bundle's right edge; corners 7 and 8 lift 3 and 4 by
        ' the header height.
        fDfYcHdI(4) = fDfYcHdI(3)
        fDfZcHdI(4) = fDfZcHdI(3)

        fDfXcHdI(7) = fDfXcHdI(3)
        fDfYcHdI(7) = fDfYcHdI(3) + YdHdB
        fDfZcHdI(7) = fDfZcHdI(3) + ZdHdB

        fDfXcHdI(8) = fDfXcHdI(4)
        fDfYcHdI(8) = fDfYcHdI(7)
        fDfZcHdI(8) = fDfZcHdI(7)

        'Left top header I (lower left)
        '1
        fDfXcHdI(1) = fDfXcHdI(3)
        ' Corners 1, 2, 5 and 6 form the outer face, set back from 3, 4, 7 and 8 by the inlet
        ' depth projection.
        fDfYcHdI(1) = fDfYcHdI(3) - YdHdDepProjI
        fDfZcHdI(1) = fDfZcHdI(3) - ZdHdDepProjI

        ' Right top header I (lower right)
        '2
        fDfXcHdI(2) = fDfXcHdI(4)
        fDfYcHdI(2) = fDfYcHdI(1)
        fDfZcHdI(2) = fDfZcHdI(1)

        fDfXcHdI(5) = fDfXcHdI(1)
        fDfYcHdI(5) = fDfYcHdI(1) + YdHdB
        fDfZcHdI(5) = fDfZcHdI(1) + ZdHdB

        fDfXcHdI(6) = fDfXcHdI(2)
        fDfYcHdI(6) = fDfYcHdI(5)
        fDfZcHdI(6) = fDfZcHdI(5)

        ' The other header reuses the inlet header's height.
        YdHdTubeSht = YdHdB
        ZdHdTubeSht = ZdHdB

        YdHdDepProjO = Sin(fAnTu1) * (Dataset.OtherHeaderDepth + Dataset.OtherHeaderTubesheetThickness + Dataset.OtherHeaderWallThickness)
        ZdHdDepProjO = Cos(fAnTu1) * (Dataset.OtherHeaderDepth + Dataset.OtherHeaderTubesheetThickness + Dataset.OtherHeaderWallThickness)

        'left bottom header (upper left)
        '3
        fDfXcHdO(1) = fDfXcHdI(3)
        ' The other header's tube-side face (corners 1, 2, 5 and 6) is the inlet header's
        ' tube-side face shifted by the full projected tube length.
        fDfYcHdO(1) = fDfYcHdI(3) + fZdTuY
        fDfZcHdO(1) = fDfZcHdI(3) + fZdTuZ

        'right bottom header (upper right)
        '4
        fDfXcHdO(2) = fDfXcHdI(4)
        fDfYcHdO(2) = fDfYcHdO(1)
        fDfZcHdO(2) = fDfZcHdO(1)

        fDfXcHdO(5) = fDfXcHdO(1)
        fDfYcHdO(5) = fDfYcHdO(1) + YdHdTubeSht
        fDfZcHdO(5) = fDfZcHdO(1) + ZdHdTubeSht

        fDfXcHdO(6) = fDfXcHdO(2)
        fDfYcHdO(6) = fDfYcHdO(5)
        fDfZcHdO(6) = fDfZcHdO(5)

        'left bottom header (lower left)
        '3
        fDfXcHdO(3) = fDfXcHdO(1)
        ' Its outer face (3, 4, 7 and 8) lies further out by the other header's depth projection,
        ' the opposite direction to the inlet header's setback.
        fDfYcHdO(3) = fDfYcHdO(1) + YdHdDepProjO
        fDfZcHdO(3) = fDfZcHdO(1) + ZdHdDepProjO

        'right bottom header (lower right)
        '4
        fDfXcHdO(4) = fDfXcHdO(2)
        fDfYcHdO(4) = fDfYcHdO(3)
        fDfZcHdO(4) = fDfZcHdO(3)

        fDfXcHdO(7) = fDfXcHdO(3)
        fDfYcHdO(7) = fDfYcHdO(3) + YdHdTubeSht
        fDfZcHdO(7) = fDfZcHdO(3) + ZdHdTubeSht

        fDfXcHdO(8) = fDfXcHdO(4)
        fDfYcHdO(8) = fDfYcHdO(7)
        fDfZcHdO(8) = fDfZcHdO(7)

    End Sub

#End Region

#Region " Bundle "

    ''' <summary>
    ''' Computes bundle and frame sizes, the shared lengths fXdSfW, fYdBnH, fYdSfH, fZdSf, fZdTuY
    ''' and fZdTuZ, and the eight corners of the side frames (fDfXcSf..) and the tube bundle
    ''' (fDfXcBn..), with frame corner 1 at the origin.
    ''' </summary>
    Private Sub sb_IBundle(ByRef Drawing As ATVDrawUtils.EDRDraw, ByRef Dataset As Dataset)

        'NOTE::: For Pitched tubes, put tubes in such a way that the _
        'first tube in the first row is at the bottom left corner.
        'Also, for pitched tubes, if last row contains only one tube, then _
        'draw it such that the distance to the last but one tube is half the _
        'transverse pitch.

        ' Variables used in redraw:
        ' fAnTu1
        ' fAnSf

        'We have not used fYdBnWTubeBdlHt because it allows the bundle to be _
        'larger than the declared height, lying partially underground.

        Dim fXdBnW As Single
        Dim XdHd As Single
        Dim YdHd As Single
        Dim ZdHd As Single

        Select Case Dataset.BundleType
            Case 1
                ' Tubes per row is Int(TubePerBund / NumberOfTubeRows), rounded down. Type 1 uses
                ' that many pitches, types 2 and 3 add half a pitch, and types 4 and 5 add a full
                ' pitch; any other BundleType leaves the width at 0.
                fXdBnW = (Dataset.TransverseTubePitch * Int(Dataset.TubePerBund / Dataset.NumberOfTubeRows))
            Case 2, 3
                fXdBnW = (Dataset.TransverseTubePitch * Int(Dataset.TubePerBund / Dataset.NumberOfTubeRows)) + (0.5 * Dataset.TransverseTubePitch)
            Case 4, 5
                fXdBnW = (Dataset.TransverseTubePitch * Int(Dataset.TubePerBund / Dataset.NumberOfTubeRows)) + Dataset.TransverseTubePitch
        End Select

        XdHd = fXdBnW + (2 * Dataset.SingleSideFrameWidth)

        'Calculate Frames' Length and Pitched Check from bay to bay
        Dim TotalXdFrChk As Single

        ' Total unit length has bundles separated by gaps within each bay and bays separated by
        ' the bay clearance; e.g. 2 bays of 2 bundles of 3000, with gap 50 and bay clearance 100,
        ' give 2*(6100 - 50 + 100) - 100 = 12200.
        TotalXdFrChk = (Dataset.NumberOfBaysPerUnit * _
                        ((Dataset.NumberOfBundlesPerBay * (XdHd + Dataset.BundleToBundleClearance)) - _
                        Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)) - _
                        Dataset.BayToBayClearance

        ' A total above 25300 sets Dataset.Fact to 10; otherwise Fact keeps whatever value it
        ' already had.
        If TotalXdFrChk > 25300 Then
            Dataset.Fact = 10
        End If

        'all global components in inches
        'fact is used to convert inches to mm
        'fact is the conversion factor for inches to mm and is the reciprocal of
        'the value in mm corresponding to 1 inch.
        'all components passed to the solid modeller in mm are multiplied by fact

        Select Case Dataset.BundleType
            ' Widths are recomputed here, and fXdSfW derives from these values; for types 2 and 3
            ' this width omits the half pitch used in the length check above.
            Case 1
                fXdBnW = (Dataset.TransverseTubePitch * Int(Dataset.TubePerBund / Dataset.NumberOfTubeRows))
                fYdBnH = ((Dataset.NumberOfTubeRows - 1) * Dataset.LongitudinalTubePitch) + Dataset.FinOutsideDiameter
            Case 2, 3
                fXdBnW = (Dataset.TransverseTubePitch * Int(Dataset.TubePerBund / Dataset.NumberOfTubeRows))
                ' Staggered row spacing is the transverse pitch over twice the tangent of the
                ' layout angle in radians; e.g. 4 rows, pitch 60 and angle pi/6 give 3*60/1.155 =
                ' 155.9, plus the fin diameter.
                fYdBnH = (((Dataset.NumberOfTubeRows - 1) * Dataset.TransverseTubePitch) / (2 * Tan(Dataset.TubeLayoutAngle))) + Dataset.FinOutsideDiameter
            Case 4, 5
                fXdBnW = (Dataset.TransverseTubePitch * Int(Dataset.TubePerBund / Dataset.NumberOfTubeRows)) + Dataset.TransverseTubePitch
                fYdBnH = (((Dataset.NumberOfTubeRows - 1) * Dataset.TransverseTubePitch) / (2 * Tan(Dataset.TubeLayoutAngle))) + Dataset.FinOutsideDiameter
        End Select

        fXdSfW = fXdBnW + (2 * Dataset.SingleSideFrameWidth)

        ' Frame height adds both row clearances and the rise across the drainage angle, taken over
        ' the tube length less the bundle height's share of that slope.
        fYdSfH = fYdBnH + Dataset.BundleToFirstTubeRowClearance + Dataset.BundleToLastTubeRowClearance + Abs(Sin(Dataset.DrainageAngle) * (Dataset.TubeLength - (fYdBnH * Abs(Sin(Dataset.DrainageAngle)))))

        ' Bundle coordinates coordinate 0,0,0 being Bottom left corner of the frames as displayed for 3D view Bottom left corner on the turbo cad Z,Y,X.

        'Left top frame                       '1
        fDfXcSf(1) = 0
        fDfYcSf(1) = 0
        fDfZcSf(1) = 0

        ' Tubes
        fDfXcBn(1) = fDfXcSf(1) + Dataset.SingleSideFrameWidth
        ' A drainage angle of zero or below raises the first row by the drop over the tube length,
        ' |sin(drain)*L|, and shifts Z by fYdBnH*sin(drain), which is not positive here. A
        ' positive angle needs only the row clearance. These offsets are rotated by the frame
        ' angle fAnSf.
        If Not (Sign(Dataset.DrainageAngle) > 0) Then
            fDfYcBn(1) = fDfYcSf(1) + ((Dataset.BundleToFirstTubeRowClearance + (Abs(Sin(Dataset.DrainageAngle) * Dataset.TubeLength))) * Cos(fAnSf))
            fDfZcBn(1) = fDfZcSf(1) + (fYdBnH * Sin(Dataset.DrainageAngle)) - ((Dataset.BundleToFirstTubeRowClearance + (Abs(Sin(Dataset.DrainageAngle) * Dataset.TubeLength))) * Sin(fAnSf))
        Else
            fDfYcBn(1) = fDfYcSf(1) + (Dataset.BundleToFirstTubeRowClearance * Cos(fAnSf))
            fDfZcBn(1) = fDfZcSf(1) - (Dataset.BundleToFirstTubeRowClearance * Sin(fAnSf))
        End If

        ' Right top frame                    '2
        fDfXcSf(2) = fXdSfW
        fDfXcBn(2) = fDfXcBn(1) + fXdBnW
        fDfYcSf(2) = 0
        fDfYcBn(2) = fDfYcBn(1)
        fDfZcSf(2) = 0
        fDfZcBn(2) = fDfZcBn(1)

        ' Tube length projected along the tube axis fAnTu1; sb_IHeaders reads these values to
        ' reach the far tube ends.
        fZdTuY = (Sin(fAnTu1) * Dataset.TubeLength)
        fZdTuZ = (Cos(fAnTu1) * Dataset.TubeLength)

        ' This change is against the drawing spec 6 23 04
        fZdSf = (Cos(Dataset.DrainageAngle) * Dataset.TubeLength) - Abs(Sin(Dataset.DrainageAngle) * fYdBnH)

        ' fZdSf is the tube length's run along the drainage angle less the bundle height's share
        ' of that slope; YdHd and ZdHd project it along the frame axis fAnSf.
        YdHd = Sin(fAnSf) * fZdSf
        ZdHd = Cos(fAnSf) * fZdSf

        ' Left frame (Bottom left) (3) clearance between header and tubes
        fDfXcSf(3) = 0
        ' For far-end corners 3 and 4, frame corners move by fZdSf along fAnSf, and bundle corners
        ' move by the tube length along fAnTu1.
        fDfXcBn(3) = fDfXcBn(1)
        fDfYcSf(3) = YdHd
        fDfYcBn(3) = fDfYcBn(1) + fZdTuY
        fDfZcSf(3) = ZdHd
        fDfZcBn(3) = fDfZcBn(1) + fZdTuZ

        'Right frame
        fDfXcSf(4) = fXdSfW
        fDfXcBn(4) = fDfXcBn(2)
        fDfYcSf(4) = fDfYcSf(3)
        fDfYcBn(4) = fDfYcBn(3)
        fDfZcSf(4) = fDfZcSf(3)
        fDfZcBn(4) = fDfZcBn(3)

        Dim YdInxtra As Single
        Dim YdBnXtra As Single

        ' Heights apply perpendicular to each axis as (cos, -sin) of its angle, so the upper
        ' corners lie fYdSfH above the frame's lower face and fYdBnH above the bundle's.
        YdInxtra = Cos(fAnSf) * fYdSfH
        YdBnXtra = Cos(fAnTu1) * fYdBnH

        Dim ZdInxtra As Single
        Dim ZdBnXtra As Single

        ZdInxtra = -Sin(fAnSf) * fYdSfH
        ZdBnXtra = -Sin(fAnTu1) * fYdBnH

        'Left frame
        fDfXcSf(5) = 0
        fDfXcBn(5) = fDfXcBn(1)
        fDfYcSf(5) = YdInxtra
        fDfYcBn(5) = fDfYcBn(1) + YdBnXtra
        fDfZcSf(5) = ZdInxtra
        fDfZcBn(5) = fDfZcBn(1) + ZdBnXtra

        'Right frame
        fDfXcSf(6) = fXdSfW
        fDfXcBn(6) = fDfXcBn(2)
        fDfYcSf(6) = YdInxtra
        fDfYcBn(6) = fDfYcBn(5)
        fDfZcSf(6) = ZdInxtra
        fDfZcBn(6) = fDfZcBn(5)

        'Left frame
        fDfXcSf(7) = 0
        fDfXcBn(7) = fDfXcBn(1)
        ' Corners 7 and 8 carry the upper corners to the far end, using the same length offsets as
        ' corners 3 and 4.
        fDfYcSf(7) = fDfYcSf(5) + YdHd
        fDfYcBn(7) = fDfYcBn(5) + fZdTuY
        fDfZcSf(7) = fDfZcSf(5) + ZdHd
        fDfZcBn(7) = fDfZcBn(5) + fZdTuZ

        'Right frame
        fDfXcSf(8) = fXdSfW
        fDfXcBn(8) = fDfXcBn(2)
        fDfYcSf(8) = fDfYcSf(7)
        fDfYcBn(8) = fDfYcBn(7)
        fDfZcSf(8) = fDfZcSf(7)
        fDfZcBn(8) = fDfZcBn(7)

    End Sub

#End Region

End Module
