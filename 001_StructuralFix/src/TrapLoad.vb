''' <summary>
''' Describes a load that varies linearly between two points, each with its own load vector.
''' getValueAtPosition finds the load at a point on the line through them by interpolating each
''' component on the distance from nodeInit. ReverseNodesAndValues swaps both ends together so each
''' value stays with its point.
''' </summary>
Public Class TrapLoad

    Public Property nodeInit As Node
    Public Property valueLoadInit As Vector
    Public Property nodeFinal As Node
    Public Property valueLoadFinal As Vector

    Public Sub New()

    End Sub

    Public Function getValueAtPosition(node As Node) As Vector
        ' Points off that line return Nothing, so callers must check before use. Example: ends
        ' (0,0,0) and (4,0,0) with x loads 2 and 6 and the point (1,0,0) give length 1 and length2
        ' 4, so x = 2·0.75 + 6·0.25 = 3.
        If (node.IsNodeCollinearWith(nodeInit, nodeFinal)) Then
            Dim v1 As Vector = New Vector(node.x - nodeInit.x, node.y - nodeInit.y, node.z - nodeInit.z)
            Dim length As Double = v1.GetLengthOfVector
            Dim v2 As Vector = New Vector(nodeFinal.x - nodeInit.x, nodeFinal.y - nodeInit.y, nodeFinal.z - nodeInit.z)
            Dim length2 As Double = v2.GetLengthOfVector
            Dim vector As Vector = New Vector
            vector.x = LinearInterpolation(0, valueLoadInit.x, length2, valueLoadFinal.x, length)
            vector.y = LinearInterpolation(0, valueLoadInit.y, length2, valueLoadFinal.y, length)
            vector.z = LinearInterpolation(0, valueLoadInit.z, length2, valueLoadFinal.z, length)
            Return vector
        End If
        Return Nothing
    End Function

    Public Sub ReverseNodesAndValues()
        Dim aux As Node
        aux = New Node(nodeInit.x, nodeInit.y, nodeInit.z)
        nodeInit = New Node(nodeFinal.x, nodeFinal.y, nodeFinal.z)
        nodeFinal = aux
        Dim auxV As Vector
        auxV = New Vector(valueLoadInit.x, valueLoadInit.y, valueLoadInit.z)
        valueLoadInit = New Vector(valueLoadFinal.x, valueLoadFinal.y, valueLoadFinal.z)
        valueLoadFinal = auxV
    End Sub

    Private Function LinearInterpolation(x0 As Double, y0 As Double, x1 As Double, y1 As Double, x As Double) As Double
        Return y0 * (x - x1) / (x0 - x1) + y1 * (x - x0) / (x1 - x0)
    End Function

End Class
