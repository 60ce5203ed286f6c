' Represents the Möbius map z → (Az + B)/(Cz + D) through four complex coefficients.
' ForwardTransform and InverseTransform evaluate the map and its inverse by hand-written complex
' arithmetic. Both treat an infinite input as the point at infinity, and both return
' ComplexInfinity when a denominator is nearly zero. Multiply composes maps as 2×2 matrix
' products, and Inverse returns the adjugate coefficients that InverseTransform uses.
Namespace MiveNex.FractalTools
Public Structure MobiusTransform
    Public A As ComplexNumber
    Public B As ComplexNumber
    Public C As ComplexNumber
    Public D As ComplexNumber

    ''' <summary>
    ''' Compared against squared magnitudes, so a denominator counts as zero when its modulus is
    ''' below 1e-12.
    ''' </summary>
    Private Const EpsSqr As Double = 1.0E-24

    ''' <summary>
    ''' The division multiplies the numerator by the conjugate of the denominator and divides by the
    ''' denominator's squared modulus.
    ''' </summary>
    Public Function ForwardTransform(ByVal z As ComplexNumber) As ComplexNumber
        'handle ComplexInfinity
        If Double.IsInfinity(z.R) OrElse Double.IsInfinity(z.I) Then
            'transform: (a / c)
            Dim denominatorIi As Double = C.R * C.R + C.I * C.I
            ' When C is near zero the map is affine, and infinity maps to infinity.
            If denominatorIi < EpsSqr Then Return ComplexConstants.ComplexInfinity
            Dim limit As ComplexNumber
            ' This is A/C computed as A times the conjugate of C over |C|². For example, A = 2 and
            ' C = 1 give a limit of 2.
            limit.R = (A.R * C.R + A.I * C.I) / denominatorIi
            limit.I = (A.I * C.R - A.R * C.I) / denominatorIi
            Return limit
        End If

        'calculate the denominator
        ' denominator = c * z + d
        Dim denominator As ComplexNumber
        denominator.R = C.R * z.R - C.I * z.I + D.R
        denominator.I = C.R * z.I + C.I * z.R + D.I
        Dim denominatorI As Double = denominator.R * denominator.R + denominator.I * denominator.I
        ' z is at or near the pole -D/C, so the result is treated as infinity.
        If denominatorI < EpsSqr Then Return ComplexConstants.ComplexInfinity

        'calculate the result
        ' numerator = a * z + b
        Dim numerator As ComplexNumber
        numerator.R = A.R * z.R - A.I * z.I + B.R
        numerator.I = A.R * z.I + A.I * z.R + B.I
        ' result = numerator / denominator
        Dim result As ComplexNumber
        ' Worked example: with A = 1, B = 0, C = 0, D = 2 and z = 4, the denominator is 2 with
        ' squared modulus 4 and the numerator is 4. The result is 4·2/4 = 2.
        result.R = (numerator.R * denominator.R + numerator.I * denominator.I) / denominatorI
        result.I = (numerator.I * denominator.R - numerator.R * denominator.I) / denominatorI
        Return result
    End Function

    ''' <summary>
    ''' Evaluates (Dz - B)/(-Cz + A). This needs no division by AD - BC, because scaling all four
    ''' coefficients leaves a Möbius map unchanged.
    ''' </summary>
    Public Function InverseTransform(ByVal z As ComplexNumber) As ComplexNumber
        'handle ComplexInfinity
        If Double.IsInfinity(z.R) OrElse Double.IsInfinity(z.I) Then
            'transform: - (d / c)
            Dim denominatorIi As Double = C.R * C.R + C.I * C.I
            If denominatorIi < EpsSqr Then Return ComplexConstants.ComplexInfinity
            Dim limit As ComplexNumber
            ' Infinity maps back to -D/C, computed through the conjugate of C.
            limit.R = -(D.R * C.R + D.I * C.I) / denominatorIi
            limit.I = -(D.I * C.R - D.R * C.I) / denominatorIi
            Return limit
        End If

        'calculate the denominator
        ' denominator = - c * z + a
        Dim denominator As ComplexNumber
        denominator.R = -(C.R * z.R - C.I * z.I) + A.R
        denominator.I = -(C.R * z.I + C.I * z.R) + A.I
        Dim denominatorI As Double = denominator.R * denominator.R + denominator.I * denominator.I
        If denominatorI < EpsSqr Then Return ComplexConstants.ComplexInfinity

        'calculate the result
        ' numerator = d * z - b
        Dim numerator As ComplexNumber
        numerator.R = D.R * z.R - D.I * z.I - B.R
        numerator.I = D.R * z.I + D.I * z.R - B.I
        'result = numerator / denominator
        Dim result As ComplexNumber
        result.R = (numerator.R * denominator.R + numerator.I * denominator.I) / denominatorI
        result.I = (numerator.I * denominator.R - numerator.R * denominator.I) / denominatorI
        Return result
    End Function

    ''' <summary>
    ''' The adjugate (D, -B; -C, A), the map that InverseTransform applies.
    ''' </summary>
    Public Function Inverse() As MobiusTransform
        ' Multiplying a transform by this adjugate gives the identity matrix scaled by AD - BC,
        ' which is the same map as the identity.
        Dim m As MobiusTransform
        m.A = D
        m.B = ComplexNumber.Negate(B)
        m.C = ComplexNumber.Negate(C)
        m.D = A
        Return m
    End Function

    ''' <summary>
    ''' Returns the image of z = 0, which is B/D, or ComplexInfinity when D is near zero.
    ''' </summary>
    Public Function ForwardTransform0() As ComplexNumber
        Dim denominatorI As Double = D.R * D.R + D.I * D.I
        If denominatorI < EpsSqr Then Return ComplexConstants.ComplexInfinity

        Dim result As ComplexNumber
        result.R = (B.R * D.R + B.I * D.I) / denominatorI
        result.I = (B.I * D.R - B.R * D.I) / denominatorI
        Return result
    End Function

#Region " Static methods "

    Public Shared Function Identity() As MobiusTransform
        Dim m As MobiusTransform
        m.A = ComplexConstants.ComplexOne
        m.B = ComplexConstants.ComplexZero
        m.C = ComplexConstants.ComplexZero
        m.D = ComplexConstants.ComplexOne
        Return m
    End Function

    ''' <summary>
    ''' Computes the matrix product m1·m2. As a map, the result applies m2 first and then m1.
    ''' </summary>
    Public Shared Function Multiply(ByVal m1 As MobiusTransform, ByVal m2 As MobiusTransform) As MobiusTransform
        Dim m As MobiusTransform
        m.A = ComplexNumber.Add(ComplexNumber.Multiply(m1.A, m2.A), ComplexNumber.Multiply(m1.B, m2.C))
        m.B = ComplexNumber.Add(ComplexNumber.Multiply(m1.A, m2.B), ComplexNumber.Multiply(m1.B, m2.D))
        m.C = ComplexNumber.Add(ComplexNumber.Multiply(m1.C, m2.A), ComplexNumber.Multiply(m1.D, m2.C))
        m.D = ComplexNumber.Add(ComplexNumber.Multiply(m1.C, m2.B), ComplexNumber.Multiply(m1.D, m2.D))
        Return m
    End Function

    ''' <summary>
    ''' m3 is applied first, then m2, then m1.
    ''' </summary>
    Public Shared Function Multiply3(ByVal m1 As MobiusTransform, ByVal m2 As MobiusTransform, ByVal m3 As MobiusTransform) As MobiusTransform
        Return Multiply(m1, Multiply(m2, m3))
    End Function

#End Region 'Static methods

End Structure

End Namespace
