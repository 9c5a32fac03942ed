Option Strict Off
Option Explicit On

Imports ATVDrawUtils
Imports System.Math
Imports ATVCommonCheck.RoundOff
Imports AspenTech.Utilities
Imports AspenTech.EDR.Drawing
Imports System.Windows.Controls

Partial Module Drawings
	'	Common variables

	'Painting variables


	''' <summary>
	''' Must run after sb_IFanEntry, because fan type 1 reads fDfYcFe(1) for the leg tops.
	''' </summary>
	Private Sub sb_ISupport(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset)
		'******************************************************************************************
		'Name:						sb_ISupport
		'
		'Purpose:					This subroutine computes the location of the legs to be drawn
		'							from the location of the plena and the sideframes.
		'
		'Calling Parameters:		Drawing.  	Drawing object in question. 
		'							Dataset  	Dataset that describes this ACC.
		'
		'Common Input Parameters:	Dataset.PlenumType 		Plenum type.
		'							Dataset.SideFrameAngle 	Side frame angle.
		'
		'							fAnSf 					Angle of the sideframe with the horizontal
		'							fDfYcFe 				y component of the fan entry centre
		'
		'							fDfXcPn(1)  			x component of top and... Dimension
		'							fDfXcPn(4)       		x comp of bottom fan ring 
		'							fDfYcPn(1)  			y component of corresponding
		'							fDfYcPn(4)       		inner edges of plenum 
		'							fDfZcPn(1)  			z component of top and...Dimension
		'							fDfZcPn(4)       		z comp of bottom fan ring
		'
		'							fDfXcSf(1)  			x component of the sideframes. 
		'							fDfXcSf(nSfP)        	Dimension array for nSfP + 1 points
		'							fDfYcSf(1)  			y component of the sideframes.
		'							fDfYcSf(nSfP)        	Dimension array for nSfP + 1 points
		'							fDfZcSf(1)  			z component of the sideframes.
		'							fDfZcSf(nSfP)        	Dimension array for nSfP + 1 points
		'
		'Common Output Parameters:	fDfXcLg(1,1)  			x component of the legs in bay 1
		'							fDfXcLg(nLgs,1)  		Array should be dimensioned nLgs + 1
		'													by nLgP + 1 points
		'							fDfXcLg(1,nLgP)  		x comp of the legs at each plenum leg
		'							fDfXcLg(nLgs,nLgP)		location in that bay.
		'							fDfYcLg(1,1)  			y component of the legs in bay 1
		'							fDfYcLg(nLgs,1)  		Array should be dimensioned nLgs + 1
		'													by nLgP + 1 points
		'							fDfYcLg(1,nLgP)  		y comp of the legs at each plenum leg
		'							fDfYcLg(nLgs,nLgP)		location in that bay.
		'							fDfZcLg(1,1)  			z component of the legs in bay 1
		'							fDfZcLg(nLgs,1)  		Array should be dimensioned nLgs + 1
		'													by nLgP + 1 points
		'							fDfZcLg(1,nLgP)  		z comp of the legs at each plenum leg
		'							fDfZcLg(nLgs,nLgP)		location in that bay.
		'
		'Subroutines called:		none
		'
		'Called by:					sb_DrawOneTopViewACC
		'                           sb_DrawSpaceTopViewACC
		'
		'Revision History:			Added timestamps, cosmetic code cleanup
		'							Also added transition plenum sideframe logic
		'******************************************************************************************
		'
		Dim fDyLgPn As Single
		Dim sMsg, sTitle As String
		Dim fPi As Single = 3.142857

		' Dataset is changed in place, so the fallback to a box plenum persists. The rest of this
		' routine then takes the box branches, and later calls do not show the message again.
		If Dataset.PlenumType = 2 Then
			' The tolerance is 0.1 * 3.142857 / 180, about 0.00175 radians, so SideFrameAngle is
			' taken in radians.
			If Dataset.SideFrameAngle < -0.1 * fPi / 180 Or Dataset.SideFrameAngle > 0.1 * fPi / 180 Then
				sMsg = "Transition plena have not been implemented" & vbCr & "for sideframe angles other than 0 deg." & vbCr & "Box plena will be drawn."
				sTitle = "Aspen EDR"
				MsgBox(sMsg, MsgBoxStyle.Exclamation, sTitle)
				Dataset.PlenumType = 1
			End If
		End If

		If Dataset.FanType = 1 Then
			' Leg tops end up at fDfYcFe(1) - FanEntryDiameterRatio * FanDiameter, shifted by each
			' corner's plenum y. For example, entry y 100, ratio 0.075 and diameter 2000 give -50
			' for corner 1.
			fDyLgPn = fDfYcPn(1) - fDfYcFe(1) + Dataset.FanEntryDiameterRatio * Dataset.FanDiameter
			' Each leg is a box of 8 points. Odd points sit at the inner x and even points at x +
			' width. Points 1, 2, 5 and 6 share one z, and 3, 4, 7 and 8 sit one depth further on.
			' Points 1 to 4 are the lower y and 5 to 8 the upper y.
			fDfXcLg(1, 1) = fDfXcPn(1) + Dataset.LegsToPlenumClearance
			fDfXcLg(2, 1) = fDfXcLg(1, 1) + Dataset.CornerSupportLegWidth
			fDfXcLg(3, 1) = fDfXcLg(1, 1)
			fDfXcLg(4, 1) = fDfXcLg(2, 1)
			fDfXcLg(5, 1) = fDfXcLg(1, 1)
			fDfXcLg(6, 1) = fDfXcLg(2, 1)
			fDfXcLg(7, 1) = fDfXcLg(1, 1)
			fDfXcLg(8, 1) = fDfXcLg(2, 1)
			fDfYcLg(1, 1) = fDfYcPn(1) - fDyLgPn
			fDfYcLg(2, 1) = fDfYcLg(1, 1)
			fDfYcLg(3, 1) = fDfYcLg(1, 1)
			fDfYcLg(4, 1) = fDfYcLg(1, 1)
			' A box plenum puts the upper leg ends level with the plenum corner.
			If Dataset.PlenumType = 1 Then
				fDfYcLg(5, 1) = fDfYcPn(1)
				fDfYcLg(6, 1) = fDfYcLg(5, 1)
				fDfYcLg(7, 1) = fDfYcLg(5, 1)
				fDfYcLg(8, 1) = fDfYcLg(5, 1)
			Else
				' A transition plenum follows the sideframe slope. With clearance 100 and
				' Tan(fAnSf) = 0.1, point 5 is 10 above fDfYcSf(1), and point 7 adds depth * 0.1
				' more.
				fDfYcLg(5, 1) = fDfYcSf(1) + Dataset.LegsToPlenumEndsClearance * Tan(fAnSf)
				fDfYcLg(6, 1) = fDfYcLg(5, 1)
				fDfYcLg(7, 1) = fDfYcLg(5, 1) + Dataset.CornerSupportLegDepth * Tan(fAnSf)
				fDfYcLg(8, 1) = fDfYcLg(7, 1)
			End If
			fDfZcLg(1, 1) = fDfZcPn(1) + Dataset.LegsToPlenumEndsClearance
			fDfZcLg(2, 1) = fDfZcLg(1, 1)
			fDfZcLg(3, 1) = fDfZcLg(1, 1) + Dataset.CornerSupportLegDepth
			fDfZcLg(4, 1) = fDfZcLg(3, 1)
			fDfZcLg(5, 1) = fDfZcLg(1, 1)
			fDfZcLg(6, 1) = fDfZcLg(5, 1)
			fDfZcLg(7, 1) = fDfZcLg(3, 1)
			fDfZcLg(8, 1) = fDfZcLg(7, 1)
			' Corners 2 and 4 sit inside the opposite x edge, so width and clearance are both
			' subtracted.
			fDfXcLg(1, 2) = fDfXcPn(2) - Dataset.LegsToPlenumClearance - Dataset.CornerSupportLegWidth
			fDfXcLg(2, 2) = fDfXcPn(2) - Dataset.LegsToPlenumClearance
			fDfXcLg(3, 2) = fDfXcLg(1, 2)
			fDfXcLg(4, 2) = fDfXcLg(2, 2)
			fDfXcLg(5, 2) = fDfXcLg(1, 2)
			fDfXcLg(6, 2) = fDfXcLg(2, 2)
			fDfXcLg(7, 2) = fDfXcLg(1, 2)
			fDfXcLg(8, 2) = fDfXcLg(2, 2)
			fDfYcLg(1, 2) = fDfYcPn(2) - fDyLgPn
			fDfYcLg(2, 2) = fDfYcLg(1, 2)
			fDfYcLg(3, 2) = fDfYcLg(1, 2)
			fDfYcLg(4, 2) = fDfYcLg(1, 2)
			' Corner 2 lies at the same z end as corner 1, so it reuses its sloped upper y.
			fDfYcLg(5, 2) = fDfYcLg(5, 1)
			fDfYcLg(6, 2) = fDfYcLg(5, 2)
			fDfYcLg(7, 2) = fDfYcLg(7, 1)
			fDfYcLg(8, 2) = fDfYcLg(7, 2)
			fDfZcLg(1, 2) = fDfZcPn(2) + Dataset.LegsToPlenumEndsClearance
			fDfZcLg(2, 2) = fDfZcLg(1, 2)
			fDfZcLg(3, 2) = fDfZcLg(1, 2) + Dataset.CornerSupportLegDepth
			fDfZcLg(4, 2) = fDfZcLg(3, 2)
			fDfZcLg(5, 2) = fDfZcLg(1, 2)
			fDfZcLg(6, 2) = fDfZcLg(5, 2)
			fDfZcLg(7, 2) = fDfZcLg(3, 2)
			fDfZcLg(8, 2) = fDfZcLg(7, 2)
			fDfXcLg(1, 3) = fDfXcPn(3) + Dataset.LegsToPlenumClearance
			fDfXcLg(2, 3) = fDfXcLg(1, 3) + Dataset.CornerSupportLegWidth
			fDfXcLg(3, 3) = fDfXcLg(1, 3)
			fDfXcLg(4, 3) = fDfXcLg(2, 3)
			fDfXcLg(5, 3) = fDfXcLg(1, 3)
			fDfXcLg(6, 3) = fDfXcLg(2, 3)
			fDfXcLg(7, 3) = fDfXcLg(1, 3)
			fDfXcLg(8, 3) = fDfXcLg(2, 3)
			fDfYcLg(1, 3) = fDfYcPn(3) - fDyLgPn
			fDfYcLg(2, 3) = fDfYcLg(1, 3)
			fDfYcLg(3, 3) = fDfYcLg(1, 3)
			fDfYcLg(4, 3) = fDfYcLg(1, 3)
			If Dataset.PlenumType = 1 Then
				fDfYcLg(5, 3) = fDfYcPn(3)
				fDfYcLg(6, 3) = fDfYcLg(5, 3)
				fDfYcLg(7, 3) = fDfYcLg(5, 3)
				fDfYcLg(8, 3) = fDfYcLg(5, 3)
			Else
				' At the far end the slope is measured back from fDfYcSf(3), by depth plus
				' clearance for point 5 and by clearance alone for point 7.
				fDfYcLg(5, 3) = fDfYcSf(3) - (Dataset.CornerSupportLegDepth + Dataset.LegsToPlenumEndsClearance) * Tan(fAnSf)
				fDfYcLg(6, 3) = fDfYcLg(5, 3)
				fDfYcLg(7, 3) = fDfYcSf(3) - Dataset.LegsToPlenumEndsClearance * Tan(fAnSf)
				fDfYcLg(8, 3) = fDfYcLg(7, 3)
			End If
			' Far-end legs are set inside the plenum end by both depth and clearance, mirroring
			' corners 1 and 2.
			fDfZcLg(1, 3) = fDfZcPn(3) - Dataset.CornerSupportLegDepth - Dataset.LegsToPlenumEndsClearance
			fDfZcLg(2, 3) = fDfZcLg(1, 3)
			fDfZcLg(3, 3) = fDfZcPn(3) - Dataset.LegsToPlenumEndsClearance
			fDfZcLg(4, 3) = fDfZcLg(3, 3)
			fDfZcLg(5, 3) = fDfZcLg(1, 3)
			fDfZcLg(6, 3) = fDfZcLg(5, 3)
			fDfZcLg(7, 3) = fDfZcLg(3, 3)
			fDfZcLg(8, 3) = fDfZcLg(7, 3)
			fDfXcLg(1, 4) = fDfXcPn(4) - Dataset.LegsToPlenumClearance - Dataset.CornerSupportLegWidth
			fDfXcLg(2, 4) = fDfXcPn(4) - Dataset.LegsToPlenumClearance
			fDfXcLg(3, 4) = fDfXcLg(1, 4)
			fDfXcLg(4, 4) = fDfXcLg(2, 4)
			fDfXcLg(5, 4) = fDfXcLg(1, 4)
			fDfXcLg(6, 4) = fDfXcLg(2, 4)
			fDfXcLg(7, 4) = fDfXcLg(1, 4)
			fDfXcLg(8, 4) = fDfXcLg(2, 4)
			fDfYcLg(1, 4) = fDfYcPn(4) - fDyLgPn
			fDfYcLg(2, 4) = fDfYcLg(1, 4)
			fDfYcLg(3, 4) = fDfYcLg(1, 4)
			fDfYcLg(4, 4) = fDfYcLg(1, 4)
			fDfYcLg(5, 4) = fDfYcLg(5, 3)
			fDfYcLg(6, 4) = fDfYcLg(5, 4)
			fDfYcLg(7, 4) = fDfYcLg(7, 3)
			fDfYcLg(8, 4) = fDfYcLg(7, 4)
			fDfZcLg(1, 4) = fDfZcPn(4) - Dataset.CornerSupportLegDepth - Dataset.LegsToPlenumEndsClearance
			fDfZcLg(2, 4) = fDfZcLg(1, 4)
			fDfZcLg(3, 4) = fDfZcPn(4) - Dataset.LegsToPlenumEndsClearance
			fDfZcLg(4, 4) = fDfZcLg(3, 4)
			fDfZcLg(5, 4) = fDfZcLg(1, 4)
			fDfZcLg(6, 4) = fDfZcLg(5, 4)
			fDfZcLg(7, 4) = fDfZcLg(3, 4)
			fDfZcLg(8, 4) = fDfZcLg(7, 4)
		ElseIf Dataset.FanType = 2 Then
			' All four legs take one lower y. It comes from sideframe point 3 when the angle is
			' below about -0.1 degree, and from point 1 otherwise.
			If fAnSf < -0.1 * fPi / 180 Then
				fDfYcLg(1, 1) = fDfYcSf(3) - Dataset.FanEntryDiameterRatio * Dataset.FanDiameter
			Else
				fDfYcLg(1, 1) = fDfYcSf(1) - Dataset.FanEntryDiameterRatio * Dataset.FanDiameter
			End If
			fDfXcLg(1, 1) = fDfXcSf(1) + Dataset.LegsToPlenumClearance
			fDfXcLg(2, 1) = fDfXcLg(1, 1) + Dataset.CornerSupportLegWidth
			fDfXcLg(3, 1) = fDfXcLg(1, 1)
			fDfXcLg(4, 1) = fDfXcLg(2, 1)
			fDfXcLg(5, 1) = fDfXcLg(1, 1)
			fDfXcLg(6, 1) = fDfXcLg(2, 1)
			fDfXcLg(7, 1) = fDfXcLg(1, 1)
			fDfXcLg(8, 1) = fDfXcLg(2, 1)
			fDfYcLg(2, 1) = fDfYcLg(1, 1)
			fDfYcLg(3, 1) = fDfYcLg(1, 1)
			fDfYcLg(4, 1) = fDfYcLg(1, 1)
			fDfYcLg(5, 1) = fDfYcSf(1) + Dataset.LegsToPlenumEndsClearance * Tan(fAnSf)
			fDfYcLg(6, 1) = fDfYcLg(5, 1)
			fDfYcLg(7, 1) = fDfYcLg(5, 1) + Dataset.CornerSupportLegDepth * Tan(fAnSf)
			fDfYcLg(8, 1) = fDfYcLg(7, 1)
			fDfZcLg(1, 1) = fDfZcSf(1) + Dataset.LegsToPlenumEndsClearance
			fDfZcLg(2, 1) = fDfZcLg(1, 1)
			fDfZcLg(3, 1) = fDfZcLg(1, 1) + Dataset.CornerSupportLegDepth
			fDfZcLg(4, 1) = fDfZcLg(3, 1)
			fDfZcLg(5, 1) = fDfZcLg(1, 1)
			fDfZcLg(6, 1) = fDfZcLg(5, 1)
			fDfZcLg(7, 1) = fDfZcLg(3, 1)
			fDfZcLg(8, 1) = fDfZcLg(7, 1)
			' This x is measured from 0 rather than from a sideframe point. For example, 2 bundles
			' of fXdSfW 3000 with a 50 gap, less width 200 and clearance 25, give 5825.
			fDfXcLg(1, 2) = Dataset.NumberOfBundlesPerBay * fXdSfW + Dataset.BundleToBundleClearance * (Dataset.NumberOfBundlesPerBay - 1) - Dataset.CornerSupportLegWidth - Dataset.LegsToPlenumClearance
			fDfXcLg(2, 2) = fDfXcLg(1, 2) + Dataset.CornerSupportLegWidth
			fDfXcLg(3, 2) = fDfXcLg(1, 2)
			fDfXcLg(4, 2) = fDfXcLg(2, 2)
			fDfXcLg(5, 2) = fDfXcLg(1, 2)
			fDfXcLg(6, 2) = fDfXcLg(2, 2)
			fDfXcLg(7, 2) = fDfXcLg(1, 2)
			fDfXcLg(8, 2) = fDfXcLg(2, 2)
			fDfYcLg(1, 2) = fDfYcLg(1, 1)
			fDfYcLg(2, 2) = fDfYcLg(1, 2)
			fDfYcLg(3, 2) = fDfYcLg(1, 2)
			fDfYcLg(4, 2) = fDfYcLg(1, 2)
			fDfYcLg(5, 2) = fDfYcLg(5, 1)
			fDfYcLg(6, 2) = fDfYcLg(5, 2)
			fDfYcLg(7, 2) = fDfYcLg(7, 1)
			fDfYcLg(8, 2) = fDfYcLg(7, 2)
			fDfZcLg(1, 2) = fDfZcLg(1, 1)
			fDfZcLg(2, 2) = fDfZcLg(1, 2)
			fDfZcLg(3, 2) = fDfZcLg(3, 1)
			fDfZcLg(4, 2) = fDfZcLg(3, 2)
			fDfZcLg(5, 2) = fDfZcLg(1, 2)
			fDfZcLg(6, 2) = fDfZcLg(5, 2)
			fDfZcLg(7, 2) = fDfZcLg(3, 2)
			fDfZcLg(8, 2) = fDfZcLg(7, 2)
			fDfXcLg(1, 3) = fDfXcSf(3) + Dataset.LegsToPlenumClearance
			fDfXcLg(2, 3) = fDfXcLg(1, 3) + Dataset.CornerSupportLegWidth
			fDfXcLg(3, 3) = fDfXcLg(1, 3)
			fDfXcLg(4, 3) = fDfXcLg(2, 3)
			fDfXcLg(5, 3) = fDfXcLg(1, 3)
			fDfXcLg(6, 3) = fDfXcLg(2, 3)
			fDfXcLg(7, 3) = fDfXcLg(1, 3)
			fDfXcLg(8, 3) = fDfXcLg(2, 3)
			fDfYcLg(1, 3) = fDfYcLg(1, 1)
			fDfYcLg(2, 3) = fDfYcLg(1, 3)
			fDfYcLg(3, 3) = fDfYcLg(1, 3)
			fDfYcLg(4, 3) = fDfYcLg(1, 3)
			fDfYcLg(5, 3) = fDfYcSf(3) - (Dataset.CornerSupportLegDepth + Dataset.LegsToPlenumEndsClearance) * Tan(fAnSf)
			fDfYcLg(6, 3) = fDfYcLg(5, 3)
			fDfYcLg(7, 3) = fDfYcSf(3) - Dataset.LegsToPlenumEndsClearance * Tan(fAnSf)
			fDfYcLg(8, 3) = fDfYcLg(7, 3)
			fDfZcLg(1, 3) = fDfZcSf(3) - Dataset.CornerSupportLegDepth - Dataset.LegsToPlenumEndsClearance
			fDfZcLg(2, 3) = fDfZcLg(1, 3)
			fDfZcLg(3, 3) = fDfZcSf(3) - Dataset.LegsToPlenumEndsClearance
			fDfZcLg(4, 3) = fDfZcLg(3, 3)
			fDfZcLg(5, 3) = fDfZcLg(1, 3)
			fDfZcLg(6, 3) = fDfZcLg(5, 3)
			fDfZcLg(7, 3) = fDfZcLg(3, 3)
			fDfZcLg(8, 3) = fDfZcLg(7, 3)
			' Corner 4 shares the x of corner 2, and corner 3 the x of corner 1.
			fDfXcLg(1, 4) = fDfXcLg(1, 2)
			fDfXcLg(2, 4) = fDfXcLg(2, 2)
			fDfXcLg(3, 4) = fDfXcLg(1, 4)
			fDfXcLg(4, 4) = fDfXcLg(2, 4)
			fDfXcLg(5, 4) = fDfXcLg(1, 4)
			fDfXcLg(6, 4) = fDfXcLg(2, 4)
			fDfXcLg(7, 4) = fDfXcLg(1, 4)
			fDfXcLg(8, 4) = fDfXcLg(2, 4)
			fDfYcLg(1, 4) = fDfYcLg(1, 1)
			fDfYcLg(2, 4) = fDfYcLg(1, 1)
			fDfYcLg(3, 4) = fDfYcLg(1, 1)
			fDfYcLg(4, 4) = fDfYcLg(1, 1)
			fDfYcLg(5, 4) = fDfYcLg(5, 3)
			fDfYcLg(6, 4) = fDfYcLg(5, 4)
			fDfYcLg(7, 4) = fDfYcLg(7, 3)
			fDfYcLg(8, 4) = fDfYcLg(7, 4)
			fDfZcLg(1, 4) = fDfZcLg(1, 3)
			fDfZcLg(2, 4) = fDfZcLg(1, 4)
			fDfZcLg(3, 4) = fDfZcLg(3, 3)
			fDfZcLg(4, 4) = fDfZcLg(3, 4)
			fDfZcLg(5, 4) = fDfZcLg(1, 4)
			fDfZcLg(6, 4) = fDfZcLg(1, 4)
			fDfZcLg(7, 4) = fDfZcLg(3, 4)
			fDfZcLg(8, 4) = fDfZcLg(3, 4)
		End If
	End Sub												'end of module sb_ISupport

	''' <summary>
	''' Must run after sb_IFanEntry, which sets the fan centres read here. For fan type 3, and for
	''' fan numbers not covered by the loop, the motor points keep their earlier values.
	''' </summary>
	Private Sub sb_IFanMotors(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset)
		'******************************************************************************************
		'Name:						sb_IFanMotors 
		'
		'Purpose:					This subroutine defines the points that the fan motor must
		'							go through so that the fan motors can be drawn.
		'
		'Calling Parameters:		Drawing.  				Drawing object in question. 
		'							Dataset  				Dataset that describes this ACC.
		'
		'							Dataset.FanType 	   			Fan type; no motors are computed for type 3.
		'							Dataset.MotorBelowFans 			Flag: False if the motor is above the fan, True if below the fan.
		'							Dataset.FanMotorLength 			Length of the motor to be drawn.
		'							Dataset.FanMotorShaftLength 	Length of the fan shaft to be drawn.
		'							Dataset.FanMotorAngle0 			Angle of the motor of the inner fans.
		'							Dataset.FanMotorAngle1 			Angle of the motor of the last fan.
		'							Dataset.FanMotorOrientation 	0: down, 1: horizontal, 2: up.
		'							Dataset.NumberOfFansPerBay 		Number of fans. 
		'
		'							fDfXcFa(1)  			x component of the fan centre at fan number 1.
		'							fDfXcFa(nFns)  			nFns + 1 
		'							fDfYcFa(1)  			y component of the fan centre at fan number 1.
		'							fDfYcFa(nFns)  			nFns + 1 
		'							fDfZcFa(nFns)  			nFns + 1 
		'
		'Common Output Parameters:	fDfXcFm(i,j), fDfYcFm(i,j), fDfZcFm(i,j)  Location of the fan motor in each fan. 
		'							i: Fan serial number.
		'							j: Point serial number.
		'
		'Subroutines called:		none
		'
		'Called by:					sb_DrawOneTopViewACC
		'                           sb_DrawSpaceTopViewACC
		'
		'Revision History:			Added timestamps, cosmetic code cleanup
		'******************************************************************************************
		If Not (Dataset.FanType = 3) Then
			Dim i As Short
			For i = 1 To Dataset.NumberOfFansPerBay
				' With one fan per bay, i = 1 is also the last fan and takes FanMotorAngle0 here.
				If i = 1 Or i < Dataset.NumberOfFansPerBay Then
					' Point 1 is moved off the fan centre in the x-z plane, in the direction of
					' the angle. The angles are in radians, as read by Cos and Sin.
					fDfXcFm(i, 1) = fDfXcFa(i) + Dataset.HorizontalFanShafts * Cos(Dataset.FanMotorAngle0)
					fDfZcFm(i, 1) = fDfZcFa(i) + Dataset.HorizontalFanShafts * Sin(Dataset.FanMotorAngle0)
				Else
					fDfXcFm(i, 1) = fDfXcFa(i) + Dataset.HorizontalFanShafts * Cos(Dataset.FanMotorAngle1)
					fDfZcFm(i, 1) = fDfZcFa(i) + Dataset.HorizontalFanShafts * Sin(Dataset.FanMotorAngle1)
				End If
				' The shaft start is raised or lowered by DistanceFanShaftFromCentre depending on
				' MotorBelowFans.
				If Not Dataset.MotorBelowFans Then
					fDfYcFm(i, 1) = fDfYcFa(i) + Dataset.DistanceFanShaftFromCentre
				Else
					fDfYcFm(i, 1) = fDfYcFa(i) - Dataset.DistanceFanShaftFromCentre
				End If
				' Points 1 to 2 are the shaft and points 2 to 3 the motor. Any orientation other
				' than 0, 1 or 2 leaves points 2 and 3 as they were.
				Select Case Dataset.FanMotorOrientation
					Case 0
						fDfXcFm(i, 2) = fDfXcFm(i, 1)
						fDfXcFm(i, 3) = fDfXcFm(i, 1)
						fDfZcFm(i, 2) = fDfZcFm(i, 1)
						fDfZcFm(i, 3) = fDfZcFm(i, 1)
						fDfYcFm(i, 2) = fDfYcFm(i, 1) - Dataset.FanMotorShaftLength
						fDfYcFm(i, 3) = fDfYcFm(i, 2) - Dataset.FanMotorLength
					Case 1
						' As for point 1 and in sb_FFanMCoords, a single fan also uses
						' FanMotorAngle0.
						If i = 1 Or i < Dataset.NumberOfFansPerBay Then
							fDfXcFm(i, 2) = fDfXcFm(i, 1) + Dataset.FanMotorShaftLength * Cos(Dataset.FanMotorAngle0)
							fDfXcFm(i, 3) = fDfXcFm(i, 2) + Dataset.FanMotorLength * Cos(Dataset.FanMotorAngle0)
							fDfZcFm(i, 2) = fDfZcFm(i, 1) + Dataset.FanMotorShaftLength * Sin(Dataset.FanMotorAngle0)
							fDfZcFm(i, 3) = fDfZcFm(i, 2) + Dataset.FanMotorLength * Sin(Dataset.FanMotorAngle0)
						Else
							fDfXcFm(i, 2) = fDfXcFm(i, 1) + Dataset.FanMotorShaftLength * Cos(Dataset.FanMotorAngle1)
							fDfXcFm(i, 3) = fDfXcFm(i, 2) + Dataset.FanMotorLength * Cos(Dataset.FanMotorAngle1)
							fDfZcFm(i, 2) = fDfZcFm(i, 1) + Dataset.FanMotorShaftLength * Sin(Dataset.FanMotorAngle1)
							fDfZcFm(i, 3) = fDfZcFm(i, 2) + Dataset.FanMotorLength * Sin(Dataset.FanMotorAngle1)
						End If
						fDfYcFm(i, 2) = fDfYcFm(i, 1)
						fDfYcFm(i, 3) = fDfYcFm(i, 1)
					Case 2
						fDfXcFm(i, 2) = fDfXcFm(i, 1)
						fDfXcFm(i, 3) = fDfXcFm(i, 1)
						fDfZcFm(i, 2) = fDfZcFm(i, 1)
						fDfZcFm(i, 3) = fDfZcFm(i, 1)
						fDfYcFm(i, 2) = fDfYcFm(i, 1) + Dataset.FanMotorShaftLength
						fDfYcFm(i, 3) = fDfYcFm(i, 2) + Dataset.FanMotorLength
				End Select
			Next i
		End If
	End Sub												'end of module sb_IFanMotors

	''' <summary>
	''' Must run before sb_IFanMotors and sb_ISupport, which read the fan centres and ring positions
	''' set here.
	''' </summary>
	Private Sub sb_IFanEntry(ByRef Drawing As EDRDraw, ByRef Dataset As Dataset)
		'******************************************************************************************
		'Name:						sb_IFanEntry
		'
		'Purpose:					This subroutine computes the locations of the fan entry rings.
		'
		'Calling Parameters:		Drawing.  				Drawing object in question. 
		'							Dataset  				Dataset that describes this ACC.
		'
		'							Dataset.FanEntryType 	Type of the fan entry. 
		'							Dataset.NumberOfFansPerBay				Number of fans per bay to compute
		'							Dataset.FanEntryRatio 	Indicates the relationship between the
		'													fan entry depth and the
		'													fan diameter
		'
		'							fDfXcPn(1)  			x component of t- on...Dimension
		'							fDfXcPn(4)       		at each of four points
		'
		'							fDfYcPn(1)  			y component of t- on...Dimension
		'							fDfYcPn(4)       		at each of four points
		'
		'							fDfZcPn(1)  			z component of t- on...Dimension
		'							fDfZcPn(4)       		at each of four points
		'
		'Common Output Parameters:	fDfXcFa(1)  			Adimensional x ... Dimension
		'							fDfXcFa(nFns)  			Adimensional x component ...
		'
		'							fDfYcFa(1)  			Adimensional y ... Dimension
		'							fDfYcFa(nFns)  			Adimensional y component ...
		'
		'							fDfZcFa(1)  			Adimensional z ... Dimension
		'							fDfZcFa(nFns)  			Adimensional z component ...
		'
		'							fDfYcFe(1)  			y component of the fan entry centre
		'							fDfYcFe(nFeP)        	for each fan entry ring. 
		'							Dimension array for
		'							nFeP + 1 points, where
		'							nFeP is the number of fan
		'							entry rings.
		'
		'							fRrFe(1)  				adimensional ring radius at each ring. 
		'							fRrFe(nFeP)        		Dimension array for
		'							nFeP + 1 points, where
		'							nFeP is the number of fan
		'							entry rings.
		'							(i.e. the nozzle with the lip and the throat)
		'
		'Subroutines called:		none
		'
		'Called by:					sb_DrawOneTopViewACC
		'                           sb_DrawSpaceTopViewACC
		'
		'Revision History:			Added timestamps, cosmetic code cleanup
		'******************************************************************************************
		Select Case Dataset.FanEntryType
			' FanEntryRatio sets the entry depth, and fRrRtFe sets the radial flare as a fraction
			' of FanDiameter. Types 5 and 6 share the depths of types 2, 3 and 4 but flare less.
			' An unlisted type keeps both earlier values.
			Case 1
				' FanEntryRatio is written back to the dataset, replacing any value set before.
				Dataset.FanEntryRatio = 0
				fRrRtFe = 0
			Case 2, 3
				Dataset.FanEntryRatio = 0.075
				fRrRtFe = 0.075
			Case 4
				Dataset.FanEntryRatio = 0.15
				fRrRtFe = 0.15
			Case 5
				Dataset.FanEntryRatio = 0.075
				fRrRtFe = 0.05
			Case 6
				Dataset.FanEntryRatio = 0.15
				fRrRtFe = 0.1
		End Select

		Dim i As Short
		' Fan type 1 uses plenum points 1 to 4 and numbers its rings downward from ring 4. Fan
		' type 2 uses points 5 to 8 and numbers them upward from ring 1.
		If Dataset.FanType = 1 Then
			For i = 1 To Dataset.NumberOfFansPerBay
				fDfXcFa(i) = (fDfXcPn(1) + fDfXcPn(4)) / 2 + Dataset.XOffsetOfFanFromPlenum
				' With RatioFanRingToPlenum 0.5 the fan centre sits at plenum mid-height. With
				' 0.25, ring ratio 0.1 and diameter 3000, it sits 75 above mid-height.
				fDfYcFa(i) = (fDfYcPn(1) + fDfYcPn(4)) / 2 + Dataset.FanRingToDiameterRatio * Dataset.FanDiameter * (0.5 - Dataset.RatioFanRingToPlenum)
				' Fans are centred in equal z slots. For example, z from 0 to 9000 with 3 fans
				' gives 1500, 4500 and 7500, plus each fan's offset. With zero fans the loop does
				' not run, so there is no division.
				fDfZcFa(i) = (i - 0.5) * (fDfZcPn(4) - fDfZcPn(1)) / Dataset.NumberOfFansPerBay + fDfZcPn(1) + Dataset.ZOffsetOfFanFromPlenum(i)
			Next i
			fDfYcFe(4) = (fDfYcPn(1) + fDfYcPn(4)) / 2
			fRrFe(4) = Dataset.FanDiameter / 2
			' Ring 3 lies RatioFanRingToPlenum of a ring depth below ring 4, with the same radius.
			' The ring runs one depth up from ring 3, so its middle is the fan centre set above.
			fDfYcFe(3) = fDfYcFe(4) - Dataset.FanRingToDiameterRatio * Dataset.FanDiameter * Dataset.RatioFanRingToPlenum
			fRrFe(3) = Dataset.FanDiameter / 2
			' For type 4 with diameter 3000, ring 2 is 450 below ring 3 with radius 1500 + 450 =
			' 1950. A lip width of 50 makes ring 1's radius 2000.
			fDfYcFe(2) = fDfYcFe(3) - Dataset.FanEntryRatio * Dataset.FanDiameter
			fRrFe(2) = Dataset.FanDiameter / 2 + fRrRtFe * Dataset.FanDiameter
			fDfYcFe(1) = fDfYcFe(2)
			fRrFe(1) = fRrFe(2) + Dataset.FanEntryLipWidth
		ElseIf Dataset.FanType = 2 Then
			For i = 1 To Dataset.NumberOfFansPerBay
				fDfXcFa(i) = (fDfXcPn(5) + fDfXcPn(8)) / 2 + Dataset.XOffsetOfFanFromPlenum
				' This places the fan midway between ring 3 and ring 4, because ring 3 is at mid +
				' FanEntryRatio * FanDiameter and ring 4 is one ring depth higher.
				fDfYcFa(i) = (fDfYcPn(5) + fDfYcPn(8)) / 2 + (Dataset.FanEntryRatio + Dataset.FanRingToDiameterRatio / 2) * Dataset.FanDiameter
				fDfZcFa(i) = (i - 0.5) * (fDfZcPn(8) - fDfZcPn(5)) / Dataset.NumberOfFansPerBay + fDfZcPn(5) + Dataset.ZOffsetOfFanFromPlenum(i)
			Next i
			fDfYcFe(1) = (fDfYcPn(5) + fDfYcPn(8)) / 2
			fRrFe(1) = Dataset.FanDiameter / 2 + fRrRtFe * Dataset.FanDiameter + Dataset.FanEntryLipWidth
			fDfYcFe(2) = fDfYcFe(1)
			fRrFe(2) = Dataset.FanDiameter / 2 + fRrRtFe * Dataset.FanDiameter
			fDfYcFe(3) = fDfYcFe(2) + Dataset.FanEntryRatio * Dataset.FanDiameter
			fRrFe(3) = Dataset.FanDiameter / 2
			fDfYcFe(4) = fDfYcFe(3) + Dataset.FanRingToDiameterRatio * Dataset.FanDiameter
			fRrFe(4) = Dataset.FanDiameter / 2
		End If
	End Sub												'end of module sb_IFanEntry
End Module
