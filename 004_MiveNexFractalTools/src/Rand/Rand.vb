' Generates pseudo-random Integers with the ISAAC scheme. Init mixes fixed constants, plus any
' seed words already placed in rsl, into the 256-word mem state, then calls Isaac to fill rsl with
' the first batch. Isaac advances mem and the a, b, c accumulators and rewrites all 256 words of
' rsl at once. val hands those words out one at a time from the top of rsl down, using count as
' its cursor, and calls Isaac again once the batch is spent.
Option Strict On
Namespace MiveNex.FractalTools.Rand
''' <summary>
'''  ISAAC Random Number Generator
'''  A cryptographically secure Pseudo-random number generator.
''' </summary>
Public Class Rand
    Public Const SIZEL As Integer = 8
    Public Const SIZE As Integer = 256
    ''' <summary>
    ''' Equals 255 times 4, so (x And MASK) &gt;&gt; 2 always yields an index from 0 to 255; for x =
    ''' &amp;H3FF the mask gives 1020 and the shift gives 255.
    ''' </summary>
    Public Const MASK As Integer = 1020

    ''' <summary>
    ''' Number of rsl words not yet returned by val; val decrements it before reading, so values
    ''' come out from index 255 downward.
    ''' </summary>
    Public count As Integer
    ''' <summary>
    ''' Holds the seed words before Init(True) and afterwards the output batch written by Isaac.
    ''' </summary>
    Public rsl(SIZE - 1) As Integer

#Region "Secrets"
    ''' <summary>
    ''' Advanced by Isaac; a, b and c start at zero and are never reset, because Init works on
    ''' locals with the same names.
    ''' </summary>
    Private mem(SIZE - 1) As Integer
    Private a As Integer
    Private b As Integer
    Private c As Integer

#End Region


    Public Sub New()
        Me.Init(False)
    End Sub

    ''' <summary>
    ''' Seed words fill rsl from index 0, so seed may hold at most SIZE elements; words past its
    ''' length stay zero.
    ''' </summary>
    Public Sub New(ByVal seed() As Integer)
        Dim i As Integer
        For i = 0 To seed.Length - 1
            rsl(i) = seed(i)
        Next
        Me.Init(True)
    End Sub

    Public Sub Isaac()
        Dim x, y As Integer
        Dim i, j As Integer
        ' c counts Isaac calls, so b receives a different increment on every batch.
        c += 1
        b = b + c
        i = 0
        ' The first loop pairs each i in the lower half with j in the upper half, and the second
        ' loop reverses that, so each mem word is mixed with the word half the array away.
        j = SIZE \ 2
        While i < SIZE \ 2
            x = mem(i)
            ' The four steps use shifts of 13 left, 6 right, 2 left and 16 right in turn; the
            ' right shifts go through CUInt so they fill with zeros instead of copying the sign
            ' bit.
            a = a Xor (a << 13)
            a = a + mem(j)
            j += 1
            ' mem is indexed by bits 2 to 9 of x here and by bits 10 to 17 of y below, and b
            ' becomes both the output word and an input to the next step.
            y = (mem((x And MASK) >> 2)) + a + b
            mem(i) = y
            b = (mem((y >> 8 And MASK) >> 2)) + x
            rsl(i) = b
            i += 1

            x = mem(i)
            a = a Xor (CInt(CUInt(a) >> 6))
            a = a + mem(j)
            j += 1
            y = (mem((x And MASK) >> 2)) + a + b
            mem(i) = y
            b = (mem((y >> 8 And MASK) >> 2)) + x
            rsl(i) = b
            i += 1

            x = mem(i)
            a = a Xor (a << 2)
            a = a + mem(j)
            j += 1
            y = (mem((x And MASK) >> 2)) + a + b
            mem(i) = y
            b = (mem((y >> 8 And MASK) >> 2)) + x
            rsl(i) = b
            i += 1

            x = mem(i)
            a = a Xor (CInt(CUInt(a) >> 16))
            a = a + mem(j)
            j += 1
            y = (mem((x And MASK) >> 2)) + a + b
            mem(i) = y
            b = (mem((y >> 8 And MASK) >> 2)) + x
            rsl(i) = b
            i += 1
        End While
        ' i continues from 128, so this loop rewrites the upper half while reading j from the
        ' lower half.
        j = 0
        While j < (SIZE \ 2)
            x = mem(i)
            a = a Xor (a << 13)
            a = a + mem(j)
            j += 1
            y = (mem((x And MASK) >> 2)) + a + b
            mem(i) = y
            b = (mem((y >> 8 And MASK) >> 2)) + x
            rsl(i) = b
            i += 1

            x = mem(i)
            a = a Xor (CInt(CUInt(a) >> 6))
            a = a + mem(j)
            j += 1
            y = (mem((x And MASK) >> 2)) + a + b
            mem(i) = y
            b = (mem((y >> 8 And MASK) >> 2)) + x
            rsl(i) = b
            i += 1

            x = mem(i)
            a = a Xor (a << 2)
            a = a + mem(j)
            j += 1
            y = (mem((x And MASK) >> 2)) + a + b
            mem(i) = y
            b = (mem((y >> 8 And MASK) >> 2)) + x
            rsl(i) = b
            i += 1

            x = mem(i)
            a = a Xor (CInt(CUInt(a) >> 16))
            a = a + mem(j)
            j += 1
            y = (mem((x And MASK) >> 2)) + a + b
            mem(i) = y
            b = (mem((y >> 8 And MASK) >> 2)) + x
            rsl(i) = b
            i += 1
        End While
    End Sub

    Public Sub Init(ByVal flag As Boolean)
        ' These locals shadow the a, b and c fields, so Init leaves the generator's accumulators
        ' untouched.
        Dim a, b, c, d, e, f, g, h, i As Integer
        Dim aa As UInt32 = &H9E3779B9UI
        a = CInt(aa)
        b = a
        c = a
        d = a
        e = a
        f = a
        g = a
        h = a

        ' All eight mixers start from one fixed constant; four unseeded rounds spread it before
        ' mem is filled.
        For i = 1 To 4
            a = a Xor (b << 11)
            d = d + a
            b = b + c
            b = b Xor (CInt(CUInt(c) >> 2))
            e = e + b
            c = c + d
            c = c Xor (d << 8)
            f = f + c
            d = d + e
            d = d Xor (CInt(CUInt(e) >> 16))
            g = g + d
            e = e + f
            e = e Xor (f << 10)
            h = h + e
            f = f + g
            f = f Xor (CInt(CUInt(g) >> 4))
            a = a + f
            g = g + h
            g = g Xor (h << 8)
            b = b + g
            h = h + a
            h = h Xor (CInt(CUInt(a) >> 9))
            c = c + h
            a = a + b
        Next

        ' Fills mem eight words per pass; with flag set, each pass first adds the matching eight
        ' seed words from rsl, and the mixers carry forward into later blocks.
        For i = 0 To SIZE - 1 Step 8
            If (flag) Then
                a = a + rsl(i)
                b = b + rsl(i + 1)
                c = c + rsl(i + 2)
                d = d + rsl(i + 3)
                e = e + rsl(i + 4)
                f = f + rsl(i + 5)
                g = g + rsl(i + 6)
                h = h + rsl(i + 7)
            End If
            a = a Xor (b << 11)
            d = d + a
            b = b + c
            b = b Xor (CInt(CUInt(c) >> 2))
            e = e + b
            c = c + d
            c = c Xor (d << 8)
            f = f + c
            d = d + e
            d = d Xor (CInt(CUInt(e) >> 16))
            g = g + d
            e = e + f
            e = e Xor (f << 10)
            h = h + e
            f = f + g
            f = f Xor (CInt(CUInt(g) >> 4))
            a = a + f
            g = g + h
            g = g Xor (h << 8)
            b = b + g
            h = h + a
            h = h Xor (CInt(CUInt(a) >> 9))
            c = c + h
            a = a + b
            mem(i) = a
            mem(i + 1) = b
            mem(i + 2) = c
            mem(i + 3) = d
            mem(i + 4) = e
            mem(i + 5) = f
            mem(i + 6) = g
            mem(i + 7) = h
        Next

        ' The second pass folds the finished mem back in, so even the first blocks come to depend
        ' on every seed word.
        If (flag) Then
            For i = 0 To SIZE - 1 Step 8
                a = a + mem(i)
                b = b + mem(i + 1)
                c = c + mem(i + 2)
                d = d + mem(i + 3)
                e = e + mem(i + 4)
                f = f + mem(i + 5)
                g = g + mem(i + 6)
                h = h + mem(i + 7)
                a = a Xor (b << 11)
                d = d + a
                b = b + c
                b = b Xor (CInt(CUInt(c) >> 2))
                e = e + b
                c = c + d
                c = c Xor (d << 8)
                f = f + c
                d = d + e
                d = d Xor (CInt(CUInt(e) >> 16))
                g = g + d
                e = e + f
                e = e Xor (f << 10)
                h = h + e
                f = f + g
                f = f Xor (CInt(CUInt(g) >> 4))
                a = a + f
                g = g + h
                g = g Xor (h << 8)
                b = b + g
                h = h + a
                h = h Xor (CInt(CUInt(a) >> 9))
                c = c + h
                a = a + b
                mem(i) = a
                mem(i + 1) = b
                mem(i + 2) = c
                mem(i + 3) = d
                mem(i + 4) = e
                mem(i + 5) = f
                mem(i + 6) = g
                mem(i + 7) = h
            Next
        End If
        ' Produces the first batch and sets count to SIZE, so the first val call returns rsl(255).
        Me.Isaac()
        count = SIZE
    End Sub

    Public Function val() As Integer
        count -= 1
        ' Once all 256 words are used, Isaac refills rsl and the cursor restarts at 255, so each
        ' Isaac call serves 256 val calls.
        If count < 0 Then
            Me.Isaac()
            count = 255
        End If
        Return rsl(count)
    End Function
End Class
End Namespace
