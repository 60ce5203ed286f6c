''' <summary>
''' An ArrayList of copied objects: Reset replaces all contents with a collection, or empties it for
''' Nothing, then raises ContentsChanged.
''' </summary>
Public Class ObjectClipboard
    Inherits ArrayList

    Public Sub New()
        MyBase.New()
    End Sub

    Public Event ContentsChanged(ByVal sender As Object, ByVal e As EventArgs)

    Public Function IsEmpty() As Boolean
        Return (Me.Count = 0)
    End Function

    Public Sub Reset(ByVal c As ICollection)
        Clear()
        If Not c Is Nothing Then
            AddRange(c)
        End If
        RaiseEvent ContentsChanged(Me, New EventArgs)
    End Sub
End Class
