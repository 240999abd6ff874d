''' <summary>
''' The saved counter of one module: its settings and its count.
''' </summary>
Public Class HitCounterInfo
    Public Property ModuleID As Integer
    Public Property HitOption As Integer
    Public Property NumberLength As Integer
    Public Property CookiesExpiryDays As Integer
    Public Property Template As String
    Public Property Hits As Double
End Class
