''' <summary>
''' One water table: its name and the specific weight of its water.
''' </summary>
Public Class HydroFunction

    Public Property name As String
    Public Property specificWeight As Double

    Public Sub New(name As String, specificWeight As Double)
        Me.name = name
        Me.specificWeight = specificWeight
    End Sub

    ''' <summary>
    ''' Runtime types must match exactly, and the name and the specific weight must be equal, the
    ''' weight compared exactly.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If (obj Is Nothing OrElse Not obj.GetType.Equals(Me.GetType)) Then Return False

        Dim ob As HydroFunction
        ob = TryCast(obj, HydroFunction)
        If ob Is Nothing Then Return False

        If (ob.name = Me.name And ob.specificWeight = Me.specificWeight) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
