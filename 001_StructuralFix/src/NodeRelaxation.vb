''' <summary>
''' Holds seven release values for a node, in which 1 means the degree of freedom is kept and any
''' other value marks it as released. The parameterless and three-value constructors fill every
''' value they are not given with 1, so only values passed in explicitly can count as released.
''' </summary>
Public Class NodeRelaxation

    Public Property dof1 As Double
    Public Property dof2 As Double
    Public Property dof3 As Double
    Public Property dof4 As Double
    Public Property dof5 As Double
    Public Property dof6 As Double
    Public Property dof7 As Double

    Public Sub New()
        dof1 = 1
        dof2 = 1
        dof3 = 1
        dof4 = 1
        dof5 = 1
        dof6 = 1
        dof7 = 1
    End Sub

    Public Function HasSomeDOFRelaxed() As Boolean
        ' Any single value other than 1, such as dof2 = 0.5, makes this return True.
        If (dof1 = 1 And dof2 = 1 And dof3 = 1 And dof4 = 1 And dof5 = 1 And dof6 = 1 And dof7 = 1) Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Sub New(dof1, dof2, dof3)
        Me.dof1 = dof1
        Me.dof2 = dof2
        Me.dof3 = dof3
        Me.dof4 = 1
        Me.dof5 = 1
        Me.dof6 = 1
        Me.dof7 = 1
    End Sub

    Public Sub New(dof1, dof2, dof3, dof4, dof5, dof6, dof7)
        Me.dof1 = dof1
        Me.dof2 = dof2
        Me.dof3 = dof3
        Me.dof4 = dof4
        Me.dof5 = dof5
        Me.dof6 = dof6
        Me.dof7 = dof7
    End Sub

End Class
