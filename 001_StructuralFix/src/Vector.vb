''' <summary>
''' An Entity3D used as a direction, built from components or as the difference node2 minus node1.
''' </summary>
Public Class Vector
    Inherits Entity3D

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(x As Double, y As Double, z As Double)
        MyBase.New(x, y, z)
    End Sub

    Public Sub New(node1 As Node, node2 As Node)
        Me.x = node2.x - node1.x
        Me.y = node2.y - node1.y
        Me.z = node2.z - node1.z
    End Sub

    Public Function HasTheSameDirectionAs(v As Vector, ByRef sameOrientation As Double) As Boolean
        sameOrientation = 0
        ' Returns True only when the absolute dot product exceeds 0.000099, so perpendicular
        ' vectors such as (1,0,0) and (0,1,0) give False. sameOrientation is reset to 0 first and
        ' set to -1 only when that dot product is positive.
        If Math.Abs(Me.x * v.x + Me.y * v.y + Me.z * v.z) > 0.000099 Then
            If (Me.x * v.x + Me.y * v.y + Me.z * v.z) > -0.000099 Then
                sameOrientation = -1
            End If
            Return True
        Else
            Return False
        End If
    End Function

    Public Function GetLengthOfVector() As Double
        Return Math.Sqrt(Math.Pow(x, 2) + Math.Pow(y, 2) + Math.Pow(z, 2))
    End Function

    Public Function Clone() As Vector
        Return DirectCast(MemberwiseClone, Vector)
    End Function

End Class
