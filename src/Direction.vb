''' <summary>
''' Eight directions, numbered clockwise from up as zero to upLeft as seven.
''' </summary>
Public Enum direction
    up = 0
    upRight = 1
    right = 2
    downRight = 3
    down = 4
    downLeft = 5
    left = 6
    upLeft = 7
End Enum
