Public Class ColorTools

    ''' <summary>
    ''' Number of colours in an 8-bit colour table, used as a gradient's table size.
    ''' </summary>
    Public Const EightBitColorSpace As Integer = 256

End Class
