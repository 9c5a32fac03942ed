' Wraps an ACDrawings object and re-exposes its drawing parameters, converting length-type values
' by the factor m_Fact: getters multiply the stored value by it and the few setters divide by it.
' Angles, counts, ratios, flags, type codes and page margins pass through unchanged. All
' properties except Drawings and Fact read m_Drawings, so Drawings must be assigned before
' anything else is used. The bays-per-unit count is capped at m_BaysPerUnitLimit, and
' SimplifyDrawing reports when that cap is in effect. Fact can be changed at any time, and each
' scaled getter reads it again on every call.
Option Strict Off
Option Explicit On

Friend Class Dataset

	''' <summary>
	''' Source of every value this class returns. It is filled only through the Drawings property
	''' and released in Class_Terminate, so it must be assigned before any delegating property is
	''' read.
	''' </summary>
	Private m_Drawings As ACDrawings
	
	''' <summary>
	''' Cap on the number of bays reported per unit. NumberOfBaysPerUnit and SimplifyDrawing both
	''' compare against it with a strict greater-than, so a unit with exactly 5 bays is neither
	''' capped nor simplified.
	''' </summary>
	Private Const m_BaysPerUnitLimit As Short = 5
	
	''' <summary>
	''' Scale between the units stored in m_Drawings and the units this class hands out. With the
	''' default 100, a stored 1.5 is read as 150, and writing 250 stores 2.5. Because setters divide
	''' by it, a Fact of zero makes them store an infinite or NaN Single instead of raising an
	''' error.
	''' </summary>
	Private m_Fact As Single
	''' <summary>
	''' Angles are returned exactly as stored, because scaling applies only to lengths.
	''' </summary>
	Friend ReadOnly Property SideFrameAngle() As Single
		Get
			SideFrameAngle = m_Drawings.SideFrameAngle
		End Get
	
	End Property
	
	Friend ReadOnly Property DrainageAngle() As Single
		Get
			DrainageAngle = m_Drawings.DrainageAngle
		End Get
	
	End Property
	
	''' <summary>
	''' One of the few scaled properties that can be written. Reading back a value just written
	''' returns it unchanged, apart from Single rounding, as long as Fact has not changed in
	''' between. For example, with Fact 100, setting 300 stores 3, and reading gives 300 again.
	''' </summary>
	Friend Property HeightOfBundleAboveGround() As Single
		Get
			HeightOfBundleAboveGround = m_Drawings.HeightOfBundleAboveGround * m_Fact
		End Get
		Set
			m_Drawings.HeightOfBundleAboveGround = Value / m_Fact
		End Set
	
	End Property
	
	''' <summary>
	''' Writable like HeightOfBundleAboveGround, with the same divide-on-write and multiply-on-read
	''' rule. OriginOffsetX below is read-only, so only the Z offset can be moved through this
	''' class.
	''' </summary>
	Friend Property OriginOffsetZ() As Single
		Get
			OriginOffsetZ = m_Drawings.OriginOffsetZ * m_Fact
		End Get
		Set
			m_Drawings.OriginOffsetZ = Value / m_Fact
		End Set
	
	End Property
	
	Friend ReadOnly Property FanMotorAngle0() As Single
		Get
			FanMotorAngle0 = m_Drawings.FanMotorAngle0
		End Get
	End Property
	
	Friend ReadOnly Property HorizontalFanShafts() As Single
		Get
			HorizontalFanShafts = m_Drawings.HorizontalFanShafts * m_Fact
		End Get
	End Property
	
	Friend ReadOnly Property FanDiameter() As Single
		Get
			FanDiameter = m_Drawings.FanDiameter * m_Fact
		End Get
	
	End Property
	
	''' <summary>
	''' Flags are passed through without any conversion.
	''' </summary>
	Friend ReadOnly Property SharedSupports() As Boolean
		Get
			SharedSupports = m_Drawings.SharedSupports
		End Get
	End Property
	
	''' <summary>
	''' Clamps the stored bay count to m_BaysPerUnitLimit. A stored 8 is reported as 5, and a stored
	''' 3 is reported as 3. SimplifyDrawing uses the same comparison, so callers can tell when the
	''' count they get is smaller than the real one.
	''' </summary>
	Friend ReadOnly Property NumberOfBaysPerUnit() As Short
		Get
			If (m_Drawings.NumberOfBaysPerUnit > m_BaysPerUnitLimit) Then
				NumberOfBaysPerUnit = m_BaysPerUnitLimit
			Else
				NumberOfBaysPerUnit = m_Drawings.NumberOfBaysPerUnit
			End If
		End Get
	End Property
	
	Friend ReadOnly Property OriginOffsetX() As Single
		Get
			OriginOffsetX = m_Drawings.OriginOffsetX * m_Fact
		End Get
	
	End Property
	
	''' <summary>
	''' Returned as a plain code. It is not applied to m_Fact here, so whatever unit conversion it
	''' implies has to be handled by the caller or through Fact.
	''' </summary>
	Friend ReadOnly Property OutputUnits() As Short
		Get
			OutputUnits = m_Drawings.OutputUnits
		End Get
	
	End Property
	
	''' <summary>
	''' Counts such as bundles, nozzles, fans and legs are never scaled.
	''' </summary>
	Friend ReadOnly Property NumberOfBundlesPerBay() As Short
		Get
			NumberOfBundlesPerBay = m_Drawings.NumberOfBundlesPerBay
		End Get
	End Property
	
	Friend ReadOnly Property BundleToBundleClearance() As Single
		Get
			BundleToBundleClearance = m_Drawings.BundleToBundleClearance * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property BayToBayClearance() As Single
		Get
			BayToBayClearance = m_Drawings.BayToBayClearance * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property NumberOfInletNozzles() As Short
		Get
			NumberOfInletNozzles = m_Drawings.NumberOfInletNozzles
		End Get
	
	End Property
	
	Friend ReadOnly Property NumberOfOutletNozzles() As Short
		Get
			NumberOfOutletNozzles = m_Drawings.NumberOfOutletNozzles
		End Get
	
	End Property
	
	Friend ReadOnly Property InletNozzleOffsetToTubes() As Single
		Get
			InletNozzleOffsetToTubes = m_Drawings.InletNozzleOffsetToTubes * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property OutletNozzleOffsetToTubes() As Single
		Get
			OutletNozzleOffsetToTubes = m_Drawings.OutletNozzleOffsetToTubes * m_Fact
		End Get
	
	End Property
	
	''' <summary>
	''' The Default property of the class, so an indexed access on a Dataset instance, written as
	''' obj(i), is the same as InletNozzleOffset(i). The index is passed on unchecked, so the valid
	''' range is whatever m_Drawings accepts. The result is scaled like the other lengths.
	''' </summary>
	Default Friend ReadOnly Property InletNozzleOffset(ByVal Index As Short) As Single
		Get
			InletNozzleOffset = m_Drawings.InletNozzleOffset(Index) * m_Fact
		End Get
	
	End Property
	
	''' <summary>
	''' Indexed like InletNozzleOffset but not the default property, so it must always be called by
	''' name.
	''' </summary>
	Friend ReadOnly Property OutletNozzleOffset(ByVal Index As Short) As Single
		Get
			OutletNozzleOffset = m_Drawings.OutletNozzleOffset(Index) * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property NumberOfFansPerBay() As Short
		Get
			NumberOfFansPerBay = m_Drawings.NumberOfFansPerBay
		End Get
	
	End Property
	
	Friend ReadOnly Property NumberOfSupportLegs() As Short
		Get
			NumberOfSupportLegs = m_Drawings.NumberOfSupportLegs
		End Get
	
	End Property
	
	Friend ReadOnly Property DrawWalkwaysBetweenBays() As Boolean
		Get
			DrawWalkwaysBetweenBays = m_Drawings.DrawWalkwaysBetweenBays
		End Get
	
	End Property
	
	Friend ReadOnly Property DrawWalkwaysUnderFans() As Boolean
		Get
			DrawWalkwaysUnderFans = m_Drawings.DrawWalkwaysUnderFans
		End Get
	
	End Property
	
	Friend ReadOnly Property FanType() As Short
		Get
			FanType = m_Drawings.FanType
		End Get
	
	End Property
	
	'boolean properties
	Friend ReadOnly Property DrawHeaderWalkways() As Boolean
		Get
			DrawHeaderWalkways = m_Drawings.DrawHeaderWalkways
		End Get
	
	End Property
	
	Friend ReadOnly Property InletNozzleFlangeDiameter() As Single
		Get
			InletNozzleFlangeDiameter = m_Drawings.InletNozzleFlangeDiameter * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property OutletNozzleFlangeDiameter() As Single
		Get
			OutletNozzleFlangeDiameter = m_Drawings.OutletNozzleFlangeDiameter * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property NumberOfTubesidePasses() As Short
		Get
			NumberOfTubesidePasses = m_Drawings.NumberOfTubesidePasses
		End Get
	
	End Property
	
	Friend ReadOnly Property OddPasses() As Boolean
		Get
			OddPasses = m_Drawings.OddPasses
		End Get
	
	End Property
	
	Friend ReadOnly Property TubeLength() As Single
		Get
			TubeLength = m_Drawings.TubeLength * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property MotorBelowFans() As Boolean
		Get
			MotorBelowFans = m_Drawings.MotorBelowFans
		End Get
	
	End Property
	
	Friend ReadOnly Property FanMotorOrientation() As Short
		Get
			FanMotorOrientation = m_Drawings.FanMotorOrientation
		End Get
	
	End Property
	
	Friend ReadOnly Property FanMotorDiameter() As Single
		Get
			FanMotorDiameter = m_Drawings.FanMotorDiameter * m_Fact
		End Get
	
	End Property
	
	''' <summary>
	''' Ratios are dimensionless, so they pass through unscaled even when they describe motor or fan
	''' dimensions.
	''' </summary>
	Friend ReadOnly Property MotorDiameterRatio1() As Single
		Get
			MotorDiameterRatio1 = m_Drawings.MotorDiameterRatio1
		End Get
	
	End Property
	
	Friend ReadOnly Property MotorDiameterRatio0() As Single
		Get
			MotorDiameterRatio0 = m_Drawings.MotorDiameterRatio0
		End Get
	
	End Property
	
	Friend ReadOnly Property FanMotorShaftDiameter() As Single
		Get
			FanMotorShaftDiameter = m_Drawings.FanMotorShaftDiameter * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property FanMotorAngle1() As Single
		Get
			FanMotorAngle1 = m_Drawings.FanMotorAngle1
		End Get
	
	End Property
	
	Friend ReadOnly Property FanMotorShaftLength() As Single
		Get
			FanMotorShaftLength = m_Drawings.FanMotorShaftLength * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property FanMotorLength() As Single
		Get
			FanMotorLength = m_Drawings.FanMotorLength * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property CornerRadiusRatio0() As Single
		Get
			CornerRadiusRatio0 = m_Drawings.CornerRadiusRatio0
		End Get
	
	End Property
	
	Friend ReadOnly Property CornerRadiusRatio1() As Single
		Get
			CornerRadiusRatio1 = m_Drawings.CornerRadiusRatio1
		End Get
	
	End Property
	
	Friend ReadOnly Property MotorLengthRatio0() As Single
		Get
			MotorLengthRatio0 = m_Drawings.MotorLengthRatio0
		End Get
	
	End Property
	
	Friend ReadOnly Property MotorLengthRatio1() As Single
		Get
			MotorLengthRatio1 = m_Drawings.MotorLengthRatio1
		End Get
	
	End Property
	
	Friend ReadOnly Property FanEntryType() As Short
		Get
			FanEntryType = m_Drawings.FanEntryType
		End Get
	
	End Property
	
	''' <summary>
	''' Writable, but unlike the scaled setters the value goes into m_Drawings exactly as given,
	''' because it is a ratio.
	''' </summary>
	Friend Property FanEntryRatio() As Single
		Get
			FanEntryRatio = m_Drawings.FanEntryRatio
		End Get
		Set(ByVal Value As Single)
			m_Drawings.FanEntryRatio = Value
		End Set
	
	End Property
	
	''' <summary>
	''' Writable type code, stored as given and never scaled.
	''' </summary>
	Friend Property PlenumType() As Short
		Get
			PlenumType = m_Drawings.PlenumType
		End Get
		Set(ByVal Value As Short)
			m_Drawings.PlenumType = Value
		End Set
	
	End Property
	
	Friend ReadOnly Property FanDiameterRatio() As Single
		Get
			FanDiameterRatio = m_Drawings.FanDiameterRatio
		End Get
	
	End Property
	
	Friend ReadOnly Property SingleSideFrameWidth() As Single
		Get
			SingleSideFrameWidth = m_Drawings.SingleSideFrameWidth * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property WalkwayThickness() As Single
		Get
			WalkwayThickness = m_Drawings.WalkwayThickness * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property RailingHeight() As Single
		Get
			RailingHeight = m_Drawings.RailingHeight * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property FanWalkwayWidth() As Single
		Get
			FanWalkwayWidth = m_Drawings.FanWalkwayWidth * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property MaxRailingPostSpacing() As Single
		Get
			MaxRailingPostSpacing = m_Drawings.MaxRailingPostSpacing * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property HeaderWalkwayWidth() As Single
		Get
			HeaderWalkwayWidth = m_Drawings.HeaderWalkwayWidth * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property BayWalkwayWidth() As Single
		Get
			BayWalkwayWidth = m_Drawings.BayWalkwayWidth * m_Fact
		End Get
	
	End Property
	
	''' <summary>
	''' Orientation is writable and unscaled, like the angle properties. Values written here change
	''' m_Drawings directly for every later reader.
	''' </summary>
	Friend Property InletNozzleOrientation() As Single
		Get
			InletNozzleOrientation = m_Drawings.InletNozzleOrientation
		End Get
		Set(ByVal Value As Single)
			m_Drawings.InletNozzleOrientation = Value
		End Set
	
	End Property
	
	''' <summary>
	''' Same pass-through write as InletNozzleOrientation, for the outlet side.
	''' </summary>
	Friend Property OutletNozzleOrientation() As Single
		Get
			OutletNozzleOrientation = m_Drawings.OutletNozzleOrientation
		End Get
		Set(ByVal Value As Single)
			m_Drawings.OutletNozzleOrientation = Value
		End Set
	
	End Property
	
	Friend ReadOnly Property InletNozzleOutsideDiameter() As Single
		Get
			InletNozzleOutsideDiameter = m_Drawings.InletNozzleOutsideDiameter * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property OutletNozzleOutsideDiameter() As Single
		Get
			OutletNozzleOutsideDiameter = m_Drawings.OutletNozzleOutsideDiameter * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property InletNozzleInsideDiameter() As Single
		Get
			InletNozzleInsideDiameter = m_Drawings.InletNozzleInsideDiameter * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property OutletNozzleInsideDiameter() As Single
		Get
			OutletNozzleInsideDiameter = m_Drawings.OutletNozzleInsideDiameter * m_Fact
		End Get
	
	End Property
	
	''' <summary>
	''' Page margins are returned exactly as stored and are not multiplied by m_Fact, unlike the
	''' geometric clearances and offsets around them.
	''' </summary>
	Friend ReadOnly Property LeftMargin() As Single
		Get
			LeftMargin = m_Drawings.LeftMargin
		End Get
	
	End Property
	
	Friend ReadOnly Property RightMargin() As Single
		Get
			RightMargin = m_Drawings.RightMargin
		End Get
	End Property
	
	Friend ReadOnly Property BottomMargin() As Single
		Get
			BottomMargin = m_Drawings.BottomMargin
		End Get
	
	End Property
	
	Friend ReadOnly Property TopMargin() As Single
		Get
			TopMargin = m_Drawings.TopMargin
		End Get
	End Property
	
	Friend ReadOnly Property DistanceHeaderToWalkwayFloor() As Single
		Get
			DistanceHeaderToWalkwayFloor = m_Drawings.DistanceHeaderToWalkwayFloor * m_Fact
		End Get
	End Property
	
	Friend ReadOnly Property OffsetHeaderWalkwaysToHeaders() As Single
		Get
			OffsetHeaderWalkwaysToHeaders = m_Drawings.OffsetHeaderWalkwaysToHeaders * m_Fact
		End Get
	End Property
	
	Friend ReadOnly Property OffsetOfFanWalkwaysFromFan() As Single
		Get
			OffsetOfFanWalkwaysFromFan = m_Drawings.OffsetOfFanWalkwaysFromFan * m_Fact
		End Get
	End Property
	
	Friend ReadOnly Property XOffsetOfFanFromPlenum() As Single
		Get
			XOffsetOfFanFromPlenum = m_Drawings.XOffsetOfFanFromPlenum * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property BayAndFanWalkwaysBelowFanRings() As Single
		Get
			BayAndFanWalkwaysBelowFanRings = m_Drawings.BayAndFanWalkwaysBelowFanRings * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property OffsetOfBayWalkways() As Single
		Get
			OffsetOfBayWalkways = m_Drawings.OffsetOfBayWalkways * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property LengthOfFanWalkwaysBeyondFirstAndLastFan() As Single
		Get
			LengthOfFanWalkwaysBeyondFirstAndLastFan = m_Drawings.LengthOfFanWalkwaysBeyondFirstAndLastFan * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property FanEntryDiameterRatio() As Single
		Get
			FanEntryDiameterRatio = m_Drawings.FanEntryDiameterRatio
		End Get
	
	End Property
	
	Friend ReadOnly Property LegsToPlenumClearance() As Single
		Get
			LegsToPlenumClearance = m_Drawings.LegsToPlenumClearance * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property CornerSupportLegWidth() As Single
		Get
			CornerSupportLegWidth = m_Drawings.CornerSupportLegWidth * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property LegsToPlenumEndsClearance() As Single
		Get
			LegsToPlenumEndsClearance = m_Drawings.LegsToPlenumEndsClearance * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property CornerSupportLegDepth() As Single
		Get
			CornerSupportLegDepth = m_Drawings.CornerSupportLegDepth * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property DistanceFanShaftFromCentre() As Single
		Get
			DistanceFanShaftFromCentre = m_Drawings.DistanceFanShaftFromCentre * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property FanRingToDiameterRatio() As Single
		Get
			FanRingToDiameterRatio = m_Drawings.FanRingToDiameterRatio
		End Get
	
	End Property
	
	Friend ReadOnly Property RatioFanRingToPlenum() As Single
		Get
			RatioFanRingToPlenum = m_Drawings.RatioFanRingToPlenum
		End Get
	End Property
	
	''' <summary>
	''' Indexed per fan. The index goes to m_Drawings unchecked, and the result is scaled by m_Fact.
	''' </summary>
	Friend ReadOnly Property ZOffsetOfFanFromPlenum(ByVal Index As Short) As Single
		Get
			ZOffsetOfFanFromPlenum = m_Drawings.ZOffsetOfFanFromPlenum(Index) * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property FanEntryLipWidth() As Single
		Get
			FanEntryLipWidth = m_Drawings.FanEntryLipWidth * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property PlenumToBundleClearance() As Single
		Get
			PlenumToBundleClearance = m_Drawings.PlenumToBundleClearance * m_Fact
		End Get
	End Property
	
	Friend ReadOnly Property PlenumToFanDiameterRatio() As Single
		Get
			PlenumToFanDiameterRatio = m_Drawings.PlenumToFanDiameterRatio
		End Get
	
	End Property
	
	Friend ReadOnly Property PlenumToTubesheetClearance() As Single
		Get
			PlenumToTubesheetClearance = m_Drawings.PlenumToTubesheetClearance * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property InletHeaderWallThickness() As Single
		Get
			InletHeaderWallThickness = m_Drawings.InletHeaderWallThickness * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property InletHeaderDepth() As Single
		Get
			InletHeaderDepth = m_Drawings.InletHeaderDepth * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property InletNozzleLength() As Single
		Get
			InletNozzleLength = m_Drawings.InletNozzleLength * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property InletNozzleFlangeThickness() As Single
		Get
			InletNozzleFlangeThickness = m_Drawings.InletNozzleFlangeThickness * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property OutletNozzleFlangeThickness() As Single
		Get
			OutletNozzleFlangeThickness = m_Drawings.OutletNozzleFlangeThickness * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property OutletNozzleLength() As Single
		Get
			OutletNozzleLength = m_Drawings.OutletNozzleLength * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property OtherHeaderWallThickness() As Single
		Get
			OtherHeaderWallThickness = m_Drawings.OtherHeaderWallThickness * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property OtherHeaderDepth() As Single
		Get
			OtherHeaderDepth = m_Drawings.OtherHeaderDepth * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property BottomHeaderToTubeClearance() As Single
		Get
			BottomHeaderToTubeClearance = m_Drawings.BottomHeaderToTubeClearance * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property FinOutsideDiameter() As Single
		Get
			FinOutsideDiameter = m_Drawings.FinOutsideDiameter * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property TubeOutsideDiameter() As Single
		Get
			TubeOutsideDiameter = m_Drawings.TubeOutsideDiameter * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property TopHeaderToTubeClearance() As Single
		Get
			TopHeaderToTubeClearance = m_Drawings.TopHeaderToTubeClearance * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property InletHeaderTubesheetThickness() As Single
		Get
			InletHeaderTubesheetThickness = m_Drawings.InletHeaderTubesheetThickness * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property OtherHeaderTubesheetThickness() As Single
		Get
			OtherHeaderTubesheetThickness = m_Drawings.OtherHeaderTubesheetThickness * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property HeaderToBundleClearance() As Single
		Get
			HeaderToBundleClearance = m_Drawings.HeaderToBundleClearance * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property BundleType() As Short
		Get
			BundleType = m_Drawings.BundleType
		End Get
	
	End Property
	
	Friend ReadOnly Property MaximumNumberOfTubesPerRow() As Short
		Get
			MaximumNumberOfTubesPerRow = m_Drawings.MaximumNumberOfTubesPerRow
		End Get
	
	End Property
	
	Friend ReadOnly Property TransverseTubePitch() As Single
		Get
			TransverseTubePitch = m_Drawings.TransverseTubePitch * m_Fact
		End Get
	
	End Property
	
	''' <summary>
	''' Tube count per bundle, returned unscaled like the other counts.
	''' </summary>
	Friend ReadOnly Property TubePerBund() As Short
		Get
			TubePerBund = m_Drawings.TubePerBund
		End Get
	
	End Property
	
	Friend ReadOnly Property NumberOfTubeRows() As Short
		Get
			NumberOfTubeRows = m_Drawings.NumberOfTubeRows
		End Get
	
	End Property
	
	Friend ReadOnly Property LongitudinalTubePitch() As Single
		Get
			LongitudinalTubePitch = m_Drawings.LongitudinalTubePitch * m_Fact
		End Get
	End Property
	
	''' <summary>
	''' Layout angle in the same stored units as the other angles here, with no scaling.
	''' </summary>
	Friend ReadOnly Property TubeLayoutAngle() As Single
		Get
			TubeLayoutAngle = m_Drawings.TubeLayoutAngle
		End Get
	
	End Property
	
	Friend ReadOnly Property BundleToFirstTubeRowClearance() As Single
		Get
			BundleToFirstTubeRowClearance = m_Drawings.BundleToFirstTubeRowClearance * m_Fact
		End Get
	
	End Property
	
	Friend ReadOnly Property BundleToLastTubeRowClearance() As Single
		Get
			BundleToLastTubeRowClearance = m_Drawings.BundleToLastTubeRowClearance * m_Fact
		End Get
	
	End Property
	
	
	''' <summary>
	''' Assigns the object that every delegating property reads and that the setters here write
	''' into. Replacing it switches all later reads to the new object at once.
	''' </summary>
	Friend Property Drawings() As ACDrawings
		Get
			Drawings = m_Drawings
		End Get
		Set(ByVal Value As ACDrawings)
			m_Drawings = Value
		End Set
	End Property
	
	''' <summary>
	''' Public, unlike the Friend members. Changing it rescales every value read afterwards but
	''' leaves stored values alone. For example, a stored 2.5 reads as 250 at Fact 100 and as 2500
	''' at Fact 1000.
	''' </summary>
	Public Property Fact() As Single
		Get
			Fact = m_Fact
		End Get
		Set(ByVal Value As Single)
			m_Fact = Value
		End Set
	End Property
	
	''' <summary>
	''' Sets the default scale of 100 so that scaled getters have a usable factor even if Fact is
	''' never assigned.
	''' </summary>
	Private Sub Class_Initialize()
		m_Fact = 100
	End Sub
	''' <summary>
	''' Runs the initialization routine so the default factor is set as soon as the object is
	''' constructed.
	''' </summary>
	Public Sub New()
		Class_Initialize()
	End Sub
	
	''' <summary>
	''' Drops the reference to the drawings object when the instance is finalized.
	''' </summary>
	Private Sub Class_Terminate()
		m_Drawings = Nothing
	End Sub
	''' <summary>
	''' Runs during garbage collection, at no fixed time, and releases m_Drawings through
	''' Class_Terminate.
	''' </summary>
	Protected Overrides Sub Finalize()
		Class_Terminate()
	End Sub
	
	''' <summary>
	''' True exactly when NumberOfBaysPerUnit is being clamped. A stored count of 6 gives True with
	''' a reported count of 5, while a stored count of 5 gives False with the real count of 5.
	''' </summary>
	Friend ReadOnly Property SimplifyDrawing() As Boolean
		Get
			If (m_Drawings.NumberOfBaysPerUnit > m_BaysPerUnitLimit) Then
				SimplifyDrawing = True
			Else
				SimplifyDrawing = False
			End If
		End Get
	
	End Property
	
	
End Class
