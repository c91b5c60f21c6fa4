''' <summary>
''' Each dark variant is the negative of its colour; NoChange uses Integer.MinValue, far outside
''' that range.
''' </summary>
Public Enum LightStates
    MultiOff = 0
    Green = 1
    DarkGreen = -1
    Yellow = 2
    DarkYellow = -2
    Red = 3
    DarkRed = -3
    NoChange = Integer.MinValue
End Enum
