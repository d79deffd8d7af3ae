''' <summary>
''' Stores a point or direction as three doubles and supplies the behaviour Vector inherits: text
''' output, translation in place and value equality. Output uses the invariant culture, so the
''' decimal separator is a dot whatever the machine's regional settings.
''' </summary>
Public Class Entity3D

    Dim _x As Double
    Public Property x As Double
        Get
            Return _x
        End Get
        Set(value As Double)
            _x = value
        End Set
    End Property
    Dim _y As Double
    Public Property y As Double
        Get
            Return _y
        End Get
        Set(value As Double)
            _y = value
        End Set
    End Property
    Dim _z As Double
    Public Property z As Double
        Get
            Return _z
        End Get
        Set(value As Double)
            _z = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(x As Double, y As Double, z As Double)
        Me.x = x
        Me.y = y
        Me.z = z
    End Sub

    Public Overrides Function ToString() As String
        ' Full form with eight decimals in exponent notation, space-separated, always including z.
        Return Me.x.ToString("E8", System.Globalization.CultureInfo.InvariantCulture) + " " +
                Me.y.ToString("E8", System.Globalization.CultureInfo.InvariantCulture) + " " +
                Me.z.ToString("E8", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Short form with two decimals. When is3D is False the z value is left out, so a 2D model gets
    ''' two numbers; for example, x = 1234.5 prints as 1.23E+003.
    ''' </summary>
    Public Overloads Function ToString(is3D As Boolean) As String
        If (is3D) Then
            Return Me.x.ToString("E2", System.Globalization.CultureInfo.InvariantCulture) + " " +
                    Me.y.ToString("E2", System.Globalization.CultureInfo.InvariantCulture) + " " +
                    Me.z.ToString("E2", System.Globalization.CultureInfo.InvariantCulture)
        Else
            Return Me.x.ToString("E2", System.Globalization.CultureInfo.InvariantCulture) + " " +
                    Me.y.ToString("E2", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

    ''' <summary>
    ''' Shifts this entity in place by the vector's components and returns nothing new.
    ''' </summary>
    Public Sub AddVector(vector As Vector)
        Me.x += vector.x
        Me.y += vector.y
        Me.z += vector.z
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Requires the exact same runtime type, so a Vector never equals an Entity3D at the same
        ' coordinates. Coordinates are then compared exactly, with no tolerance.
        If (obj Is Nothing OrElse Not obj.GetType.Equals(Me.GetType)) Then Return False

        Dim ob As Entity3D
        ob = TryCast(obj, Entity3D)
        If ob Is Nothing Then Return False

        If (ob.x = Me.x And ob.y = Me.y And ob.z = Me.z) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
