' Holds shared complex values for infinity, NaN, zero, one and the imaginary unit, each built once
' through the ComplexNumber two-argument constructor and used without an instance.
Option Strict On
Option Explicit On
Option Infer On

Namespace MiveNex.FractalTools

    Public Class ComplexConstants

        ''' <summary>
        ''' Both parts are set to positive infinity, so either part alone reads as infinite.
        ''' </summary>
        Public Shared ComplexInfinity As ComplexNumber = New ComplexNumber( _
            Double.PositiveInfinity, Double.PositiveInfinity)
        Public Shared ComplexNaN As ComplexNumber = New ComplexNumber( _
            Double.NaN, Double.NaN)
        Public Shared ComplexZero As ComplexNumber = New ComplexNumber(0, 0)
        Public Shared ComplexOne As ComplexNumber = New ComplexNumber(1, 0)
        Public Shared ComplexI As ComplexNumber = New ComplexNumber(0, 1)

    End Class

End Namespace
