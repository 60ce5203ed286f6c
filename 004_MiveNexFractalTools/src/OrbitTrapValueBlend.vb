' Blends the trap values of an orbit's sample points into one number and writes it back into a
' chosen sample. Apply walks the first count samples once, or twice for Variance, which first
' needs the mean. It folds each value into a running sum, product or Lehmer numerator and
' denominator according to Blend, then turns that accumulator into a mean. Most generalized means
' are found by averaging f(x) and applying an inverse of f. BlendSampleMapping picks which sample
' index gets the result, either during the scan or in a later pass against the finished value.
' Load, Save, Copy, Equals and Clone all handle the same four settings.
Option Explicit On 
Option Strict On
Option Infer Off
Imports MiveNex.Geometry
Imports MiveNex.ImageTools
Imports MiveNex.MathTools
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Interfaces

Namespace MiveNex.FractalTools
Public Class OrbitTrapValueBlend
    ''' <summary>
    ''' Members are numbered from 0 in declaration order, and BlendTypeDescriptors lists its labels
    ''' in the same order, so a member's integer value is its label's index. Reordering members
    ''' means reordering that array too, and Save writes members by name, so renaming one changes
    ''' the saved text.
    ''' </summary>
    Public Enum BlendType
        'value based
        Minimum
        Sum
        Product


        'harmonic to arithmetic 
        PowerMeanNeg2
        PowerMeanNeg1
        PowerMean0
        PowerMean1
        PowerMean2

        'contraharmonic->
        LehmerMeanNeg2
        LehmerMeanNeg1
        LehmerMean0
        LehmerMean1
        LehmerMean2


        ''' <summary>
        ''' Apply averages f(x) over the samples, with f as labelled in BlendTypeDescriptors and R
        ''' taken from BlendArgR, then maps that average back through an inverse of f.
        ''' </summary>
        GeneralizedMean1
        GeneralizedMean2
        GeneralizedMean3
        GeneralizedMean4
        GeneralizedMean5
        GeneralizedMean6
        GeneralizedMean7
        GeneralizedMean8
        GeneralizedMean9
        GeneralizedMean10
        GeneralizedMean11
        GeneralizedMean12
        GeneralizedMean13
        GeneralizedMean14


        'second moment
        Variance
    End Enum
    ''' <summary>
    ''' Chooses the sample Apply overwrites and returns: least or greatest magnitude found while
    ''' scanning, or the raw trap value nearest to or farthest from the blended value.
    ''' </summary>
    Public Enum BlendSampleMap
        MinimumValue
        MaximumValue
        MinimumDelta
        MaximumDelta
    End Enum

    ''' <summary>
    ''' These defaults serve the field initializers, the fallbacks in Load and the default arguments
    ''' in Save, so all three agree.
    ''' </summary>
    Private Const Default_Blend As BlendType = BlendType.Minimum
    Private Const Default_BlendSampleMapping As BlendSampleMap = BlendSampleMap.MinimumValue
    Private Const Default_BlendArgR As Single = 1.0!
    Private Const Default_BlendAbs As Boolean = False

    ''' <summary>
    ''' Labels come in BlendType order. The Static local builds the array on the first call and
    ''' returns the same array instance afterwards, so a caller that changes an element changes it
    ''' for every later caller.
    ''' </summary>
    Public Shared Function BlendTypeDescriptors() As String()
        'ensure this is usable from outside the class (editor)
        Static descriptors As String()
        If descriptors Is Nothing Then
            descriptors = New String() {
                            "Minimum", _
                            "Sum", _
                            "Product", _
                            "Power Mean: -2", _
                            "Power Mean: -1 (Harmonic Mean)", _
                            "Power Mean: 0 (Geometric Mean)", _
                            "Power Mean: 1 (Arithmetic Mean)", _
                            "Power Mean: 2 (Quadratic Mean)", _
                            "Lehmer Mean: -2", _
                            "Lehmer Mean: -1", _
                            "Lehmer Mean: 0 (Harmonic Mean)", _
                            "Lehmer Mean: 1 (Arithmetic Mean)", _
                            "Lehmer Mean: 2 (ContraHarmonic Mean)", _
                            "Generalized Mean: f(x)=(x+R)/(x-R)", _
                            "Generalized Mean: f(x)=(R-x)/(x+R)", _
                            "Generalized Mean: f(x)=1/(R+x)+1/(R-x)", _
                            "Generalized Mean: f(x)= x/(R+x)-x/(R-x)", _
                            "Generalized Mean: f(x)=Sin(R*x)", _
                            "Generalized Mean: f(x)=Cos(R*x)", _
                            "Generalized Mean: f(x)=Tan(R*x)", _
                            "Generalized Mean: f(x)=Cot(R*x)", _
                            "Generalized Mean: f(x)=Sec(R*x)", _
                            "Generalized Mean: f(x)=Csc(R*x)", _
                            "Generalized Mean: f(x)=Sinh(x)", _
                            "Generalized Mean: f(x)=Csch(x)", _
                            "Generalized Mean: f(x)=Log(x)", _
                            "Generalized Mean: f(x)=Exp(x)", _
                            "Variance"}
        End If
        Return descriptors
    End Function
    ''' <summary>
    ''' Labels come in BlendSampleMap order and are cached the same way as in BlendTypeDescriptors.
    ''' </summary>
    Public Shared Function BlendSampleMapDescriptors() As String()
        'ensure this is usable from outside the class (editor)
        Static descriptors As String()
        If descriptors Is Nothing Then
            descriptors = New String() {"Minimum Value", "Maximum Value", "Minimum Delta", "Maximum Delta"}
        End If
        Return descriptors
    End Function


    Public Blend As BlendType = Default_Blend
    Public BlendSampleMapping As BlendSampleMap = Default_BlendSampleMapping
    ''' <summary>
    ''' This is R in the GeneralizedMean1 to GeneralizedMean10 formulas. GeneralizedMean5 to 10
    ''' multiply each value by R before the trig function and divide the final angle by R.
    ''' GeneralizedMean11 to 14 ignore it.
    ''' </summary>
    Public BlendArgR As Single = Default_BlendArgR
    ''' <summary>
    ''' When set, negative trap values are negated before blending and magnitude mapping in both
    ''' passes. The MinimumDelta and MaximumDelta comparisons still read the stored, unflipped
    ''' values.
    ''' </summary>
    Public BlendAbs As Boolean = Default_BlendAbs
    Public Const ElementName As String = "OrbitTrapValueBlend"

    ''' <summary>
    ''' Only Solidify sets this. Copy, Equals and Clone leave it out, so a clone has no fractal
    ''' until Solidify is called on it.
    ''' </summary>
    Private m_Fractal As Fractal

    ''' <summary>
    ''' The reader must already be on an element named ElementName; otherwise the exception is
    ''' thrown before any field is assigned. Each attribute read is given its matching default.
    ''' </summary>
    Friend Sub Load(ByVal xtr As XmlTextReaderEx)
        If xtr.IsElement(ElementName) Then
            Me.Blend = CType(xtr.LoadAttribute("Blend", GetType(BlendType), CObj(BlendType.Minimum)), BlendType)
            Me.BlendSampleMapping = CType(xtr.LoadAttribute("BlendSampleMapping", GetType(BlendSampleMap), CObj(BlendSampleMap.MinimumValue)), BlendSampleMap)

            Me.BlendArgR = xtr.LoadAttribute("BlendArgR", Default_BlendArgR)
            Me.BlendAbs = xtr.LoadAttribute("BlendAbs", Default_BlendAbs)
        Else
            Throw New System.Exception("bad file format")
        End If
    End Sub
    ''' <summary>
    ''' Enums are written by member name through System.Enum.ToString, each paired with the same
    ''' default that Load falls back to.
    ''' </summary>
    Friend Sub Save(ByVal xtw As XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)
        xtw.SaveAttribute("Blend", CType(Me.Blend, System.Enum).ToString, CType(Default_Blend, System.Enum).ToString)
        xtw.SaveAttribute("BlendSampleMapping", CType(Me.BlendSampleMapping, System.Enum).ToString, CType(Default_BlendSampleMapping, System.Enum).ToString)

        xtw.SaveAttribute("BlendArgR", Me.BlendArgR, Default_BlendArgR)
        xtw.SaveAttribute("BlendAbs", Me.BlendAbs, Default_BlendAbs)

        xtw.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Copies the four settings only and leaves m_Fractal as it is. source must not be Nothing.
    ''' </summary>
    Public Sub Copy(ByVal source As OrbitTrapValueBlend)
        Me.Blend = source.Blend
        Me.BlendSampleMapping = source.BlendSampleMapping

        Me.BlendArgR = source.BlendArgR
        Me.BlendAbs = source.BlendAbs
    End Sub
    ''' <summary>
    ''' Compares the same four settings that Copy transfers, with exact equality on BlendArgR;
    ''' m_Fractal plays no part. target must not be Nothing, since its fields are read directly.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As OrbitTrapValueBlend) As Boolean
        If Me.Blend <> target.Blend OrElse
            Me.BlendSampleMapping <> target.BlendSampleMapping OrElse
            Me.BlendArgR <> target.BlendArgR OrElse
            Me.BlendAbs <> target.BlendAbs Then

            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' The clone Equals the original but has no m_Fractal.
    ''' </summary>
    Public Function Clone() As OrbitTrapValueBlend
        Dim target As New OrbitTrapValueBlend
        target.Copy(Me)
        Return target
    End Function
    Public Sub Solidify(ByVal f As Fractal)
        m_Fractal = f
    End Sub

    ''' <summary>
    ''' Blends trapped(0) to trapped(count - 1) into one value and stores it as a Single into the
    ''' sample chosen by BlendSampleMapping, then returns that index. trapped needs at least one
    ''' element even when count is 0, because result starts at 0 and the final write always happens.
    ''' With count 0 the loops do nothing: Minimum yields Single.MaxValue and the averaging types
    ''' divide by zero.
    ''' </summary>
    Public Function Apply(ByVal trapped As SamplePoint(), ByVal count As Integer) As Integer

        'a zero value gives "NaN" results
        Dim FailNonZero As Boolean
        ' FailNonZero marks an infinite input or an undefined generalized-mean term, and the
        ' result becomes Single.MaxValue. bErr marks a zero input to a reciprocal-based power or
        ' Lehmer mean, and the result becomes 0. Each exits the loop, so a pass sets at most one
        ' of them.
        Dim bErr As Boolean

        Dim result As Integer = 0

        Dim i As Integer
        Dim sum As Double, product As Double = 1.0
        Dim lehmerNumerator As Double, lehmerDenominator As Double
        ' bestmin starts high and bestmax starts at 0. With MaximumValue and all-zero values,
        ' nothing beats bestmax and result stays 0. Both comparisons are strict, so ties keep the
        ' earliest index.
        Dim bestmin As Double = Single.MaxValue, bestmax As Double = 0.0
        Dim minMagnitudeValue As Double = Single.MaxValue, caf As Double
        Dim mean As Double
        Dim value As Double
        Dim argr As Double
        Dim absValue As Double

        ' Squared deviations need the mean first, so Variance gets an extra pass that applies the
        ' same BlendAbs flip.
        If Me.Blend = BlendType.Variance Then
            For i = 0 To count - 1
                If Single.IsInfinity(trapped(i).TrapValue) Then
                    bErr = True
                    Exit For
                End If
                value = trapped(i).TrapValue

                If Me.BlendAbs AndAlso value < 0 Then
                    value = -value
                End If
                sum += value
            Next i

            ' An infinite value falls back to a mean of 0. The main loop then meets the same
            ' infinity and sets FailNonZero, so the result is Single.MaxValue anyway.
            If bErr Then
                mean = 0
            Else
                mean = sum / count
            End If

            ' Clears the flag and the sum so the main loop starts clean and can reuse sum for the
            ' squared deviations.
            bErr = False
            sum = 0.0
        End If


        ' An infinite trap value stops the pass before that sample is mapped or accumulated, so
        ' later samples are never seen. NaN values are not caught by this check.
        For i = 0 To count - 1
            If Single.IsInfinity(trapped(i).TrapValue) Then
                FailNonZero = True
                Exit For
            End If
            value = trapped(i).TrapValue

            If Me.BlendAbs AndAlso value < 0 Then
                value = -value
            End If

            'do per sample
            Select Case Me.BlendSampleMapping
                ' Magnitude mapping happens during the scan. When the loop exits early, the chosen
                ' index comes only from samples already seen.
                Case BlendSampleMap.MinimumValue
                    If value < 0.0 Then
                        absValue = -value
                    Else
                        absValue = value
                    End If

                    If absValue < bestmin Then
                        bestmin = absValue
                        result = i
                    End If
                Case BlendSampleMap.MaximumValue
                    If value < 0.0 Then
                        absValue = -value
                    Else
                        absValue = value
                    End If

                    If absValue > bestmax Then
                        bestmax = absValue
                        result = i
                    End If
            End Select

            'accumulate orbit value
            Select Case Me.Blend
                Case BlendType.Minimum
                    ' Keeps the signed value of least magnitude: -0.5 beats 2, and the result is
                    ' -0.5.
                    If Math.Abs(value) < Math.Abs(minMagnitudeValue) Then
                        minMagnitudeValue = value
                    End If
                Case BlendType.Sum
                    sum += value
                Case BlendType.Product
                    product *= value

                ' The n-th root is taken after the loop. A zero value only makes the product 0 and
                ' is not an error here.
                Case BlendType.PowerMean0
                    product *= value
                Case BlendType.PowerMean1
                    sum += value
                ' The square keeps its sign, so -3 contributes -9; normalization restores the sign
                ' after the root.
                Case BlendType.PowerMean2
                    Dim sgn As Double
                    If value < 0 Then
                        sgn = -1.0
                    Else
                        sgn = 1.0
                    End If
                    sum += sgn * value * value

                ' Zero has no reciprocal, so the blend stops with bErr and a result of 0.
                Case BlendType.PowerMeanNeg1
                    If value = 0 Then
                        bErr = True
                        Exit For
                    End If
                    sum += 1.0 / value

                Case BlendType.PowerMeanNeg2
                    If value = 0 Then
                        bErr = True
                        Exit For
                    End If

                    Dim sgn As Double
                    If value < 0 Then
                        sgn = -1.0
                    Else
                        sgn = 1.0
                    End If
                    sum += sgn / (value * value)

                ' The numerator counts samples and the denominator sums reciprocals, giving the
                ' harmonic mean: values 1 and 3 give 2 / (4/3) = 1.5.
                Case BlendType.LehmerMean0
                    If value = 0 Then
                        bErr = True
                        Exit For
                    End If
                    lehmerNumerator += 1.0
                    lehmerDenominator += 1.0 / value

                Case BlendType.LehmerMean1
                    'no zero error
                    lehmerNumerator += value
                    ' Together these give sum(x) / count, the arithmetic mean.
                    lehmerDenominator += 1.0

                ' Sum of signed squares over the sum of values: values 1 and 3 give 10 / 4 = 2.5.
                Case BlendType.LehmerMean2
                    Dim sgn As Double
                    If value < 0 Then
                        sgn = -1.0
                    Else
                        sgn = 1.0
                    End If
                    lehmerNumerator += sgn * value * value
                    lehmerDenominator += value

                ' Sum of x^-1 over the sum of sign-preserved x^-2, following the Lehmer rule with
                ' p = -1.
                Case BlendType.LehmerMeanNeg1
                    If value = 0 Then
                        bErr = True
                        Exit For
                    End If

                    Dim sgn As Double
                    If value < 0 Then
                        sgn = -1.0
                    Else
                        sgn = 1.0
                    End If
                    lehmerNumerator += 1.0 / value
                    lehmerDenominator += sgn / (value * value)

                ' caf holds x squared, so the terms are sign-preserved x^-2 over x^-3.
                Case BlendType.LehmerMeanNeg2
                    If value = 0 Then
                        bErr = True
                        Exit For
                    End If

                    Dim sgn As Double
                    If value < 0 Then
                        sgn = -1.0
                    Else
                        sgn = 1.0
                    End If

                    caf = value * value
                    lehmerNumerator += sgn / caf
                    lehmerDenominator += 1.0 / (value * caf)

                ' argr is x - R, the denominator of f. A sample equal to R leaves f undefined and
                ' fails the blend with Single.MaxValue.
                Case BlendType.GeneralizedMean1
                    argr = value - Me.BlendArgR
                    If argr = 0 Then
                        FailNonZero = True
                        Exit For
                    End If

                    sum += (value + Me.BlendArgR) / argr

                Case BlendType.GeneralizedMean2
                    caf = value + Me.BlendArgR
                    If caf = 0 Then
                        FailNonZero = True
                        Exit For
                    End If

                    sum += (BlendArgR - value) / caf

                ' Both R + x and R - x must be nonzero, so any sample at plus or minus R fails the
                ' blend.
                Case BlendType.GeneralizedMean3
                    caf = Me.BlendArgR + value
                    Dim denominator As Double = Me.BlendArgR - value

                    If caf = 0 OrElse denominator = 0 Then
                        FailNonZero = True
                        Exit For
                    End If

                    sum += 1.0 / caf + 1.0 / denominator

                Case BlendType.GeneralizedMean4
                    caf = Me.BlendArgR + value
                    Dim denominator As Double = Me.BlendArgR - value

                    If caf = 0 OrElse denominator = 0 Then
                        FailNonZero = True
                        Exit For
                    End If

                    sum += value / caf - value / denominator

                Case BlendType.GeneralizedMean5
                    sum += Math.Sin(value * Me.BlendArgR)
                Case BlendType.GeneralizedMean6
                    sum += Math.Cos(value * Me.BlendArgR)
                Case BlendType.GeneralizedMean7
                    ' Only an exactly infinite tangent fails the blend.
                    Dim TanVal As Double = Math.Tan(value * Me.BlendArgR)
                    If Double.IsInfinity(TanVal) Then
                        FailNonZero = True
                        Exit For
                    End If
                    sum += TanVal

                Case BlendType.GeneralizedMean8
                    Dim TanVal As Double = Math.Tan(value * Me.BlendArgR)

                    ' Cot is 1/Tan, so a zero tangent fails the blend.
                    If TanVal = 0.0 Then
                        FailNonZero = True
                        Exit For
                    End If

                    sum += 1.0 / TanVal

                Case BlendType.GeneralizedMean9
                    Dim CosVal As Double = Math.Cos(value * Me.BlendArgR)

                    If CosVal = 0.0 Then
                        FailNonZero = True
                        Exit For
                    End If

                    sum += 1.0 / CosVal

                Case BlendType.GeneralizedMean10
                    Dim SinVal As Double = Math.Sin(value * Me.BlendArgR)

                    If SinVal = 0.0 Then
                        FailNonZero = True
                        Exit For
                    End If

                    sum += 1.0 / SinVal

                ' Sinh and Csch use x directly, without R.
                Case BlendType.GeneralizedMean11
                    sum += Math.Sinh(value)
                Case BlendType.GeneralizedMean12
                    Dim SinhVal As Double = Math.Sinh(value)

                    If SinhVal = 0.0 Then
                        FailNonZero = True
                        Exit For
                    End If

                    sum += 1.0 / SinhVal

                ' Takes the log of the magnitude, so negative samples are allowed. Exp of the
                ' average then gives the geometric mean of magnitudes: 2 and 8 give Exp((Log 2 +
                ' Log 8) / 2) = 4.
                Case BlendType.GeneralizedMean13
                    If value = 0 Then
                        FailNonZero = True
                        Exit For
                    End If

                    sum += Math.Log(Math.Abs(value))
                Case BlendType.GeneralizedMean14
                    sum += Math.Exp(value)

                ' Adds the squared deviation from the mean found in the first pass.
                Case BlendType.Variance
                    caf = value - mean
                    sum += caf * caf
            End Select
        Next i

        'do normalization
        If FailNonZero Then
            ' A failure yields Single.MaxValue and a zero error yields 0. Both skip the per-type
            ' normalization.
            value = Single.MaxValue
        ElseIf bErr Then
            value = 0
        Else
            Select Case Me.Blend
                Case BlendType.Minimum
                    value = minMagnitudeValue
                Case BlendType.Sum
                    value = sum
                Case BlendType.Product
                    value = product

                Case BlendType.PowerMean0
                    Dim sgn As Double

                    ' The root is taken of |product| and the product's sign is put back: -2 and 8
                    ' give a product of -16 and a result of -4.
                    If product < 0.0 Then
                        sgn = -1.0
                    Else
                        sgn = 1.0
                    End If

                    'questionable - may disable and return NaN
                    value = sgn * Math.Pow(Math.Abs(product), 1.0 / count)

                Case BlendType.PowerMean1
                    value = sum / count

                Case BlendType.PowerMean2
                    Dim sgn As Double

                    If sum < 0.0 Then
                        sgn = -1.0
                    Else
                        sgn = 1.0
                    End If

                    ' Values 3 and -1 give a sum of 9 - 1 = 8; 8 / 2 = 4, whose root is 2.
                    value = sgn * Math.Sqrt(Math.Abs(sum) / count)

                Case BlendType.PowerMeanNeg1
                    ' Count over the sum of reciprocals: values 1 and 3 give 2 / (4/3) = 1.5.
                    value = count / sum

                Case BlendType.PowerMeanNeg2
                    Dim sgn As Double

                    If sum < 0.0 Then
                        sgn = -1.0
                    Else
                        sgn = 1.0
                    End If

                    ' Inverts the signed x^-2 average: values 1 and 1 give a sum of 2 and a result
                    ' of Sqrt(2 / 2) = 1.
                    value = sgn * Math.Sqrt(count / Math.Abs(sum))

                Case BlendType.LehmerMean0, _
                BlendType.LehmerMean1, _
                BlendType.LehmerMean2, _
                BlendType.LehmerMeanNeg1, _
                BlendType.LehmerMeanNeg2

                    ' A zero denominator gives Double.MaxValue instead of dividing; for example,
                    ' LehmerMean2 with values 2 and -2 sums its denominator to 0.
                    If lehmerDenominator = 0.0 Then
                        'see powermean if max error not desired
                        '       does appear to help some though
                        value = Double.MaxValue
                    Else
                        value = lehmerNumerator / lehmerDenominator
                    End If

                Case BlendType.GeneralizedMean1
                    ' Inverts y = (x+R)/(x-R) as x = R(y+1)/(y-1). With R = 1 and values 2 and 3,
                    ' f gives 3 and 2, y = 2.5, and the result is 3.5 / 1.5 ≈ 2.33. y = 1 has no
                    ' inverse and maps to Double.MaxValue.
                    value = sum / count
                    Dim denominator As Double = value - 1.0
                    If denominator = 0 Then
                        value = Double.MaxValue
                    Else
                        value = (value + 1.0) / denominator * Me.BlendArgR
                    End If

                Case BlendType.GeneralizedMean2
                    ' Inverts y = (R-x)/(x+R) as x = R(1-y)/(1+y). y = -1 has no inverse and maps
                    ' to Double.MaxValue.
                    value = sum / count
                    Dim denominator As Double = value + 1.0
                    If denominator = 0 Then
                        value = Double.MaxValue
                    Else
                        value = (1.0 - value) / denominator * Me.BlendArgR
                    End If

                Case BlendType.GeneralizedMean3
                    ' f simplifies to 2R/(R^2 - x^2), so x^2 = R(R - 2/y). The Abs keeps the root
                    ' real, so the result is never negative. With R = 2 and one value 1, y = 4/3
                    ' and the result is Sqrt(2 * (2 - 1.5)) = 1.
                    value = sum / count
                    If value = 0 Then
                        value = Double.MaxValue
                    Else
                        value = Math.Sqrt(Math.Abs(BlendArgR * (BlendArgR - 2.0 / value)))
                    End If

                ' When the average is 0, value stays 0.
                Case BlendType.GeneralizedMean4
                    value = sum / count
                    If value <> 0 Then
                        ' f simplifies to -2x^2/(R^2 - x^2), which inverts to x^2 = R^2/(1 - 2/y).
                        ' y = 2 would need a zero denominator, so it maps to Double.MaxValue.
                        Dim denominator As Double = 1.0 - 2.0 / value
                        If denominator = 0 Then
                            value = Double.MaxValue
                        Else
                            value = Math.Sqrt(Math.Abs(BlendArgR * BlendArgR / denominator))
                        End If
                    End If

                Case BlendType.GeneralizedMean5
                    value = sum / count
                    ' An average of sines lies in [-1, 1], so Asin is defined, and the result lies
                    ' within plus or minus pi/(2R).
                    value = Math.Asin(value) / BlendArgR

                Case BlendType.GeneralizedMean6
                    value = sum / count
                    ' The result is (Acos(y) - pi/2) / R, so y = 0 gives 0 and y = 1 gives
                    ' -pi/(2R).
                    value = Math.Acos(value)
                    value -= Math.PI / 2.0
                    value /= BlendArgR

                Case BlendType.GeneralizedMean7
                    value = sum / count
                    value = Math.Atan(value) / BlendArgR

                Case BlendType.GeneralizedMean8
                    value = sum / count
                    ' pi/2 - Atan(y) is the arccotangent. Subtracting pi/2 again leaves -Atan(y) /
                    ' R overall.
                    value = Math.PI / 2.0 - Math.Atan(value)
                    value -= Math.PI / 2.0
                    value /= BlendArgR

                Case BlendType.GeneralizedMean9
                    Dim sgn As Double

                    value = sum / count
                    If value < 0.0 Then
                        sgn = -1.0
                    Else
                        sgn = 1.0
                    End If
                    ' The net result is -Atan(sgn / Sqrt(y^2 - 1)) / R. y = 1 makes the root 0 and
                    ' the quotient infinite, giving -pi/(2R). When |y| < 1, Math.Sqrt of a
                    ' negative number gives NaN.
                    value = Math.PI / 2.0 - Math.Atan(sgn / Math.Sqrt(value * value - 1.0))
                    value -= Math.PI / 2.0
                    value /= BlendArgR

                Case BlendType.GeneralizedMean10
                    Dim sgn As Double

                    value = sum / count
                    If value < 0.0 Then
                        sgn = -1.0
                    Else
                        sgn = 1.0
                    End If
                    ' Arccosecant through Atan(sgn / Sqrt(y^2 - 1)), then divided by R: y = 2
                    ' gives Atan(1 / Sqrt 3) = pi/6, so the result is pi/(6R).
                    value = Math.Atan(sgn / Math.Sqrt(value * value - 1.0)) / BlendArgR

                Case BlendType.GeneralizedMean11
                    value = sum / count
                    ' Inverse hyperbolic sine, computed as Log(y + Sqrt(y^2 + 1)).
                    value = Math.Log(value + Math.Sqrt(value * value + 1.0))

                Case BlendType.GeneralizedMean12
                    Dim sgn As Double

                    value = sum / count
                    If value < 0.0 Then
                        sgn = -1.0
                    Else
                        sgn = 1.0
                    End If

                    ' Inverse hyperbolic cosecant. The sign term keeps the Log argument positive
                    ' for negative y: y = -1 gives (1 - Sqrt 2) / -1 ≈ 0.414, whose Log is about
                    ' -0.881.
                    value = Math.Log((sgn * Math.Sqrt(value * value + 1.0) + 1.0) / value)

                Case BlendType.GeneralizedMean13
                    value = sum / count
                    value = Math.Exp(value)

                Case BlendType.GeneralizedMean14
                    value = sum / count
                    ' Log of the average of Exp(x), a mean that is never below the arithmetic mean
                    ' and leans towards the largest value.
                    value = Math.Log(value)

                Case BlendType.Variance
                    ' Population variance: values 1 and 3 have mean 2, their squared deviations
                    ' sum to 2, and 2 / 2 = 1.
                    value = sum / count
            End Select
        End If

        'sample mapping pass
        Select Case Me.BlendSampleMapping
            ' Delta mappings run once value is final and compare it with the raw stored TrapValue,
            ' without the BlendAbs flip. bestmin and bestmax still hold their starting values
            ' here, because the scan updates them only for the Value mappings. After a failure
            ' this pass is skipped and result stays 0; after bErr it runs with value 0.
            Case BlendSampleMap.MinimumDelta
                If Not FailNonZero Then
                    For i = 0 To count - 1
                        absValue = value - trapped(i).TrapValue

                        If absValue < 0 Then
                            absValue = -absValue
                        End If

                        If absValue < bestmin Then
                            bestmin = absValue
                            result = i
                        End If
                    Next i
                End If

            Case BlendSampleMap.MaximumDelta
                If Not FailNonZero Then
                    For i = 0 To count - 1
                        absValue = value - trapped(i).TrapValue

                        If absValue < 0 Then
                            absValue = -absValue
                        End If

                        If absValue > bestmax Then
                            bestmax = absValue
                            result = i
                        End If
                    Next i
                End If
        End Select

        'output 

        trapped(result).TrapValue = CType(value, Single)

        ' The blended value has already replaced that sample's own trap value, and the returned
        ' index tells the caller which sample holds it.
        Return result
    End Function

End Class
End Namespace
