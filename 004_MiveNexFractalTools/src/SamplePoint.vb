' Holds one fractal sample in a fixed 36-byte explicit layout and turns it into a readable
' multi-line report. Iteration code fills the fields: dwell, final magnitude and angle, orbit-trap
' results and alternate values. ConvertToString reads them back and asks the passed Fractal, its
' orbit trap and its alternate-value settings for the normalized forms. Angles are stored as Int16
' scaled so that ±π maps to ±32767, and the constants convert between that scale, radians and
' degrees. Some fields share bytes, so which one is meaningful depends on how the point was
' filled.
Imports System.Runtime.InteropServices

Namespace MiveNex.FractalTools

    ''' <summary>
    ''' Offsets are summed by hand from field sizes and the last byte sits at offset 35, so a new
    ''' field must be placed by offset, not by declaration order.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)> Public Structure SamplePoint

        'const
        Public Const AngleToShort As Double = &H7FFF / Math.PI ' = (short.maxvalue) / pi
        Public Const ShortToAngle As Double = Math.PI / &H7FFF  ' = pi / (short.maxvalue)
        ''' <summary>
        ''' Equals 180 / 32767; for example an Angle of 16384 prints as about 90.003 degrees.
        ''' </summary>
        Public Const ShortToAngleInDegrees As Double = 0.005493331705679495
        ''' <summary>
        ''' Equals 1 / 65534, the full span from -32767 to 32767, so a stored angle times this
        ''' factor lies between -0.5 and 0.5.
        ''' </summary>
        Public Const NormalizeAngleFactor As Double = 1 / (2 * &H7FFF)


        'atomic values

        <FieldOffset(0)> Public Magnitude As Single
        <FieldOffset(0 + 4)> Public TrapValue As Single
        <FieldOffset(0 + 4 + 4)> Public Alternate1Value As Single
        ''' <summary>
        ''' Alternate2Value overlays TrapValue at offset 4, so writing one changes the other;
        ''' Alternate2Angle and Alternate2Index likewise share bytes with TrapAngle and TrapIndex.
        ''' </summary>
        <FieldOffset(0 + 4)> Public Alternate2Value As Single
        <FieldOffset(0 + 4 + 4 + 4)> Public Dwell As Int16
        <FieldOffset(0 + 4 + 4 + 4 + 2)> Public Angle As Int16
        <FieldOffset(0 + 4 + 4 + 4 + 2 + 2)> Public TrapDwell As Int16
        <FieldOffset(0 + 4 + 4 + 4 + 2 + 2 + 2)> Public TrapCount As Int16
        <FieldOffset(0 + 4 + 4 + 4 + 2 + 2 + 2 + 2)> Public TrapDelta As Int16
        <FieldOffset(0 + 4 + 4 + 4 + 2 + 2 + 2 + 2 + 2)> Public TrapAngle As Int16
        <FieldOffset(0 + 4 + 4 + 4 + 2 + 2 + 2 + 2 + 2 + 2)> Public TrapIndex As Int16
        <FieldOffset(0 + 4 + 4 + 4 + 2 + 2 + 2 + 2 + 2 + 2 + 2)> Public RootIndex As Int16
        <FieldOffset(0 + 4 + 4 + 4 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 2)> Public Alternate1Angle As Int16
        <FieldOffset(0 + 4 + 4 + 4 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 2)> Public Alternate1Index As Int16
        <FieldOffset(0 + 4 + 4 + 4 + 2 + 2 + 2 + 2 + 2)> Public Alternate2Angle As Int16
        <FieldOffset(0 + 4 + 4 + 4 + 2 + 2 + 2 + 2 + 2 + 2)> Public Alternate2Index As Int16
        ''' <summary>
        ''' TrapId follows the ten Int16 slots that start at offset 12, and the three Unused bytes
        ''' pad the structure to 36 bytes.
        ''' </summary>
        <FieldOffset(0 + 4 + 4 + 4 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 2)> Public TrapId As Byte
        <FieldOffset(0 + 4 + 4 + 4 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 1)> Public Unused0 As Byte
        <FieldOffset(0 + 4 + 4 + 4 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 1 + 1)> Public Unused1 As Byte
        <FieldOffset(0 + 4 + 4 + 4 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 2 + 1 + 1 + 1)> Public Unused2 As Byte

        ' conversions
        Public Function ConvertToString(ByVal f As Fractal) As String
            ' A Dwell of -1 marks a domain error, and no other field is reported for it.
            If Me.Dwell = -1 Then Return ("Sample Point: domain error")
            Dim smoothingFactor As Single = 0
            ' A point whose dwell exceeds the fractal's MaxDwell reports a smoothing factor of 0
            ' instead of its stored magnitude.
            If (Dwell <= f.MaxDwell) Then smoothingFactor = Me.Magnitude
            ' Every entry ends with a newline and three spaces, so the next entry, including the
            ' blocks from AlternateInfo, starts indented.
            Dim s As String = "Sample Point: " & vbNewLine & "   " & "Dwell = " & Me.Dwell.ToString & vbNewLine & "   " & _
                "Angle = " & (Angle * ShortToAngleInDegrees).ToString & " degrees" & vbNewLine & "   " & _
                "Magnitude (normalized) = " & (f.Classic.NormalizedMagnitude(Me)).ToString & vbNewLine & "   " & _
                "Smoothing Factor = " & smoothingFactor.ToString & vbNewLine & "   " & _
                "Root Index = " & f.RootIndex(Me).ToString & vbNewLine & "   " & _
                AlternateInfo(f, 1) & AlternateInfo(f, 2)

            ' The orbit-trap block appears only when TrapCount is nonzero.
            If Me.TrapCount <> 0 Then
                Dim ot As OrbitTrap = f.OrbitTrap
                ' When the trap image is computed on the fly, the orbit trap normalizes index and
                ' delta itself; otherwise its TrapIndexNormalizer and TrapDeltaNormalizer are
                ' used.
                If (f.ComputeOrbitTrapImageOnTheFly) Then
                    s = s & "Trap Value = " & Me.TrapValue.ToString & vbNewLine & "   " & _
                        "Trap Angle = " & (Me.TrapAngle * ShortToAngleInDegrees).ToString & " degrees"
                    s = s & vbNewLine & "   " & "Trap Index (normalized) = " & ot.NormalizedTrapIndex(Me).ToString & _
                        vbNewLine & "   " & "Trap Index = " & Me.TrapIndex.ToString & vbNewLine & "   " & _
                        "Trap Delta (normalized) = " & ot.NormalizedTrapDelta(Me).ToString & vbNewLine & "   " & _
                        "Trap Delta = " & Me.TrapDelta.ToString & vbNewLine & "   " & _
                        "Trap Dwell = " & Me.TrapDwell.ToString & vbNewLine & "   " & _
                        "Trap Count = " & Me.TrapCount.ToString & vbNewLine & "   " & _
                        "Trap Id = " & Me.TrapId.ToString & vbNewLine & "   "

                Else
                    'omit offset & passes
                    s = s & "Trap Value = " & Me.TrapValue.ToString & vbNewLine & "   " & _
                        "Trap Angle = " & (Me.TrapAngle * ShortToAngleInDegrees).ToString & " degrees"
                    s = s & vbNewLine & "   " & "Trap Index (normalized) = " & ot.TrapIndexNormalizer.Index(Me).ToString & _
                        vbNewLine & "   " & "Trap Index = " & Me.TrapIndex.ToString & vbNewLine & "   " & _
                        "Trap Delta (normalized) = " & ot.TrapDeltaNormalizer.Index(Me).ToString & vbNewLine & "   " & _
                        "Trap Delta = " & Me.TrapDelta.ToString & vbNewLine & "   " & _
                        "Trap Dwell = " & Me.TrapDwell.ToString & vbNewLine & "   " & _
                        "Trap Count = " & Me.TrapCount.ToString & vbNewLine & "   " & _
                        "Trap Id = " & Me.TrapId.ToString & vbNewLine & "   "
                End If
            End If

            Return s
        End Function

        Private Function AlternateInfo(ByVal f As Fractal, ByVal i As Integer) As String
            Select Case i
                Case 1
                    Dim avii As AlternateValueInfo = f.Alternate1
                    ' An absent alternate, or one mapped to None, adds an empty string, so the
                    ' report simply skips it.
                    If avii Is Nothing OrElse avii.Mapping = AlternateValueInfo.AlternateMap.None Then Return ""
                    Return "Alternate 1 Value (normalized) = " & avii.ValueNormalizer.Value(Me).ToString & vbNewLine & _
                        "   Alternate 1 Value = " & Alternate1Value.ToString & vbNewLine & _
                        "   Alternate 1 Angle = " & (Alternate1Angle * ShortToAngleInDegrees).ToString & " degrees" & _
                        vbNewLine & _
                        "   Alternate 1 Index (normalized) = " & avii.IndexNormalizer.Index(Me).ToString & vbNewLine & _
                        "   Alternate 1 Index = " & Alternate1Index.ToString & vbNewLine & "   "
                Case 2
                    Dim avii As AlternateValueInfo = f.Alternate2
                    If avii Is Nothing OrElse avii.Mapping = AlternateValueInfo.AlternateMap.None Then Return ""
                    Return "Alternate 2 Value (normalized) = " & avii.ValueNormalizer.Value(Me).ToString & vbNewLine & _
                        "   Alternate 2 Value = " & Alternate2Value.ToString & vbNewLine & _
                        "   Alternate 2 Angle = " & (Alternate2Angle * ShortToAngleInDegrees).ToString & " degrees" & _
                        vbNewLine & _
                        "   Alternate 2 Index (normalized) = " & avii.IndexNormalizer.Index(Me).ToString & vbNewLine & _
                        "   Alternate 2 Index = " & Alternate2Index.ToString & vbNewLine & "   "
                Case Else
                    ' Only 1 and 2 name an alternate; any other index adds nothing.
                    Return ""
            End Select
        End Function

    End Structure

End Namespace
