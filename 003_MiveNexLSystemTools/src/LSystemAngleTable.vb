' Precomputes cosine and sine for count equal steps around the full circle and maps any integer
' turn index into that table.
Imports System.Math

Public Class LSystemAngleTable

    Private m_Count As Int32
    Private m_Cos() As Double
    Private m_Sin() As Double

    Public Sub New(ByVal count As Int32)

        m_Count = count

        ReDim m_Cos(m_Count - 1)
        ReDim m_Sin(m_Count - 1)

        Dim delRad As Double = (2 * PI) / m_Count

        For i As Int32 = 0 To count - 1
            m_Cos(i) = Cos(delRad * i)
            m_Sin(i) = Sin(delRad * i)
        Next i

    End Sub

    Public Function Count() As Int32
        Return m_Count
    End Function

    Public Function CosAng(ByVal i As Int32) As Double
        Return m_Cos(i)
    End Function

    Public Function SinAng(ByVal i As Int32) As Double
        Return m_Sin(i)
    End Function

    ''' <summary>
    ''' Wraps any integer into 0 to count - 1: with count 4, -1 gives 3, -4 gives 0, and 6 gives 2.
    ''' </summary>
    Public Function Index(ByVal i As Int32) As Int32
        If i < 0 Then
            Return (m_Count - (-i Mod m_Count)) Mod m_Count
        Else
            Return i Mod m_Count
        End If
    End Function

End Class
