' Plain stand-in for the host program's enumerations (outside code): the members that the drawing
' code compares with, with the values that its callers rely on.

Namespace AspenTech.EDR.Infrastructure

    ''' <summary>The fan type codes: 1 is induced draft, 2 is forced draft.</summary>
    Public Enum ACFanType
        A31IndraftWOPlenum = 1
        A30ForcedDraft = 2
    End Enum

    ''' <summary>The motor orientation codes: 0 down the side, 1 horizontal (back).</summary>
    Public Enum EDRFanMotorOrientation
        Side = 0
        Back = 1
    End Enum

    ''' <summary>Compared with the fan type: the forced-draft fan with its motor in the plenum.</summary>
    Public Enum FanMotorType
        CONE_INSIDE_PLENUM_NOZZLE1 = 2
    End Enum

    ''' <summary>The motor orientation codes as seen from above.</summary>
    Public Enum FanMotorOrientationtType
        ONE_SIDE_90 = 0
        TWO_OPPOSITE_180 = 1
        FOUR_90 = 2
    End Enum

    ''' <summary>Compared with the index of the bay being drawn.</summary>
    Public Enum UnitsOfMeasure
        ENGLISH_B = 3
        METRIC_B = 4
    End Enum

    ''' <summary>Compared with the index of the bay being drawn.</summary>
    Public Enum Units
        Inch = 3
        Millimeter = 4
    End Enum

End Namespace
