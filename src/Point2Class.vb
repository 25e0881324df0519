''' <summary>
''' A segment from (x1, y1) to (x2, y2), in sketch meters.
''' </summary>
Public Class Point2Class
    Public x1 As Double
    Public y1 As Double
    Public x2 As Double
    Public y2 As Double
End Class
