Public Class Node
    Inherits Entity3D

    Public Sub New(x As Double, y As Double, z As Double)
        MyBase.New(x, y, z)
    End Sub

    ''' <summary>
    ''' The fields are all Doubles, so the shallow copy shares no state with the original.
    ''' </summary>
    Public Function Clone() As Node
        Return DirectCast(MemberwiseClone, Node)
    End Function

    ''' <summary>
    ''' True when this node lies on the line through nodeA and nodeB, between them or beyond
    ''' them: the cross product of nodeA-to-nodeB and nodeA-to-this must not exceed 0.000099 in
    ''' magnitude. Coinciding nodeA and nodeB give True for any node.
    ''' </summary>
    Public Function IsNodeCollinearWith(nodeA As Node, nodeB As Node) As Boolean
        Dim ab As New Vector(nodeA, nodeB)
        Dim ap As New Vector(nodeA, Me)
        Dim cross As New Vector(ab.y * ap.z - ab.z * ap.y, ab.z * ap.x - ab.x * ap.z, ab.x * ap.y - ab.y * ap.x)
        Return cross.GetLengthOfVector <= 0.000099
    End Function

End Class
