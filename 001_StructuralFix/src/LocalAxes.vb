''' <summary>
''' The local x, y and z axes of one BEGIN_LOCAL_AXES entry.
''' </summary>
Public Class LocalAxes

    Public Property x As Vector
    Public Property y As Vector
    Public Property z As Vector

End Class
