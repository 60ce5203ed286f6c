''' <summary>
''' Text box that raises Validate both when the control validates and when the user presses Enter,
''' and shows validity through its background colour. IsValid is set from outside and repaints the
''' background only when the flag actually changes.
''' </summary>
Public Class TextBoxEx

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Public Event Validate(ByVal sender As Object, ByVal e As System.EventArgs)

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        RaiseEvent Validate(Me, New System.EventArgs)
        MyBase.OnValidating(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            RaiseEvent Validate(Me, New System.EventArgs)
            ' Marking Enter as handled keeps it out of the text and skips the base key handling.
            e.Handled = True
        Else
            MyBase.OnKeyPress(e)
        End If
    End Sub

    Private m_IsValid As Boolean = True
    <System.ComponentModel.Browsable(False)> _
    Public Property IsValid() As Boolean
        Get
            Return m_IsValid
        End Get
        Set(ByVal Value As Boolean)
            If Value <> m_IsValid Then
                m_IsValid = Value
                UpdateBackColor()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Disabled takes priority over validity: a disabled box always shows the Control colour, and
    ''' re-enabling restores the Window or light-yellow colour from the stored flag.
    ''' </summary>
    Private Sub UpdateBackColor()
        If Me.Enabled Then
            If m_IsValid Then
                Me.BackColor = System.Drawing.SystemColors.Window
            Else
                Me.BackColor = System.Drawing.Color.LightYellow
            End If
        Else
            Me.BackColor = System.Drawing.SystemColors.Control
        End If
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        UpdateBackColor()
        MyBase.OnEnabledChanged(e)
    End Sub
End Class
