' Turns each sample point's dwell count into a color value from 0 to 1 for a generated fractal.
' Its three settings are saved as attributes of one XML element and are copied, compared and
' cloned as a group. Solidify must run after generation to keep the fractal and precompute the
' transfer constants. Normalize then scans every sample to build a per-dwell histogram, the low
' and high dwell cutoffs and, if enabled, a table that merges dwells into groups. Value reads that
' state for each point and shapes the result with ApplyTransferFunction. For a partial fractal,
' Solidify and Normalize return before recording anything.
Imports MiveNex.Geometry
Imports MiveNex.ImageTools
Imports MiveNex.Utilities

Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools

    Public Class ClassicNormalizer
        Implements ICloneable 'we will make cloning a special case

        ''' <summary>
        ''' The same name is checked by Load and written by Save, so changing it changes the file
        ''' format.
        ''' </summary>
        Public Const ElementName As String = "ClassicNormalizer"

        ''' <summary>
        ''' Each default is passed to both LoadAttribute and SaveAttribute, so one value serves on
        ''' read and on write.
        ''' </summary>
        Private Const Default_CompressColors As Boolean = True
        Private Const Default_PercentCompression As Integer = 50
        Private Const Default_SmoothColors As Boolean = True

        'specific normalizer properties
        Public CompressColors As Boolean = Default_CompressColors
        ''' <summary>
        ''' Scaled by m_CompressionUnit, so the default 50 gives a base group threshold of 0.0025 of
        ''' all counted points.
        ''' </summary>
        Public PercentCompression As Integer = Default_PercentCompression
        Public SmoothColors As Boolean = Default_SmoothColors

        ''' <summary>
        ''' The reader must already be positioned on this class's element, or the load fails with an
        ''' exception.
        ''' </summary>
        Friend Sub Load(ByVal xtr As XmlTextReaderEx)

            'we'll just store as many parameters as are present
            If xtr.IsElement(ElementName) Then
                CompressColors = xtr.LoadAttribute("CompressColors", Default_CompressColors)
                PercentCompression = xtr.LoadAttribute("PercentCompression", Default_PercentCompression)
                SmoothColors = xtr.LoadAttribute("SmoothColors", Default_SmoothColors)
            Else
                Throw New Exception("bad file format")
            End If

        End Sub

        Friend Overloads Sub Save(ByVal xtw As XmlTextWriterEx)
            xtw.WriteStartElement(ElementName)

            xtw.SaveAttribute("CompressColors", CompressColors, Default_CompressColors)
            xtw.SaveAttribute("PercentCompression", PercentCompression, Default_PercentCompression)
            xtw.SaveAttribute("SmoothColors", SmoothColors, Default_SmoothColors)

            'all done with this element
            xtw.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Only the three settings are copied; the dwell map, cutoffs and transfer constants are
        ''' not.
        ''' </summary>
        Public Sub Copy(ByVal source As ClassicNormalizer)
            With Me
                .CompressColors = source.CompressColors
                .PercentCompression = source.PercentCompression
                .SmoothColors = source.SmoothColors
            End With
        End Sub

        ''' <summary>
        ''' Compares only the settings, not any computed normalization state.
        ''' </summary>
        Public Overloads Function Equals(ByVal target As ClassicNormalizer) As Boolean
            With target
                Return (Me.CompressColors = .CompressColors) AndAlso _
                    (Me.PercentCompression = .PercentCompression) AndAlso _
                    (Me.SmoothColors = .SmoothColors)
            End With
        End Function

        ''' <summary>
        ''' The new instance has settings only, so it must be solidified and normalized before Value
        ''' can be used on it.
        ''' </summary>
        Public Shadows Function Clone() As ClassicNormalizer
            Clone = New ClassicNormalizer
            Clone.Copy(Me)
        End Function
        ''' <summary>
        ''' The untyped ICloneable entry forwards to the typed Clone.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Clone()
        End Function

        Private Const m_CompressionUnit As Double = 0.00005
        Private m_Fractal As Fractal
        Private m_IsPartialFractal As Boolean
        ''' <summary>
        ''' One entry per dwell value: Count is the number of samples with that dwell,
        ''' CompressedIndex is its group number, CompressedSlots is how many dwells share that
        ''' group, and CompressedSlot is its position inside the group.
        ''' </summary>
        Private Structure DwellMap
            Dim Count As Integer
            Dim CompressedIndex As Integer
            Dim CompressedSlots As Integer
            Dim CompressedSlot As Integer
        End Structure
        Private m_DwellMap As DwellMap()
        ''' <summary>
        ''' The lowest and highest dwell among counted samples; Value maps dwells below and above
        ''' them to 0 and 1.
        ''' </summary>
        Private m_CutoffLo As Int16
        Private m_CutoffHi As Int16
        ''' <summary>
        ''' m_Total counts samples with dwell from 1 to MaxDwell; m_Count is the number of merged
        ''' groups.
        ''' </summary>
        Private m_Total As Integer
        Private m_Count As Integer
        Private m_Power As Double
        Private m_LogPower As Double
        Private m_RecipPower As Double
        Private m_RecipLogPower As Double
        Private m_Descriptor As SampleDataNormalizer.NormalizerDescriptor

        Public Sub Solidify(ByVal f As Fractal, _
                            ByVal descriptor As SampleDataNormalizer.NormalizerDescriptor)

            ' Implement details after a fractal is generated (since we don't have
            ' access to important fractal details from the descriptor object).

            m_IsPartialFractal = f.IsPartialFractal
            If m_IsPartialFractal Then Return

            'save base points
            m_Fractal = f
            m_Descriptor = descriptor

            'initialize transfer parameters for faster calculations
            Dim power As Double = Math.Max(1.00001, CDbl(descriptor.TransferPower))
            ' Because power was clamped to at least 1.00001, logPower is positive and power - 1 is
            ' nonzero, so these reciprocals and the divisions in ApplyTransferFunction stay
            ' finite.
            Dim logPower As Double = Math.Log(power)
            m_Power = power
            m_LogPower = logPower
            m_RecipPower = 1 / power
            m_RecipLogPower = 1 / logPower

        End Sub

        Public Sub Normalize(ByVal controller As ITaskController)

            If m_IsPartialFractal Then Return

            Dim q As Integer
            Dim i As Int16
            Dim k As Integer
            Dim slots As Integer

            Dim sample As SamplePoint(,) = m_Fractal.Sample
            Dim s As PointI = m_Fractal.Samples

            'step 1: build dwell map
            '-----------------------------------------------------------
            ReDim m_DwellMap(m_Fractal.MaxDwell)
            ' Starting low above any valid dwell and high at 0 lets the first counted sample set
            ' both; if no sample counts, they stay reversed.
            m_CutoffLo = m_Fractal.MaxDwell + 1
            m_CutoffHi = 0
            m_Total = 0
            Dim y As Integer
            Dim x As Integer
            For y = 0 To s.Y - 1
                For x = 0 To s.X - 1
                    With sample(y, x)
                        i = .Dwell
                        ' Dwell 0 and dwells above MaxDwell are left out of the histogram, the
                        ' cutoffs and the total.
                        If (i > 0) AndAlso (i <= m_Fractal.MaxDwell) Then
                            m_DwellMap(i).Count += 1
                            If (i < m_CutoffLo) Then m_CutoffLo = i
                            If (i > m_CutoffHi) Then m_CutoffHi = i
                            m_Total += 1
                        End If
                    End With
                Next
                ' Hands control to the controller on rows 0, 512, 1024 and so on.
                If (y And 511) = 0 Then controller.Yield()
            Next

            m_Fractal.AddInfo("Dwell value range: " & m_CutoffLo & "-" & m_CutoffHi & ". ", True)

            'step 2: if necessary, compress the color slots
            '-----------------------------------------------------------
            If CompressColors Then
                Dim cutoff As Double = PercentCompression * m_CompressionUnit
                ' A nonzero total converts to True; with no counted points, no groups are built.
                If m_Total Then
                    ' For example, 1,000,000 counted points at 50 percent give t = 2500.
                    Dim t As Integer = CInt(m_Total * cutoff)
                    slots = 0 'index of the slot
                    m_Count = 0 'number of merged slots
                    Dim groupPoints As Integer = 0
                    For i = m_CutoffLo To m_CutoffHi
                        ' The threshold grows with distance from the lowest dwell: at CutoffLo, q
                        ' = t * ln(e) = t, and 20 dwells higher it is about 3.12 * t. Higher
                        ' dwells therefore need more points before their group closes.
                        q = CInt(t * Math.Log(CShort(i - m_CutoffLo) + Math.E))
                        With m_DwellMap(i)
                            .CompressedIndex = m_Count
                            .CompressedSlot = slots
                            groupPoints += .Count
                            ' Consecutive dwells keep joining the open group until their summed
                            ' count reaches q or the highest dwell is reached. The highest dwell
                            ' always closes the last group.
                            If groupPoints < q AndAlso i <> m_CutoffHi Then
                                slots += 1
                            Else
                                m_Count += 1
                                ' Fills in the group size for every member of the group just
                                ' closed. For example, dwells 10, 11 and 12 end with slots = 2, so
                                ' entries 10 to 12 each get 3.
                                For k = i - slots To i
                                    m_DwellMap(k).CompressedSlots = slots + 1
                                Next
                                slots = 0
                                groupPoints = 0
                            End If
                        End With
                    Next
                    ' For example, 100 dwell values merged into 25 groups report a 75% compression
                    ' rate.
                    m_Fractal.AddInfo("Color slots before/after merge: " & _
                                      (m_CutoffHi - m_CutoffLo + 1) & ":" & m_Count & ", " & _
                                      "compression rate: " & _
                                      Format((1 - m_Count / (m_CutoffHi - m_CutoffLo + 1)) * 100, "0") & "%.", _
                                      True)
                Else
                    Return
                End If
            End If

        End Sub

        'this function converts a point's dwell into a value

        Public Function Value(ByRef p As SamplePoint) As Double

            ' Points whose dwell is 0 or above MaxDwell return this 0 without any transfer
            ' function.
            Dim v As Double = 0
            Dim b As Double
            Dim f As Double
            Dim g As Double
            Dim z As Double
            Dim zz As Double


            Dim x As Double = 0
            ' x is the width of one group on the 0 to 1 scale.
            If m_Count Then x = 1 / m_Count

            If (p.Dwell > 0) AndAlso (p.Dwell <= m_Fractal.MaxDwell) Then

                If CompressColors Then
                    ' The cutoffs come from the same samples, so these branches only affect points
                    ' that Normalize did not see.
                    If (p.Dwell < m_CutoffLo) Then
                        v = 0
                    ElseIf p.Dwell > m_CutoffHi Then
                        v = 1
                    Else
                        If SmoothColors Then
                            f = p.Magnitude
                            Dim i As Integer = CInt(p.Dwell)
                            b = m_DwellMap(i).CompressedIndex / m_Count
                            g = b + x
                            ' Each dwell gets its own sub-band of its group's band. With 4 groups,
                            ' group index 1, and slot 1 of 3: b = 0.25, g = 0.5, z ≈ 0.333 and zz
                            ' ≈ 0.417. A Magnitude of 0.5 then gives v ≈ 0.375.
                            z = b + (g - b) * m_DwellMap(i).CompressedSlot / m_DwellMap(i).CompressedSlots
                            zz = b + (g - b) * (m_DwellMap(i).CompressedSlot + 1) / m_DwellMap(i).CompressedSlots
                            v = z + (zz - z) * f
                        Else
                            ' Without smoothing, every dwell in a group shares the group's
                            ' starting value, giving flat bands.
                            v = m_DwellMap(p.Dwell).CompressedIndex / m_Count
                        End If
                    End If
                Else
                    If (p.Dwell < m_CutoffLo) Then
                        v = 0
                    ElseIf p.Dwell > m_CutoffHi Then
                        v = 1
                    Else
                        If SmoothColors Then
                            f = p.Magnitude
                            ' Dwell - 1 + Magnitude forms a continuous dwell, scaled so that
                            ' CutoffLo - 1 maps to 0 and CutoffHi to 1. For example, with cutoffs
                            ' 10 and 20, dwell 15 and Magnitude 0.5: b = 14.5 and g = 5.5 / 11 =
                            ' 0.5.
                            b = p.Dwell - 1 + f
                            g = (b - (m_CutoffLo - 1)) / (m_CutoffHi - (m_CutoffLo - 1))
                        Else
                            b = p.Dwell
                            ' When both cutoffs are equal, g stays 0.
                            If m_CutoffHi > m_CutoffLo Then g = (b - m_CutoffLo) / (m_CutoffHi - m_CutoffLo)
                        End If
                        v = g
                    End If
                End If

                'if there is no transfer function, or if it is linear, 
                'we are done; otherwise, we should apply the 
                'desired transfer function to the value
                If m_Descriptor.TransferFunction = TransferFunction.TransferFunctionType.Linear Then
                    Return v
                Else
                    Return ApplyTransferFunction(v)
                End If

            Else
                Return v
            End If

        End Function

        ''' <summary>
        ''' Each curve sends 0 to 0 and 1 to 1, so the result stays on the same scale. An Inverted
        ''' variant maps v to 1 - v, applies the base curve, and maps back again, which mirrors the
        ''' curve through the center of the square.
        ''' </summary>
        Public Function ApplyTransferFunction(ByVal v As Double) As Double
            Select Case m_Descriptor.TransferFunction
                Case TransferFunction.TransferFunctionType.Log
                    v = (Math.Log(v * (m_Power - 1) + 1) * m_RecipLogPower)
                Case TransferFunction.TransferFunctionType.InvertedLog
                    v = 1 - v
                    v = (Math.Log(v * (m_Power - 1) + 1) * m_RecipLogPower)
                    v = 1 - v
                Case TransferFunction.TransferFunctionType.Root
                    v = (Math.Pow(v, m_RecipPower))
                Case TransferFunction.TransferFunctionType.InvertedRoot
                    v = 1 - v
                    v = (Math.Pow(v, m_RecipPower))
                    v = 1 - v
                Case TransferFunction.TransferFunctionType.Power
                    v = (Math.Pow(v, m_Power))
                Case TransferFunction.TransferFunctionType.InvertedPower
                    v = 1 - v
                    v = (Math.Pow(v, m_Power))
                    v = 1 - v
                Case TransferFunction.TransferFunctionType.Exp
                    ' This reaches 1 at v = 1 because Exp(logPower) equals power, so the numerator
                    ' becomes power - 1.
                    v = (Math.Exp(v * m_LogPower) - 1) / (m_Power - 1)
                Case TransferFunction.TransferFunctionType.InvertedExp
                    v = 1 - v
                    v = (Math.Exp(v * m_LogPower) - 1) / (m_Power - 1)
                    v = 1 - v
                Case TransferFunction.TransferFunctionType.Elliptic
                    v = 1 - (1 - (Math.Pow(v, m_Power))) ^ m_RecipPower
                Case TransferFunction.TransferFunctionType.InvertedElliptic
                    v = 1 - v
                    v = 1 - (1 - (Math.Pow(v, m_Power))) ^ m_RecipPower
                    v = 1 - v
                Case TransferFunction.TransferFunctionType.Sigmoid
                    ' Each half is a power curve squeezed into its own half of the range, and the
                    ' two halves meet at 0.5. With power 2, v = 0.25 becomes 0.5, then 0.25, then
                    ' 0.125.
                    If v <= 0.5 Then
                        v = v * 2
                        v = (Math.Pow(v, m_Power))
                        v = v / 2
                    Else
                        v = 1 - (v - 0.5) * 2
                        v = (Math.Pow(v, m_Power))
                        v = (1 - v) * 0.5 + 0.5
                    End If
                Case TransferFunction.TransferFunctionType.InverseSigmoid
                    If v <= 0.5 Then
                        v = v * 2
                        v = (Math.Pow(v, m_RecipPower))
                        v = v / 2
                    Else
                        v = 1 - (v - 0.5) * 2
                        v = (Math.Pow(v, m_RecipPower))
                        v = (1 - v) * 0.5 + 0.5
                    End If
            End Select
            ' The final clamp holds the result between 0 and 1 whatever the input.
            If v < 0 Then v = 0
            If v > 1 Then v = 1
            Return v
        End Function

    End Class

End Namespace
