''' <summary>
''' A point in sketch meters. retint carries a result code where a function returns one, as
''' Interp_lin_lin does.
''' </summary>
Public Class Point3DClass
    Public x As Double
    Public y As Double
    Public retint As Integer
End Class
