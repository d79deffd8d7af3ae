''' <summary>
''' Holds the end releases of one element as two NodeRelaxation records, n1 for the first node and
''' n2 for the second, plus the element number and the dimension that controls the output.
''' ReverseNodes swaps the ends by building fresh copies, so the swapped records share no instance
''' with the old ones. The KeepOnly methods reset the other end to the all-ones default, which
''' HasSomeDOFsRelaxed then reads as unreleased. ToString writes one "ELEM" line with three values
''' per node when dimension is 2 and seven otherwise.
''' </summary>
Public Class BeamRelaxation

    Public Property n1 As New NodeRelaxation
    Public Property n2 As New NodeRelaxation
    Public Property dimension As Integer
    Public Property elemNumber As Integer

    Public Sub New(node1Relax, node2Relax, dimension, elemNumber)
        n1 = DirectCast(node1Relax, NodeRelaxation)
        n2 = DirectCast(node2Relax, NodeRelaxation)
        Me.dimension = dimension
        Me.elemNumber = elemNumber
    End Sub

    Public Sub ReverseNodes()
        Dim aux As NodeRelaxation
        aux = New NodeRelaxation(n1.dof1, n1.dof2, n1.dof3, n1.dof4, n1.dof5, n1.dof6, n1.dof7)
        n1 = New NodeRelaxation(n2.dof1, n2.dof2, n2.dof3, n2.dof4, n2.dof5, n2.dof6, n2.dof7)
        n2 = aux
    End Sub

    Public Overrides Function ToString() As String
        If (dimension = 2) Then
            Return "      ELEM   " + elemNumber.ToString + "     " + n1.dof1.ToString + "  " + n1.dof2.ToString + "  " + n1.dof3.ToString +
                "      " + n2.dof1.ToString + "  " + n2.dof2.ToString + "  " + n2.dof3.ToString
        Else
            Return "      ELEM   " + elemNumber.ToString + "     " + n1.dof1.ToString + "  " + n1.dof2.ToString + "  " + n1.dof3.ToString +
                "  " + n1.dof4.ToString + "  " + n1.dof5.ToString + "  " + n1.dof6.ToString + "  " + n1.dof7.ToString +
                "      " + n2.dof1.ToString + "  " + n2.dof2.ToString + "  " + n2.dof3.ToString +
                "  " + n2.dof4.ToString + "  " + n2.dof5.ToString + "  " + n2.dof6.ToString + "  " + n2.dof7.ToString
        End If
    End Function

    Public Function HasSomeDOFsRelaxed() As Boolean
        ' True when either end has any value other than 1. For example, n1 all ones and n2.dof3 =
        ' 0 gives True.
        If (n1.HasSomeDOFRelaxed() Or n2.HasSomeDOFRelaxed()) Then
            Return True
        End If
        Return False
    End Function

    Public Sub KeepOnlyFirstNodeRelax()
        n2 = New NodeRelaxation
    End Sub

    Public Sub KeepOnlySecondNodeRelax()
        n1 = New NodeRelaxation
    End Sub

End Class
