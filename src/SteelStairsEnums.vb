''' <summary>
''' Landing types of a steel stair, as ComboLandingType lists them (index = value).
''' </summary>
Public Enum SteelStairsLandingType
    ''' <summary>Landing as wide as the stair: the only type that may leave out the last step.</summary>
    HalfTurn = 0
End Enum

''' <summary>
''' Where the steps sit across the stair, as ComboPosition lists the side steels (index = value).
''' </summary>
Public Enum SteelStairsStepPosition
    ''' <summary>Full-width steps with no side offset (side steels outside the stair width).</summary>
    Center = 1
End Enum
