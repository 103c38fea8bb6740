' Stand-in for the CAD host (AutoCAD / BricsCAD .NET API, Geometry): plain 3D points, vectors and
' matrices, as far as the TORTERIO code and its examples call them. Not the maker's library.
#If BRX Then
Namespace Teigha.Geometry
#Else
Namespace Autodesk.AutoCAD.Geometry
#End If

    Public Structure Point3d
        Public ReadOnly X As Double, Y As Double, Z As Double
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property
        Public Function TransformBy(ByVal m As Matrix3d) As Point3d
            Return m.Apply(X, Y, Z, 1)
        End Function
        Public Function GetVectorTo(ByVal p As Point3d) As Vector3d
            Return New Vector3d(p.X - X, p.Y - Y, p.Z - Z)
        End Function
        Public Function DistanceTo(ByVal p As Point3d) As Double
            Return GetVectorTo(p).Length
        End Function
        Public Shared Operator =(ByVal p As Point3d, ByVal q As Point3d) As Boolean
            Return p.X = q.X AndAlso p.Y = q.Y AndAlso p.Z = q.Z
        End Operator
        Public Shared Operator <>(ByVal p As Point3d, ByVal q As Point3d) As Boolean
            Return Not p = q
        End Operator
        Public Function IsEqualTo(ByVal p As Point3d) As Boolean
            Return DistanceTo(p) < 0.000000001
        End Function
        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z)
        End Function
    End Structure

    Public Structure Vector3d
        Public ReadOnly X As Double, Y As Double, Z As Double
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Shared ReadOnly Property ZAxis As Vector3d
            Get
                Return New Vector3d(0, 0, 1)
            End Get
        End Property
        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property
        Public Function GetNormal() As Vector3d
            Return Me * (1 / Length)
        End Function
        Public Function TransformBy(ByVal m As Matrix3d) As Vector3d
            Dim p As Point3d = m.Apply(X, Y, Z, 0)
            Return New Vector3d(p.X, p.Y, p.Z)
        End Function
        ''' <summary>angle of the vector in the XY plane, 0..2π</summary>
        Friend ReadOnly Property AngleXY As Double
            Get
                Dim a As Double = Math.Atan2(Y, X)
                If a < 0 Then a += 2 * Math.PI
                If a >= 2 * Math.PI - 0.000000000001 Then a = 0
                Return a
            End Get
        End Property
        Public Shared Operator *(ByVal v As Vector3d, ByVal f As Double) As Vector3d
            Return New Vector3d(v.X * f, v.Y * f, v.Z * f)
        End Operator
        Public Shared Operator -(ByVal v As Vector3d) As Vector3d
            Return v * -1
        End Operator
        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z)
        End Function
    End Structure

    Public Structure Scale3d
        Public ReadOnly X As Double, Y As Double, Z As Double
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Sub New(ByVal f As Double)
            Me.New(f, f, f)
        End Sub
        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z)
        End Function
    End Structure

    ''' <summary>affine 4x4 matrix, row major, applied to column vectors</summary>
    Public Structure Matrix3d
        Private pM() As Double
        Private Sub New(ByVal m() As Double)
            pM = m
        End Sub
        Private ReadOnly Property M As Double()
            Get
                If pM Is Nothing Then Return New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1}
                Return pM
            End Get
        End Property
        Friend Function Apply(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal w As Double) As Point3d
            Dim a() As Double = M
            Return New Point3d(a(0) * x + a(1) * y + a(2) * z + a(3) * w,
                               a(4) * x + a(5) * y + a(6) * z + a(7) * w,
                               a(8) * x + a(9) * y + a(10) * z + a(11) * w)
        End Function
        Public Shared Operator *(ByVal a As Matrix3d, ByVal b As Matrix3d) As Matrix3d
            Dim r(15) As Double, ma() As Double = a.M, mb() As Double = b.M
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    For k As Integer = 0 To 3
                        r(i * 4 + j) += ma(i * 4 + k) * mb(k * 4 + j)
                    Next
                Next
            Next
            Return New Matrix3d(r)
        End Operator
        Public Shared Function Displacement(ByVal v As Vector3d) As Matrix3d
            Return New Matrix3d(New Double() {1, 0, 0, v.X, 0, 1, 0, v.Y, 0, 0, 1, v.Z, 0, 0, 0, 1})
        End Function
        Friend Shared Function Scaling(ByVal s As Scale3d, ByVal center As Point3d) As Matrix3d
            Dim c As New Vector3d(center.X, center.Y, center.Z)
            Return Displacement(c) * New Matrix3d(New Double() {s.X, 0, 0, 0, 0, s.Y, 0, 0, 0, 0, s.Z, 0, 0, 0, 0, 1}) * Displacement(-c)
        End Function
        ''' <summary>rotation by angle (radians, counter-clockwise) about the axis through center</summary>
        Public Shared Function Rotation(ByVal angle As Double, ByVal axis As Vector3d, ByVal center As Point3d) As Matrix3d
            Dim u As Vector3d = axis.GetNormal, c As Double = Math.Cos(angle), s As Double = Math.Sin(angle), t As Double = 1 - c
            Dim r As New Matrix3d(New Double() {
                t * u.X * u.X + c, t * u.X * u.Y - s * u.Z, t * u.X * u.Z + s * u.Y, 0,
                t * u.X * u.Y + s * u.Z, t * u.Y * u.Y + c, t * u.Y * u.Z - s * u.X, 0,
                t * u.X * u.Z - s * u.Y, t * u.Y * u.Z + s * u.X, t * u.Z * u.Z + c, 0,
                0, 0, 0, 1})
            Dim cv As New Vector3d(center.X, center.Y, center.Z)
            Return Displacement(cv) * r * Displacement(-cv)
        End Function
        Public Overrides Function ToString() As String
            Return "(" & String.Join(",", M.Select(Function(d) d.ToString(Globalization.CultureInfo.InvariantCulture))) & ")"
        End Function
    End Structure

    Partial Public Class Point3dCollection
        Inherits System.Collections.ObjectModel.Collection(Of Point3d)
    End Class

End Namespace
