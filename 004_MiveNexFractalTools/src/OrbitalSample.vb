' Holds a fixed eight-slot ring buffer of per-iteration orbit data, plus a count and a symmetry
' index, for one palette sample. AddOrbitInfo writes at Position and advances it. The GetOrbitInfo
' overloads read backwards from the slot just before Position. ConvertToString turns the buffer
' into a readable report by passing the raw byte values through the fractal's normalizers.
Imports System.Runtime.InteropServices

Namespace MiveNex.FractalTools
'*************************************
''' <summary>
''' Represents one sample of the orbital color palette.
''' </summary>
'*************************************
<StructLayout(LayoutKind.Sequential)>
Public Structure OrbitalSample

  Public Const MaxOrbitInfoCount As Integer = 8

  ''' <summary>
  ''' Stores info at Position, then advances Position, wrapping from 7 back to 0, so a ninth add
  ''' overwrites the oldest entry.
  ''' </summary>
  Public Sub AddOrbitInfo(ByVal info As OrbitInfo)
    Select Case Position
      Case 0 : Info0 = info : Position = 1
      Case 1 : Info1 = info : Position = 2
      Case 2 : Info2 = info : Position = 3
      Case 3 : Info3 = info : Position = 4
      Case 4 : Info4 = info : Position = 5
      Case 5 : Info5 = info : Position = 6
      Case 6 : Info6 = info : Position = 7
      Case 7 : Info7 = info : Position = 0
    End Select
  End Sub

  ''' <summary>
  ''' Position marks the next slot to write, so the newest entry sits one slot before it; Position 0
  ''' therefore maps to Info7.
  ''' </summary>
  Public Function GetOrbitInfo() As OrbitInfo
    Select Case Position
      Case 0 : Return Info7
      Case 1 : Return Info0
      Case 2 : Return Info1
      Case 3 : Return Info2
      Case 4 : Return Info3
      Case 5 : Return Info4
      Case 6 : Return Info5
      Case 7 : Return Info6
    End Select
  End Function

  ''' <summary>
  ''' i counts back from the newest entry; for example, Position 2 with i 3 gives -1, wrapped to 7,
  ''' which returns Info6. Only i from 0 to 7 reaches a case; other values fall through and return a
  ''' default OrbitInfo.
  ''' </summary>
  Public Function GetOrbitInfo(ByVal i As Integer) As OrbitInfo
    Dim pos As Integer = Position - i
    If pos < 0 Then pos += MaxOrbitInfoCount
    Select Case pos
      Case 0 : Return Info7
      Case 1 : Return Info0
      Case 2 : Return Info1
      Case 3 : Return Info2
      Case 4 : Return Info3
      Case 5 : Return Info4
      Case 6 : Return Info5
      Case 7 : Return Info6
    End Select
  End Function

  Public Function ConvertToString(ByVal f As Fractal) As String
    If Count = 0 Then Return "Sample is empty" & vbCrLf & "   "
    Dim stuffDump As String = ""
    ' Walks all eight slots from newest to oldest, including slots that were never filled.
    For j As Integer = 0 To 7
      If j <> 0 Then stuffDump &= ", "
      stuffDump &= GetOrbitInfo(j).AttractorIndex.ToString
    Next j
    Dim info As OrbitInfo = GetOrbitInfo()
    ' The Angle byte is scaled so that 255 reads as 180 degrees. SymmetryIndex is divided by the
    ' maximum plus one, so any index up to the maximum gives a value below 1.
    Return "Sample Point: " & vbCrLf & "   " & _
    "Attractor Index (normalized) = " & f.Orbital.AttractorIndexNormalizer.OrbitValueLUT(info.AttractorIndex).ToString & _
    vbCrLf & "   Attractor Index = " & info.AttractorIndex.ToString & _
    vbCrLf & "   Attractor Index History (new to old)= " & stuffDump & _
    vbCrLf & "   Speed = " & f.Orbital.SpeedNormalizer.OrbitValueLUT(info.Speed).ToString & _
    vbCrLf & "   Acceleration = " & f.Orbital.AccelerationNormalizer.OrbitValueLUT(info.Acceleration).ToString & _
    vbCrLf & "   Angle = " & (info.Angle * (180 / 255)).ToString & " degrees" & _
    vbCrLf & "   Count (normalized) = " & f.Orbital.CountNormalizer.Value(Count).ToString & _
    vbCrLf & "   Count = " & Count.ToString & _
    vbCrLf & "   Symmetry Index (normalized) = " & (SymmetryIndex / (f.OrbitalSymmetryIndexMax + 1)).ToString & _
    vbCrLf & "   Symmetry Index = " & SymmetryIndex.ToString & vbCrLf & "   " & vbCrLf & "   "
  End Function

  Public Info0 As OrbitInfo
  Public Info1 As OrbitInfo
  Public Info2 As OrbitInfo
  Public Info3 As OrbitInfo
  Public Info4 As OrbitInfo
  Public Info5 As OrbitInfo
  Public Info6 As OrbitInfo
  Public Info7 As OrbitInfo
  ''' <summary>
  ''' AddOrbitInfo never changes Count.
  ''' </summary>
  Public Count As Integer
  Public SymmetryIndex As Short
  Public Position As Byte
  Public Unused0 As Byte

  Public Structure OrbitInfo

    Public AttractorIndex As Byte
    Public Speed As Byte
    Public Acceleration As Byte
    Public Angle As Byte

  End Structure

End Structure
End Namespace
