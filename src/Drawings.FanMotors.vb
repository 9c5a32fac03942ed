' Draws the fan and motor symbols of every bay in the view named by sView: plan (XY), elevation
' (XZ) or section (ZY). Plan and elevation views step through the bays, working out each bay's X
' origin in the module field fXcSf1 and storing the bay number in mCurrentUnit. They then either
' call sb_FFanMCoords or, in elevation, draw the circles directly from the module offset tables
' fDfXcFm, fDfZcFm, fDfXcFa and fDfZcFa. The section view draws from the fixed fZcSf1/fYcSf1
' origin with no bay loop.
Imports DORLAZADrawUtils
Imports System.Math
Imports BelneLia.EDR.BusinessObjects.BusinessObjects.Dataset
Imports BelneLia.EDR.BusinessObjects.BusinessObjects
Imports BelneLia.EDR.BusinessObjects
Imports System.Reflection
Imports BelneLia.EDR.Drawing.Resources.Language

Partial Module Drawings

    Private Sub sb_MFanMotors(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset, ByRef sView As Object)
        Dim m As Short
        Dim i As Short
        Dim j As Short
        Dim lColor As Integer

        ' sView is compared as a string, so any value other than XY, XZ or ZY draws nothing.
        If sView = "XY" Then
            '******************************************
            '**** PLAN VIEW
            '******************************************
            '
            '**** FLOOR PLAN VIEW
            '
            ' *** Draw fans/motors
            For m = 1 To Dataset.NumberOfBaysPerUnit
                ' Each bay is offset by one bay pitch: the bundles' widths and gaps, minus the
                ' trailing bundle gap, plus the bay gap. For example, 2 bundles of width 1000 with
                ' a 50 bundle gap and a 200 bay gap give 2*1050-50+200 = 2250, so bay 3 starts at
                ' OriginOffsetX+4500.
                fXcSf1 = Dataset.OriginOffsetX + (m - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)

                ' Fans are visited from the last to the first, and each call gets the fan index j.
                For j = Dataset.NumberOfFansPerBay To 1 Step -1
                    mCurrentUnit = m
                    sb_FFanMCoords(Drawing, Dataset, "XY", fXcSf1, fYcSf1, j)
                Next
            Next
        ElseIf sView = "XZ" Then
            ' The elevation view draws fans only for this fan type when the motor is not below the
            ' fans.
            If Dataset.FanType = FanMotorType.CONE_INSIDE_PLENUM_NOZZLE1 And Not Dataset.MotorBelowFans Then
                ' The brush stays selected for all bays and is deleted only after both loops
                ' finish.
                lColor = Drawing.BrushCreate(lClFm)
                Drawing.ObjectSelect(lColor)
                For m = 1 To Dataset.NumberOfBaysPerUnit
                    ' With mSimplifyDrawing set, bays 3 and 4 use the grey pen instead of the
                    ' normal pen.
                    If mSimplifyDrawing And (m = 3 Or m = 4) Then
                        Drawing.ObjectSelect(hdcPenGrey)
                    Else
                        Drawing.ObjectSelect(hdcPen1)
                    End If
                    mCurrentUnit = m
                    fXcSf1 = Dataset.OriginOffsetX + (m - 1) * (Dataset.NumberOfBundlesPerBay * (fXdSfW + Dataset.BundleToBundleClearance) - Dataset.BundleToBundleClearance + Dataset.BayToBayClearance)
                    '
                    '**** ELEVATION VIEW
                    ' *** Draw fan/motors
                    For i = 1 To Dataset.NumberOfFansPerBay
                        Select Case Dataset.FanMotorOrientation
                            Case FanMotorOrientationtType.ONE_SIDE_90
                                ' Column 2 of the offset tables centres three concentric circles
                                ' scaled by the motor ratios, and column 1 places the shaft
                                ' circle.
                                Drawing.DrawEllipse(0, Dataset.FanMotorDiameter * Dataset.MotorDiameterRatio1 / 2.0F, Dataset.FanMotorDiameter * Dataset.MotorDiameterRatio1 / 2.0F, 0, 360, fXcSf1 + fDfXcFm(i, 2), fZcSf1 + fDfZcFm(i, 2))
                                Drawing.DrawEllipse(0, Dataset.FanMotorDiameter / 2.0F, Dataset.FanMotorDiameter / 2.0F, 0, 360, fXcSf1 + fDfXcFm(i, 2), fZcSf1 + fDfZcFm(i, 2))
                                Drawing.DrawEllipse(0, Dataset.FanMotorDiameter * Dataset.MotorDiameterRatio0 / 2.0F, Dataset.FanMotorDiameter * Dataset.MotorDiameterRatio0 / 2.0F, 0, 360, fXcSf1 + fDfXcFm(i, 2), fZcSf1 + fDfZcFm(i, 2))
                                Drawing.DrawEllipse(0, Dataset.FanMotorShaftDiameter / 2.0F, Dataset.FanMotorShaftDiameter / 2.0F, 0, 360, fXcSf1 + fDfXcFm(i, 1), fZcSf1 + fDfZcFm(i, 1))
                            Case FanMotorOrientationtType.TWO_OPPOSITE_180
                                ' This orientation passes the fan offsets fDfXcFa/fDfZcFa to the
                                ' shared routine instead of drawing circles here.
                                sb_FFanMCoords(Drawing, Dataset, "XZ", fXcSf1 + fDfXcFa(i), fZcSf1 + fDfZcFa(i), i)
                            Case FanMotorOrientationtType.FOUR_90
                                ' The same three concentric circles as ONE_SIDE_90 are drawn, but
                                ' with no shaft circle.
                                Drawing.DrawEllipse(0, Dataset.FanMotorDiameter * Dataset.MotorDiameterRatio0 / 2.0F, Dataset.FanMotorDiameter * Dataset.MotorDiameterRatio0 / 2.0F, 0, 360, fXcSf1 + fDfXcFm(i, 2), fZcSf1 + fDfZcFm(i, 2))
                                Drawing.DrawEllipse(0, Dataset.FanMotorDiameter / 2.0F, Dataset.FanMotorDiameter / 2.0F, 0, 360, fXcSf1 + fDfXcFm(i, 2), fZcSf1 + fDfZcFm(i, 2))
                                Drawing.DrawEllipse(0, Dataset.FanMotorDiameter * Dataset.MotorDiameterRatio1 / 2.0F, Dataset.FanMotorDiameter * Dataset.MotorDiameterRatio1 / 2.0F, 0, 360, fXcSf1 + fDfXcFm(i, 2), fZcSf1 + fDfZcFm(i, 2))
                        End Select
                    Next
                Next
                Drawing.ObjectDelete(lColor)
            End If
        ElseIf sView = "ZY" Then
            '**** SECTION VIEW
            For i = 1 To Dataset.NumberOfFansPerBay
                ' This view neither loops over bays nor updates mCurrentUnit.
                sb_FFanMCoords(Drawing, Dataset, "ZY", fZcSf1, fYcSf1, i)
            Next
        End If

    End Sub

End Module
