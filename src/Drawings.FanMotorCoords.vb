' Builds the side outline of a fan motor and its shaft as three 14-point polylines in local
' axial/radial coordinates: a centreline, an upper edge and a mirrored lower edge. It then maps
' them into the requested view and hands them to sb_FFanMDraw. Each view's transform overwrites
' the arrays in place, so every loop in a branch must finish before its draw call. Fan placement
' comes from fDfXcFm, fDfYcFm, fDfZcFm, fDfXcFa and fDfZcFa, indexed by fan number. The motor
' orientation and angle choose between a vertical-axis, straight-on, foreshortened or rotated
' drawing.
Imports ATVDrawUtils
Imports Infrastructure = AspenTech.EDR.Infrastructure.Interfaces
Imports System.Windows.Media

Partial Module Drawings

    ''' <summary>
    ''' This subprogram draws the geometry of a fan motor and its shaft in the selected view
    ''' </summary>
    ''' <param name="Drawing">A drawing class</param>
    ''' <param name="Dataset">The fan and motor data.</param>
    ''' <param name="sView">Selects which view is produced</param>
    ''' <param name="Xo">X offset of the drawing</param>
    ''' <param name="Yo">Y offset of the drawing</param>
    ''' <param name="i">the fan number</param>
    Private Sub sb_FFanMCoords(ByRef Drawing As ATVDrawUtils.EDRDraw,
                               ByRef Dataset As Dataset,
                               ByRef sView As Object,
                               ByRef Xo As Object,
                               ByRef Yo As Object,
                               ByRef i As Object)
        Dim MotorAngle As Single
        Dim VO, SO
        Dim Ym As Single
        Dim ps
        Dim j As Short
        ' 22/7 is about 3.1429, so each limit below of the form deg * fPi / 180 is that many
        ' degrees in radians; 1.5 gives about 0.0262.
        Dim fPi As Single = 22 / 7
        Dim HubTip(2, 14), YHubTip(2, 14) As Single

        ' The first fan and any fan numbered below NumberOfFansPerBay use FanMotorAngle0, and the
        ' rest use FanMotorAngle1. With 4 fans per bay, fans 1 to 3 take angle 0 and fans 4 and up
        ' take angle 1.
        If i = 1 Or i < Dataset.NumberOfFansPerBay Then
            MotorAngle = Dataset.FanMotorAngle0
        Else
            MotorAngle = Dataset.FanMotorAngle1
        End If

        'X-coords for Hub(0), tip(2) and template(1)
        HubTip(1, 1) = 0
        ' Axial stations along row 1 start with the shaft, from 0 to FanMotorShaftLength. The
        ' motor body follows over FanMotorLength, with corner and step positions set as fractions
        ' of that length: ratio0 measured from the shaft end and 1 minus ratio1 from the far end.
        ' Repeated stations give vertical steps in the outline. Column 0 is never filled, and
        ' points run from 1 to 14.
        HubTip(1, 2) = Dataset.FanMotorShaftLength
        HubTip(1, 3) = HubTip(1, 2)
        HubTip(1, 4) = HubTip(1, 3) + Dataset.FanMotorLength * Dataset.CornerRadiusRatio0
        HubTip(1, 5) = HubTip(1, 4)
        HubTip(1, 6) = HubTip(1, 2) + Dataset.FanMotorLength * Dataset.MotorLengthRatio0
        HubTip(1, 7) = HubTip(1, 6)
        HubTip(1, 8) = HubTip(1, 6)
        HubTip(1, 9) = HubTip(1, 2) + Dataset.FanMotorLength * (1 - Dataset.MotorLengthRatio1)
        HubTip(1, 10) = HubTip(1, 9)
        HubTip(1, 11) = HubTip(1, 9)
        HubTip(1, 12) = HubTip(1, 2) + Dataset.FanMotorLength * (1 - Dataset.CornerRadiusRatio1)
        HubTip(1, 13) = HubTip(1, 12)
        HubTip(1, 14) = HubTip(1, 2) + Dataset.FanMotorLength

        'Ycoords for Hub(0), tip(2) and template(1)
        YHubTip(1, 1) = Dataset.FanMotorShaftDiameter / 2
        ' Row 1 Y values are radii. Points 1-2 use the shaft half-diameter, and the rest use the
        ' motor half-diameter scaled by the diameter ratios. For corner points, the corner radius
        ' (a fraction of motor length) is subtracted to inset them.
        YHubTip(1, 2) = YHubTip(1, 1)
        YHubTip(1, 3) = Dataset.MotorDiameterRatio0 * Dataset.FanMotorDiameter / 2 - Dataset.CornerRadiusRatio0 * Dataset.FanMotorLength
        YHubTip(1, 4) = YHubTip(1, 3)
        YHubTip(1, 5) = Dataset.MotorDiameterRatio0 * Dataset.FanMotorDiameter / 2
        YHubTip(1, 6) = YHubTip(1, 3)
        YHubTip(1, 7) = YHubTip(1, 5)
        YHubTip(1, 8) = Dataset.FanMotorDiameter / 2
        YHubTip(1, 9) = Dataset.MotorDiameterRatio1 * Dataset.FanMotorDiameter / 2 - Dataset.CornerRadiusRatio1 * Dataset.FanMotorLength
        YHubTip(1, 10) = YHubTip(1, 8)
        YHubTip(1, 11) = Dataset.MotorDiameterRatio1 * Dataset.FanMotorDiameter / 2
        YHubTip(1, 12) = YHubTip(1, 9)
        YHubTip(1, 13) = YHubTip(1, 11)
        YHubTip(1, 14) = YHubTip(1, 9)
        ' Row 0 becomes the centreline at radius 0 and row 2 mirrors row 1 below the axis, so all
        ' three rows share the same axial stations.
        For j = 1 To 14
            HubTip(0, j) = HubTip(1, j)
            HubTip(2, j) = HubTip(1, j)
            YHubTip(0, j) = 0
            YHubTip(2, j) = -YHubTip(1, j)
        Next j
        Select Case sView
            Case "XY"
                '******************************************************************************
                'Draw drive end view for ALL forced draft fans
                '******************************************************************************
                Ym = 1
                ' Orientations 0 and 2 draw the motor with its axis vertical: radial values go to
                ' X and axial values go to Y. Ym = -1 for orientation 0 sends the motor below the
                ' fan centre. For example, a point 10 along the axis lands at fDfYcFm - 10 + Yo
                ' instead of +10.
                If Dataset.FanMotorOrientation = 0 Or Dataset.FanMotorOrientation = 2 Then
                    If Dataset.FanMotorOrientation = 0 Then Ym = -1
                    For ps = 0 To 2
                        For j = 1 To 14
                            ' VO and SO keep the original pair because both array cells are
                            ' overwritten in the same pass.
                            VO = HubTip(ps, j)
                            SO = YHubTip(ps, j)
                            HubTip(ps, j) = SO + fDfXcFm(i, 1) + Xo
                            YHubTip(ps, j) = Ym * VO + fDfYcFm(i, 1) + Yo
                        Next j
                    Next ps
                    sb_FFanMDraw(Drawing, Dataset, HubTip, YHubTip, 0)
                Else
                    VO = 1
                    ' Otherwise the axis is horizontal. Within 1.5 degrees of 0 (or 360) or 180,
                    ' it is drawn at full length along X. Near 180, VO = -1 flips the axial values
                    ' to point the other way.
                    If MotorAngle < 1.5 * fPi / 180 Or MotorAngle > 358.5 * fPi / 180 Or (MotorAngle > 178.5 * fPi / 180 And MotorAngle < 181.5 * fPi / 180) Then
                        If MotorAngle > 178.5 * fPi / 180 And MotorAngle < 181.5 * fPi / 180 Then VO = -1
                        For ps = 0 To 2
                            For j = 1 To 14
                                HubTip(ps, j) = VO * HubTip(ps, j) + fDfXcFm(i, 1) + Xo
                                YHubTip(ps, j) = YHubTip(ps, j) + fDfYcFm(i, 1) + Yo
                            Next j
                        Next ps
                        sb_FFanMDraw(Drawing, Dataset, HubTip, YHubTip, 0)
                    Else
                        ' At other angles the axial values are shifted by HorizontalFanShafts and
                        ' foreshortened by cos(MotorAngle). For example, at 60 degrees a point 10
                        ' along the axis projects to about 5 plus half of HorizontalFanShafts.
                        ' This case passes MotorAngle to sb_FFanMDraw, while the straight-on cases
                        ' pass 0.
                        For ps = 0 To 2
                            For j = 1 To 14
                                HubTip(ps, j) = (HubTip(ps, j) + Dataset.HorizontalFanShafts) * Math.Cos(MotorAngle)
                            Next j
                        Next ps
                        ' This case takes its horizontal position from fDfXcFa rather than
                        ' fDfXcFm.
                        For ps = 0 To 2
                            For j = 1 To 14
                                HubTip(ps, j) = HubTip(ps, j) + fDfXcFa(i) + Xo
                                YHubTip(ps, j) = YHubTip(ps, j) + fDfYcFm(i, 1) + Yo
                            Next j
                        Next ps
                        sb_FFanMDraw(Drawing, Dataset, HubTip, YHubTip, MotorAngle)
                    End If
                End If
            Case "XZ"
                '******************************************************************************
                'Send a WEST view for EDF only
                '******************************************************************************
                If Dataset.FanMotorOrientation = 1 Then
                    ' Only orientation 1 draws anything in this view. The shift by
                    ' HorizontalFanShafts is applied before the optional rotation below.
                    For ps = 0 To 2
                        For j = 1 To 14
                            HubTip(ps, j) = HubTip(ps, j) + Dataset.HorizontalFanShafts
                        Next j
                    Next ps
                    ' Rotation is skipped below half a degree, which is about 0.0087 rad with this
                    ' fPi.
                    If MotorAngle > 0.5 * fPi / 180 Then
                        For ps = 0 To 2
                            For j = 1 To 14
                                sb_FRotateCoords(HubTip(ps, j), YHubTip(ps, j), MotorAngle)
                            Next j
                        Next ps
                    End If
                    ' Only Xo and Yo are added here, with no per-fan centre offset.
                    For ps = 0 To 2
                        For j = 1 To 14
                            HubTip(ps, j) = HubTip(ps, j) + Xo
                            YHubTip(ps, j) = YHubTip(ps, j) + Yo
                        Next j
                    Next ps
                    sb_FFanMDraw(Drawing, Dataset, HubTip, YHubTip, 0)
                End If
            Case "ZY"
                '******************************************************************************
                'Send a north view
                '******************************************************************************
                Ym = 1
                ' This uses the same vertical-axis mapping as the XY view, with fDfZcFm supplying
                ' the horizontal position.
                If Dataset.FanMotorOrientation = 0 Or Dataset.FanMotorOrientation = 2 Then
                    If Dataset.FanMotorOrientation = 0 Then Ym = -1
                    For ps = 0 To 2
                        For j = 1 To 14
                            VO = HubTip(ps, j)
                            SO = YHubTip(ps, j)
                            HubTip(ps, j) = SO + fDfZcFm(i, 1) + Xo
                            YHubTip(ps, j) = Ym * VO + fDfYcFm(i, 1) + Yo
                        Next j
                    Next ps
                    sb_FFanMDraw(Drawing, Dataset, HubTip, YHubTip, 0)
                Else
                    VO = 1
                    ' For horizontal motors in this view, the axis is drawn at full length near 90
                    ' or 270 degrees, which is about 1.545 to 1.598 rad for the first window. Near
                    ' 270, VO = -1 flips the axial direction.
                    If (MotorAngle > 88.5 * fPi / 180 And MotorAngle < 91.5 * fPi / 180) Or (MotorAngle > 268.5 * fPi / 180 And MotorAngle < 271.5 * fPi / 180) Then
                        If MotorAngle > 268.5 * fPi / 180 And MotorAngle < 271.5 * fPi / 180 Then VO = -1
                        For ps = 0 To 2
                            For j = 1 To 14
                                HubTip(ps, j) = VO * HubTip(ps, j) + fDfZcFm(i, 1) + Xo
                                YHubTip(ps, j) = YHubTip(ps, j) + fDfYcFm(i, 1) + Yo
                            Next j
                        Next ps
                        sb_FFanMDraw(Drawing, Dataset, HubTip, YHubTip, 0)
                    Else
                        ' Other angles are turned back by a quarter turn, wrapping when below 90
                        ' degrees, so the cosine below gives the projection for this view. For
                        ' example, 45 degrees becomes 315 with a cosine of about 0.707, and 120
                        ' becomes 30 with about 0.866. sb_FFanMDraw also receives this adjusted
                        ' angle.
                        If MotorAngle < fPi / 2 Then
                            MotorAngle = MotorAngle + 3 * fPi / 2
                        Else
                            MotorAngle = MotorAngle - fPi / 2
                        End If
                        For ps = 0 To 2
                            For j = 1 To 14
                                HubTip(ps, j) = (HubTip(ps, j) + Dataset.HorizontalFanShafts) * Math.Cos(MotorAngle)
                            Next j
                        Next ps
                        For ps = 0 To 2
                            For j = 1 To 14
                                ' This case takes its horizontal position from fDfZcFa rather than
                                ' fDfZcFm.
                                HubTip(ps, j) = HubTip(ps, j) + fDfZcFa(i) + Xo
                                YHubTip(ps, j) = YHubTip(ps, j) + fDfYcFm(i, 1) + Yo
                            Next j
                        Next ps
                        sb_FFanMDraw(Drawing, Dataset, HubTip, YHubTip, MotorAngle)
                    End If
                End If
        End Select
    End Sub

End Module
