''' <summary>
''' A point in base units. Elements fill their points in place as their lines are read.
''' </summary>
Public Class _Position
    Public x As Double
    Public y As Double
    Public z As Double
End Class
