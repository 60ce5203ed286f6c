' Holds a 2D affine map as six coefficients, sending (x, y) to (A*x + B*y + E, C*x + D*y + F),
' with points carried as the real and imaginary parts of a ComplexNumber. Instance methods either
' apply the map or its inverse to a point, or change the coefficients in place so that rotation,
' scaling, reflection and translation act on the output side. Shared methods build an identity and
' compose maps.
Option Explicit On 

Imports MiveNex.Geometry

Namespace MiveNex.FractalTools
Public Structure AffineTransform

#Region " Constants "

    Private Const EpsSqr As Double = 0.000000000000000000000001R

#End Region

#Region " Public Instance Methods "

    Public Function ForwardTransform(ByVal z As ComplexNumber) As ComplexNumber
        Dim w As ComplexNumber

        w.R = Me.A * z.R + Me.B * z.I + Me.E
        w.I = Me.C * z.R + Me.D * z.I + Me.F

        Return w
    End Function

    Public Function InverseTransform(ByVal z As ComplexNumber) As ComplexNumber
        Dim w As ComplexNumber
        Dim det As Double

        ' A zero determinant means the linear part is singular, so no single preimage exists and
        ' ComplexInfinity is returned.
        det = Me.A * Me.D - Me.B * Me.C
        If (det = 0) Then
            Return ComplexConstants.ComplexInfinity
        End If

        ' Solves the forward equations for the original point; for example, with A=D=2, E=1 and
        ' the other coefficients 0, the point (3, 2) gives det 4 and maps back to (1, 1).
        w.R = (Me.D * z.R - Me.B * z.I + (Me.B * Me.F - Me.E * Me.D)) / det
        w.I = (-Me.C * z.R + Me.A * z.I - (Me.A * Me.F - Me.E * Me.C)) / det

        Return w
    End Function

    Public Function Inverse() As AffineTransform
        Dim at As AffineTransform
        Dim det As Double

        det = A * D - B * C

        at.A = D / det
        at.B = -B / det
        at.C = -C / det
        at.D = A / det
        at.E = (B * F - E * D) / det
        at.F = -(A * F - E * C) / det

        Return at
    End Function

    Public Sub ReflectAboutXAxis()
        Me.C = -Me.C
        Me.D = -Me.D
        Me.F = -Me.F
    End Sub

    ''' <summary>
    ''' Scaling every coefficient, the offsets included, scales the output about the origin.
    ''' </summary>
    Public Sub Scale(ByVal s As Double)
        Me.A *= s
        Me.C *= s
        Me.B *= s
        Me.D *= s
        Me.E *= s
        Me.F *= s
    End Sub

    ''' <summary>
    ''' Premultiplies by a rotation through ang radians, so each output point turns counterclockwise
    ''' about the origin. t holds the new A, B or E while its partner is computed from the old
    ''' value.
    ''' </summary>
    Public Sub Rotate(ByVal ang As Double)
        Dim ca As Double
        Dim sa As Double
        Dim t As Double

        ca = System.Math.Cos(ang)
        sa = System.Math.Sin(ang)

        t = ca * Me.A - sa * Me.C
        Me.C = sa * Me.A + ca * Me.C
        Me.A = t

        t = ca * Me.B - sa * Me.D
        Me.D = sa * Me.B + ca * Me.D
        Me.B = t

        t = ca * Me.E - sa * Me.F
        Me.F = sa * Me.E + ca * Me.F
        Me.E = t
    End Sub

    Public Sub Translate(ByVal p As ComplexNumber)
        Me.E = Me.E + p.R
        Me.F = Me.F + p.I
    End Sub

    Public Sub Translate(ByVal x As Double, ByVal y As Double)
        Me.E = Me.E + x
        Me.F = Me.F + y
    End Sub

#End Region

#Region " Public Shared Methods "

    Public Shared Function Identity() As AffineTransform
        Dim result As AffineTransform

        result.A = 1
        result.B = 0
        result.C = 0
        result.D = 1
        result.E = 0
        result.F = 0

        Return result
    End Function

    ''' <summary>
    ''' The result applies a2 first and then a1; for example, with a1 having E=1 and a2 scaling by
    ''' 2, the point (1, 1) goes to (2, 2) and then to (3, 2).
    ''' </summary>
    Public Shared Function Multiply(ByVal a1 As AffineTransform, ByVal a2 As AffineTransform) As AffineTransform
        Dim result As AffineTransform

        result.A = a1.A * a2.A + a1.B * a2.C
        result.B = a1.A * a2.B + a1.B * a2.D
        result.C = a1.C * a2.A + a1.D * a2.C
        result.D = a1.C * a2.B + a1.D * a2.D
        result.E = a1.A * a2.E + a1.B * a2.F + a1.E
        result.F = a1.C * a2.E + a1.D * a2.F + a1.F

        Return result
    End Function

    ''' <summary>
    ''' The rightmost transform, a3, acts first, then a2, then a1.
    ''' </summary>
    Public Shared Function Multiply3(ByVal a1 As AffineTransform, ByVal a2 As AffineTransform, ByVal a3 As AffineTransform) As AffineTransform
        Return Multiply(a1, Multiply(a2, a3))
    End Function

#End Region

#Region " Public Instance Fields "

    Public A As Double
    Public B As Double
    Public C As Double
    Public D As Double
    Public E As Double
    Public F As Double

#End Region

End Structure
End Namespace
