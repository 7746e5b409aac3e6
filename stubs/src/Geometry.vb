' Stand-in for the CAD program (AutoCAD / BricsCAD), not the real API: points, vectors, matrices, colours.
#If BRX Then
Namespace Teigha.Geometry
#Else
Namespace Autodesk.AutoCAD.Geometry
#End If
Public Structure Point3d
    Public ReadOnly X, Y, Z As Double
    Public Sub New(x As Double, y As Double, z As Double)
        Me.X = x : Me.Y = y : Me.Z = z
    End Sub
    Public Function GetVectorTo(p As Point3d) As Vector3d
        Return New Vector3d(p.X - X, p.Y - Y, p.Z - Z)
    End Function
    Public Function TransformBy(m As Matrix3d) As Point3d
        Return New Point3d(X * m.Sx + m.Tx, Y * m.Sy + m.Ty, Z * m.Sz + m.Tz)
    End Function
End Structure

Public Structure Vector3d
    Public ReadOnly X, Y, Z As Double
    Public Sub New(x As Double, y As Double, z As Double)
        Me.X = x : Me.Y = y : Me.Z = z
    End Sub
End Structure

Public Structure Scale3d
    Public ReadOnly X, Y, Z As Double
    Public Sub New(s As Double)
        Me.New(s, s, s)
    End Sub
    Public Sub New(x As Double, y As Double, z As Double)
        Me.X = x : Me.Y = y : Me.Z = z
    End Sub
End Structure

' Only a scaling along the axes followed by a move: p' = S*p + T.
Public Structure Matrix3d
    Friend ReadOnly Sx, Sy, Sz, Tx, Ty, Tz As Double
    Friend Sub New(sx As Double, sy As Double, sz As Double, tx As Double, ty As Double, tz As Double)
        Me.Sx = sx : Me.Sy = sy : Me.Sz = sz : Me.Tx = tx : Me.Ty = ty : Me.Tz = tz
    End Sub
    Public Shared Function Displacement(v As Vector3d) As Matrix3d
        Return New Matrix3d(1, 1, 1, v.X, v.Y, v.Z)
    End Function
End Structure
End Namespace

#If BRX Then
Namespace Teigha.Colors
#Else
Namespace Autodesk.AutoCAD.Colors
#End If
Public Enum ColorMethod : ByLayer = 192 : ByBlock = 193 : ByAci = 195 : End Enum

Public Class Color
    Public ReadOnly Property ColorMethod As ColorMethod
    Public ReadOnly Property ColorIndex As Integer
    Public Shared Function FromColorIndex(method As ColorMethod, index As Integer) As Color
        Return New Color With {._ColorMethod = method, ._ColorIndex = index}
    End Function
End Class
End Namespace
