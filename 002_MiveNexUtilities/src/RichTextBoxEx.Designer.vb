Partial Public Class RichTextBoxEx

    '
    '***************************************************************************************
    '  Dispose - Free any resources we've allocated
    '***************************************************************************************
    '
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            DisposeFonts()

            If Not components Is Nothing Then
                components.Dispose()
            End If

            If Not popupMenu Is Nothing Then
                popupMenu.Dispose()
                popupMenu = Nothing
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    '
    '***************************************************************************************
    '  Component Designer generated code
    '***************************************************************************************
    '
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub
End Class
