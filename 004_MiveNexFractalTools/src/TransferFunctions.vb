' Shapes a value between 0 and 1 with one of several response curves (log, exp, root, power,
' elliptic, S-shaped, and their mirror images) and clamps the result to 0..1. `TransferFunction`
' holds the curve maths and comes in two forms. One form reads a precomputed
' `TransferPowerDescriptor`; the other takes a raw power and caches common logarithms. It also
' maps values into histogram-style buckets and converts between integer slider settings and
' powers. `TransferProcessor` wraps one named curve setting with XML load and save. Its `Solidify`
' or `ResetTransferPower` must run before `Transform`, because those are the only places its
' cached descriptor is rebuilt.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

    Public Class TransferFunction

        ''' <summary>
        ''' Member order matters: `TransferFunctionTypeDescriptors` lists display names in this same
        ''' order, so a name can be found by the enum's ordinal.
        ''' </summary>
        Public Enum TransferFunctionType
            Linear
            Log
            InvertedExp
            Root
            InvertedPower
            InvertedElliptic
            Elliptic
            Power
            InvertedRoot
            Exp
            InvertedLog
            Sigmoid
            InverseSigmoid
        End Enum

        ''' <summary>
        ''' Caches the power together with its reciprocal, its natural log and the log's reciprocal,
        ''' so the per-value curve code multiplies instead of calling `Math.Log` or dividing each
        ''' time.
        ''' </summary>
        Structure TransferPowerDescriptor
            Dim Power As Double
            Dim LogPower As Double ' Natural log power. (Ln(power))
            Dim RecipPower As Double
            Dim RecipLogPower As Double
            Public Sub Reset(ByVal power As Single)
                ' Powers are lifted to at least 1.000001 so that `Math.Log(power)` and `power - 1`
                ' are both positive; the Log and Exp curves divide by them. For example, Reset(1)
                ' stores Power 1.000001 and LogPower of about 1e-6.
                Dim validPower As Double = Math.Max(1.000001, power)
                Dim lnPower = Math.Log(validPower)
                Me.Power = validPower
                Me.LogPower = lnPower
                Me.RecipPower = 1.0# / validPower
                Me.RecipLogPower = 1.0# / lnPower
            End Sub
        End Structure

        ''' <summary>
        ''' The array is built once on first call and the same instance is returned to every caller,
        ''' so any change a caller makes to it is seen by all later callers.
        ''' </summary>
        Public Shared Function TransferFunctionTypeDescriptors() As String()
            Static descriptors() As String
            If descriptors Is Nothing Then
                descriptors = New String() {"Linear", "Log", "Inverted Exp", "Root", "Inverted Power", "Inverted Elliptic", "Elliptic", "Power", "Inverted Root", "Exp", "Inverted Log", "Sigmoid", "Inverse Sigmoid"}
            End If
            Return descriptors
        End Function

        ''' <summary>
        ''' Applies the chosen curve using the descriptor's precomputed values; the input should
        ''' already lie in 0..1, and only the output is clamped. `Linear` has no case, so the value
        ''' passes through unchanged apart from the final clamp.
        ''' </summary>
        Public Shared Function Transform(ByVal v As Double, ByVal transferFunction As TransferFunctionType, ByVal transferPower As TransferPowerDescriptor) As Double
            Select Case transferFunction
                Case TransferFunctionType.Log
                    ' (ln(v*(p-1)+1))/ln p maps 0 to 0 and 1 to 1. With p = 10 and v = 0.5 it
                    ' gives ln 5.5 / ln 10, about 0.740.
                    v = Math.Log((v * (transferPower.Power - 1)) + 1) * transferPower.RecipLogPower
                Case TransferFunctionType.InvertedLog
                    ' Each Inverted case computes 1 - f(1 - v), which reflects the curve through
                    ' the point (0.5, 0.5) while keeping both endpoints fixed.
                    v = 1 - v
                    v = Math.Log((v * (transferPower.Power - 1)) + 1) * transferPower.RecipLogPower
                    v = 1 - v
                Case TransferFunctionType.Root
                    v = Math.Pow(v, transferPower.RecipPower)
                Case TransferFunctionType.InvertedRoot
                    v = 1 - v
                    v = Math.Pow(v, transferPower.RecipPower)
                    v = 1 - v
                Case TransferFunctionType.Power
                    v = Math.Pow(v, transferPower.Power)
                Case TransferFunctionType.InvertedPower
                    v = 1 - v
                    v = Math.Pow(v, transferPower.Power)
                    v = 1 - v
                Case TransferFunctionType.Exp
                    ' This is (p^v - 1)/(p - 1), the inverse of the Log curve. With p = 10 and v =
                    ' 0.5 it gives (3.162 - 1)/9, about 0.240.
                    v = (Math.Exp(v * transferPower.LogPower) - 1) / (transferPower.Power - 1)
                Case TransferFunctionType.InvertedExp
                    v = 1 - v
                    v = (Math.Exp(v * transferPower.LogPower) - 1) / (transferPower.Power - 1)
                    v = 1 - v
                Case TransferFunctionType.Elliptic
                    ' 1 - (1 - v^p)^(1/p) traces a superellipse arc. With p = 2 it is a quarter
                    ' circle, so v = 0.6 gives 1 - sqrt(0.64) = 0.2.
                    v = 1 - Math.Pow(1 - Math.Pow(v, transferPower.Power), transferPower.RecipPower)
                Case TransferFunctionType.InvertedElliptic
                    v = 1 - v
                    v = 1 - Math.Pow(1 - Math.Pow(v, transferPower.Power), transferPower.RecipPower)
                    v = 1 - v
                Case TransferFunctionType.Sigmoid
                    ' Each half of the range is stretched to 0..1, raised to the power and
                    ' squeezed back, giving an S-curve that is flat at both ends. With p = 2, v =
                    ' 0.25 becomes 0.5^2/2 = 0.125, and v = 0.75 mirrors to 0.875.
                    If v <= 0.5 Then
                        v *= 2
                        v = Math.Pow(v, transferPower.Power)
                        v /= 2
                    Else
                        v = 1 - ((v - 0.5) * 2)
                        v = Math.Pow(v, transferPower.Power)
                        v = ((1 - v) * 0.5) + 0.5
                    End If
                Case TransferFunctionType.InverseSigmoid
                    ' Uses the reciprocal power, so the curve is steep near 0 and 1 and flat
                    ' around 0.5.
                    If v <= 0.5 Then
                        v *= 2
                        v = Math.Pow(v, transferPower.RecipPower)
                        v /= 2
                    Else
                        v = 1 - ((v - 0.5) * 2)
                        v = Math.Pow(v, transferPower.RecipPower)
                        v = ((1 - v) * 0.5) + 0.5
                    End If
            End Select
            If (v < 0) Then
                v = 0
            End If
            If (v > 1) Then
                v = 1
            End If
            Return v
        End Function

        ''' <summary>
        ''' Step size shared by the log cache below and the default scale of PercentToPower and
        ''' PowerToPercent.
        ''' </summary>
        Private Const ScaleFactor As Double = 1 / 4

        ''' <summary>
        ''' Takes a raw power instead of a descriptor. It clamps the input to 0..1 and the power to
        ''' at least 1 before applying the same curves.
        ''' </summary>
        Public Shared Function Transform(ByVal v As Double, ByVal transferFunction As TransferFunctionType, ByVal power As Double) As Double
            ' Cache of ln(1 + i/4) for i = 1..100, covering powers 1 to 26 in quarter steps. Slot
            ' 0 holds ln(1.000001) so a power of exactly 1 never yields a zero divisor.
            Static s_log(0 To 100) As Double
            Static s_initialized As Boolean = False
            Dim InverseLogPower As Double
            If (Not s_initialized) Then
                s_log(0) = Math.Log(1.000001)
                For i = 1 To 100
                    s_log(i) = Math.Log(1 + (i * ScaleFactor))
                Next
                s_initialized = True
            End If
            If (v < 0) Then
                v = 0
            End If
            If (v > 1) Then
                v = 1
            End If
            If (power < 1) Then
                power = 1
            End If
            Select Case transferFunction
                Case TransferFunctionType.Linear
                    Return v
                Case TransferFunctionType.Log, TransferFunctionType.InvertedExp, TransferFunctionType.Exp, TransferFunctionType.InvertedLog
                    ' A cached log is used only when the power sits exactly on a quarter step. For
                    ' power 3.5 the index is 10 and 1 + 10*0.25 = 3.5, so s_log(10) is used. For
                    ' 3.6, CInt(10.4) is also 10 but 3.5 ≠ 3.6, so Math.Log is called.
                    Dim index = CInt((power - 1) * (1 / ScaleFactor))
                    If ((index <= 100) AndAlso (power = 1 + (index * ScaleFactor))) Then
                        InverseLogPower = s_log(index)
                        ' Lifts the power to match the 1.000001 whose log sits in slot 0, so
                        ' `power - 1` in the Exp formula is not zero.
                        If (power = 1) Then
                            power = 1.000001
                        End If
                    Else
                        ' Despite its name, `InverseLogPower` holds ln(power) itself, and the
                        ' formulas below divide or multiply by it directly.
                        InverseLogPower = Math.Log(power)
                    End If
            End Select
            Select Case transferFunction
                Case TransferFunctionType.Log
                    v = Math.Log((v * (power - 1)) + 1) / InverseLogPower
                Case TransferFunctionType.InvertedLog
                    v = 1 - v
                    v = Math.Log((v * (power - 1)) + 1) / InverseLogPower
                    v = 1 - v
                Case TransferFunctionType.Root
                    v = Math.Pow(v, 1 / power)
                Case TransferFunctionType.InvertedRoot
                    v = 1 - v
                    v = Math.Pow(v, 1 / power)
                    v = 1 - v
                Case TransferFunctionType.Power
                    v = Math.Pow(v, power)
                Case TransferFunctionType.InvertedPower
                    v = 1 - v
                    v = Math.Pow(v, power)
                    v = 1 - v
                Case TransferFunctionType.Exp
                    v = (Math.Exp(v * InverseLogPower) - 1) / (power - 1)
                Case TransferFunctionType.InvertedExp
                    v = 1 - v
                    v = (Math.Exp(v * InverseLogPower) - 1) / (power - 1)
                    v = 1 - v
                Case TransferFunctionType.Elliptic
                    v = 1 - Math.Pow(1 - Math.Pow(v, power), 1 / power)
                Case TransferFunctionType.InvertedElliptic
                    v = 1 - v
                    v = 1 - Math.Pow(1 - Math.Pow(v, power), 1 / power)
                    v = 1 - v
                Case TransferFunctionType.Sigmoid
                    If v <= 0.5 Then
                        v *= 2
                        v = Math.Pow(v, power)
                        v /= 2
                    Else
                        v = 1 - ((v - 0.5) * 2)
                        v = Math.Pow(v, power)
                        v = ((1 - v) * 0.5) + 0.5
                    End If
                Case TransferFunctionType.InverseSigmoid
                    If v <= 0.5 Then
                        v *= 2
                        v = Math.Pow(v, 1 / power)
                        v /= 2
                    Else
                        v = 1 - ((v - 0.5) * 2)
                        v = Math.Pow(v, 1 / power)
                        v = ((1 - v) * 0.5) + 0.5
                    End If
                Case Else
                    Return v
            End Select
            If (v < 0) Then
                v = 0
            End If
            If (v > 1) Then
                v = 1
            End If
            Return v
        End Function


        ''' <summary>
        ''' Normalises `value` into 0..1 using min and max, applies the curve, then picks one of
        ''' `bucketCount` equal slices. For example, min 0, max 100, value 50, Linear and 10 buckets
        ''' gives v = 0.5 and index 5.
        ''' </summary>
        Public Shared Function ValueToBucketIndex(ByVal value As Double, ByVal min As Double, ByVal max As Double, ByVal transferFunction As TransferFunctionType, ByVal transferPower As TransferPowerDescriptor, ByVal bucketCount As Integer) As Integer
            Dim v As Double = (value - min) / (max - min)
            Select Case transferFunction
                Case TransferFunctionType.Log
                    v = Math.Log((v * (transferPower.Power - 1)) + 1) * transferPower.RecipLogPower
                Case TransferFunctionType.InvertedLog
                    v = 1 - v
                    v = Math.Log((v * (transferPower.Power - 1)) + 1) * transferPower.RecipLogPower
                    v = 1 - v
                Case TransferFunctionType.Root
                    v = Math.Pow(v, transferPower.RecipPower)
                Case TransferFunctionType.InvertedRoot
                    v = 1 - v
                    v = Math.Pow(v, transferPower.RecipPower)
                    v = 1 - v
                Case TransferFunctionType.Power
                    v = Math.Pow(v, transferPower.Power)
                Case TransferFunctionType.InvertedPower
                    v = 1 - v
                    v = Math.Pow(v, transferPower.Power)
                    v = 1 - v
                Case TransferFunctionType.Exp
                    v = (Math.Exp(v * transferPower.LogPower) - 1) / (transferPower.Power - 1)
                Case TransferFunctionType.InvertedExp
                    v = 1 - v
                    v = (Math.Exp(v * transferPower.LogPower) - 1) / (transferPower.Power - 1)
                    v = 1 - v
                Case TransferFunctionType.Elliptic
                    v = 1 - Math.Pow(1 - Math.Pow(v, transferPower.Power), transferPower.RecipPower)
                Case TransferFunctionType.InvertedElliptic
                    v = 1 - v
                    v = 1 - Math.Pow(1 - Math.Pow(v, transferPower.Power), transferPower.RecipPower)
                    v = 1 - v
                Case TransferFunctionType.Sigmoid
                    If v <= 0.5 Then
                        v *= 2
                        v = Math.Pow(v, transferPower.Power)
                        v /= 2
                    Else
                        v = 1 - ((v - 0.5) * 2)
                        v = Math.Pow(v, transferPower.Power)
                        v = ((1 - v) * 0.5) + 0.5
                    End If
                Case TransferFunctionType.InverseSigmoid
                    If v <= 0.5 Then
                        v *= 2
                        v = Math.Pow(v, transferPower.RecipPower)
                        v /= 2
                    Else
                        v = 1 - ((v - 0.5) * 2)
                        v = Math.Pow(v, transferPower.RecipPower)
                        v = ((1 - v) * 0.5) + 0.5
                    End If
            End Select
            Dim index As Integer = CInt(Math.Floor((bucketCount * v)))
            ' A value equal to max gives v = 1 and floor(bucketCount), one past the end, so it is
            ' folded into the last bucket. With value 100 above, index 10 becomes 9.
            If (index = bucketCount) Then
                index = (bucketCount - 1)
            End If
            If (index < 0) Then
                index = 0
            End If
            Return index
        End Function

        ''' <summary>
        ''' Reverses ValueToBucketIndex. index/bucketCount is the lower edge of the bucket, and each
        ''' case applies the inverse of the forward curve: Log uses the Exp formula, Power uses the
        ''' reciprocal power, and so on. The result is then scaled back into min..max.
        ''' </summary>
        Private Shared Function BucketIndexToValue(ByVal index As Integer, ByVal min As Double, ByVal max As Double, ByVal transferFunction As TransferFunctionType, ByVal transferPower As TransferPowerDescriptor, ByVal bucketCount As Integer) As Double
            Dim v As Double = CDbl(index) / CDbl(bucketCount)
            Select Case transferFunction
                Case TransferFunctionType.Log
                    v = (Math.Exp(v * transferPower.LogPower) - 1) / (transferPower.Power - 1)
                Case TransferFunctionType.InvertedLog
                    v = 1 - v
                    v = (Math.Exp(v * transferPower.LogPower) - 1) / (transferPower.Power - 1)
                    v = 1 - v
                Case TransferFunctionType.Root
                    v = Math.Pow(v, transferPower.Power)
                Case TransferFunctionType.InvertedRoot
                    v = 1 - v
                    v = Math.Pow(v, transferPower.Power)
                    v = 1 - v
                Case TransferFunctionType.Power
                    v = Math.Pow(v, transferPower.RecipPower)
                Case TransferFunctionType.InvertedPower
                    v = 1 - v
                    v = Math.Pow(v, transferPower.RecipPower)
                    v = 1 - v
                Case TransferFunctionType.Exp
                    v = Math.Log((v * (transferPower.Power - 1)) + 1) * transferPower.RecipLogPower
                Case TransferFunctionType.InvertedExp
                    v = 1 - v
                    v = Math.Log((v * (transferPower.Power - 1)) + 1) * transferPower.RecipLogPower
                    v = 1 - v
                Case TransferFunctionType.InvertedElliptic
                    v = 1 - v
                    v = Math.Pow(1 - Math.Pow(1 - v, transferPower.Power), transferPower.RecipPower)
                    v = 1 - v
                Case TransferFunctionType.Elliptic
                    ' Inverse of the forward elliptic: solving y = 1 - (1 - v^p)^(1/p) for v gives
                    ' (1 - (1 - y)^p)^(1/p).
                    v = Math.Pow(1 - Math.Pow(1 - v, transferPower.Power), transferPower.RecipPower)
                Case TransferFunctionType.Sigmoid
                    ' The forward Sigmoid raises each half to p, so the inverse raises each half
                    ' to 1/p. InverseSigmoid swaps the two.
                    If v <= 0.5 Then
                        v *= 2
                        v = Math.Pow(v, transferPower.RecipPower)
                        v /= 2
                    Else
                        v = 1 - ((v - 0.5) * 2)
                        v = Math.Pow(v, transferPower.RecipPower)
                        v = ((1 - v) * 0.5) + 0.5
                    End If
                Case TransferFunctionType.InverseSigmoid
                    If v <= 0.5 Then
                        v *= 2
                        v = Math.Pow(v, transferPower.Power)
                        v /= 2
                    Else
                        v = 1 - ((v - 0.5) * 2)
                        v = Math.Pow(v, transferPower.Power)
                        v = ((1 - v) * 0.5) + 0.5
                    End If
            End Select
            Return (v * (max - min)) + min
        End Function

        ''' <summary>
        ''' Converts an integer slider setting to a power, with a separate scale for each of the
        ''' three curve groups, which between them cover every enum member. With the default scale
        ''' of 0.25 and v = 4, the log/exp group gives e^1 ≈ 2.718, the power group gives 2, and the
        ''' elliptic group gives 1.25.
        ''' </summary>
        Public Shared Function PercentToPower(ByVal transferFunction As TransferFunctionType, ByVal v As Integer, Optional ByVal scale As Double = ScaleFactor) As Single
            Select Case transferFunction
                Case Is = TransferFunctionType.Log, TransferFunctionType.InvertedExp, TransferFunctionType.Exp, TransferFunctionType.InvertedLog
                    ' Exponential mapping, so v = 0 gives power 1 and each step multiplies the
                    ' power by e^scale.
                    Return CSng(Math.Exp(scale * v))
                Case Is = TransferFunctionType.Linear, TransferFunctionType.Root, TransferFunctionType.InvertedPower, TransferFunctionType.Power, TransferFunctionType.InvertedRoot, TransferFunctionType.Sigmoid, TransferFunctionType.InverseSigmoid
                    Return CSng(1 + (scale * v))
                Case Is = TransferFunctionType.InvertedElliptic, TransferFunctionType.Elliptic
                    Return CSng(1 + (scale * v / 4))
            End Select
        End Function

        ''' <summary>
        ''' Inverse of PercentToPower. `CInt` rounds to the nearest integer, so a power of 2.718 in
        ''' the log group returns ln(2.718)/0.25 ≈ 4.
        ''' </summary>
        Public Shared Function PowerToPercent(ByVal transferFunction As TransferFunctionType, ByVal v As Single, Optional ByVal scale As Double = ScaleFactor) As Integer
            Select Case transferFunction
                Case Is = TransferFunctionType.Log, TransferFunctionType.InvertedExp, TransferFunctionType.Exp, TransferFunctionType.InvertedLog
                    Return CInt(Math.Log(v) / scale)
                Case Is = TransferFunctionType.Linear, TransferFunctionType.Root, TransferFunctionType.InvertedPower, TransferFunctionType.Power, TransferFunctionType.InvertedRoot, TransferFunctionType.Sigmoid, TransferFunctionType.InverseSigmoid
                    Return CInt((v - 1) / scale)
                Case Is = TransferFunctionType.InvertedElliptic, TransferFunctionType.Elliptic
                    Return CInt((v - 1) * 4 / scale)
            End Select
        End Function

    End Class

    ''' <summary>
    ''' Holds one named curve setting plus its defaults. The descriptor it applies is rebuilt only
    ''' by `Solidify` or `ResetTransferPower`, not by assigning the public fields.
    ''' </summary>
    Public Class TransferProcessor

        Private Default_TransferFunction As TransferFunction.TransferFunctionType
        Private Default_TransferPower As Single
        ''' <summary>
        ''' Used as a prefix for the XML attribute names; for example, "Color" gives
        ''' "ColorTransferFunction" and "ColorTransferPower".
        ''' </summary>
        Public Name As String
        Public TransferFunction As TransferFunction.TransferFunctionType
        Public TransferPower As Single
        ''' <summary>
        ''' Set by `Solidify`; it is False for Linear, so callers can skip `Transform` when no curve
        ''' applies.
        ''' </summary>
        Public IsRequired As Boolean
        Private m_PowerDescriptor As TransferFunction.TransferPowerDescriptor

        Public Sub New(ByVal Name As String, ByVal Default_TransferFunction As TransferFunction.TransferFunctionType, ByVal Default_TransferPower As Single)
            Me.Default_TransferFunction = Default_TransferFunction
            Me.Default_TransferPower = Default_TransferPower
            Me.Name = Name
            Me.TransferFunction = Default_TransferFunction
            Me.TransferPower = Default_TransferPower
        End Sub

        ''' <summary>
        ''' Reads the curve type and power from attributes named after `Name`, passing the
        ''' constructor's defaults to the reader. It does not refresh the descriptor, so `Solidify`
        ''' must follow.
        ''' </summary>
        Friend Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx)
            Me.TransferFunction = CType(xtr.LoadAttribute(Me.Name & "TransferFunction", GetType(TransferFunction.TransferFunctionType), Me.Default_TransferFunction), TransferFunction.TransferFunctionType)
            Me.TransferPower = xtr.LoadAttribute(Me.Name & "TransferPower", Me.Default_TransferPower)
        End Sub

        Friend Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx)
            ' The enum is written by name, with the default also as a name, so `Load` can parse it
            ' back through the enum type.
            xtw.SaveAttribute(Me.Name & "TransferFunction", Me.TransferFunction.ToString(), Me.Default_TransferFunction.ToString())
            xtw.SaveAttribute(Me.Name & "TransferPower", Me.TransferPower, Me.Default_TransferPower)
        End Sub

        ''' <summary>
        ''' Only the function and power are copied. `Name`, the defaults, `IsRequired` and the
        ''' descriptor are left as they were, so `Solidify` is still needed before `Transform`.
        ''' </summary>
        Public Sub Copy(ByVal source As TransferProcessor)
            Me.TransferFunction = source.TransferFunction
            Me.TransferPower = source.TransferPower
        End Sub

        ''' <summary>
        ''' Compares only the curve type and power; `Name` and the defaults are ignored. It takes a
        ''' `TransferProcessor` parameter, so it is an overload, not an override of Object.Equals.
        ''' </summary>
        Public Function Equals(ByVal target As TransferProcessor) As Boolean
            If ((Me.TransferFunction <> target.TransferFunction) OrElse (Me.TransferPower <> target.TransferPower)) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Must run after `TransferFunction` or `TransferPower` change. The descriptor is rebuilt
        ''' only for non-linear curves, since the linear path never reads it.
        ''' </summary>
        Public Sub Solidify()
            Me.IsRequired = (Not (Me.TransferFunction = MiveNex.FractalTools.TransferFunction.TransferFunctionType.Linear))
            If Me.IsRequired Then
                Me.m_PowerDescriptor.Reset(Me.TransferPower)
            End If
        End Sub

        Public Function Transform(ByVal v As Single) As Single
            ' Widens to Double for the shared maths and narrows the clamped result back to Single.
            Return CSng(MiveNex.FractalTools.TransferFunction.Transform(CDbl(v), Me.TransferFunction, Me.m_PowerDescriptor))
        End Function

        Public Function Transform(ByVal v As Double) As Double
            Return MiveNex.FractalTools.TransferFunction.Transform(v, Me.TransferFunction, Me.m_PowerDescriptor)
        End Function

        ''' <summary>
        ''' Updates the public power and the descriptor together, but leaves `IsRequired` as it was.
        ''' </summary>
        Public Sub ResetTransferPower(ByVal power As Single)
            Me.TransferPower = power
            Me.m_PowerDescriptor.Reset(Me.TransferPower)
        End Sub

    End Class

End Namespace
