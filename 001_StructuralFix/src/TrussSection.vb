''' <summary>
''' Holds a truss cross-section's name, area, resStr and material number, and compares sections by
''' value.
''' </summary>
Public Class TrussSection

    Public Property secName As String
    Public Property area As Double
    Public Property resStr As Double
    Public Property matNum As Integer

    ''' <summary>
    ''' Numeric fields arrive as strings and are converted by Visual Basic's implicit conversion,
    ''' which throws InvalidCastException on text that is not a number.
    ''' </summary>
    Public Sub New(secName As String, area As String, resStr As String, matNum As String)
        Me.secName = secName
        Me.area = area
        Me.resStr = resStr
        Me.matNum = matNum
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean
        If (obj Is Nothing OrElse Not obj.GetType.Equals(Me.GetType)) Then Return False

        Dim ob As TrussSection
        ob = TryCast(obj, TrussSection)
        If ob Is Nothing Then Return False

        ' Sections match only when all four fields are equal, with area and resStr compared
        ' exactly.
        If (ob.secName = Me.secName And ob.area = Me.area And ob.resStr = Me.resStr And ob.matNum = Me.matNum) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
