Imports System.ComponentModel

Partial Class ListBoxEx
    Inherits ListBox

    Private components As IContainer

    'ListBoxEx overrides dispose to clean up the component list.
    ' NOTE: the Form Designer requires the following procedure
    ' It can be modified using the Form Designer.  Do not modify using the code editor.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'ListEditor
        '
        Me.Name = "ListEditor"
        Me.Size = New System.Drawing.Size(448, 256)

    End Sub

End Class
