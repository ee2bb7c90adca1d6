''' <summary>
''' Values start at 1, so a default of 0 matches no plane.
''' </summary>
Public Enum StandardPlane
    ''' <summary>
    ''' Corresponds to a vector of (0, 0, 1).
    ''' </summary>
    Front = 1

    ''' <summary>
    ''' Corresponds to a vector of (0, 1, 0).
    ''' </summary>
    Top = 2

    ''' <summary>
    ''' Corresponds to a vector of (1, 0, 0).
    ''' </summary>
    Right = 3
End Enum
