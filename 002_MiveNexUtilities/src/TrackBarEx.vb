''' <summary>
''' Track bar whose height is pinned to the Height property. AutoSize is turned off so the height
''' can be set, and every resize resets the base height to the stored value, so layout or designer
''' resizing leaves the height unchanged.
''' </summary>
Public Class TrackBarEx

#Region " Windows Form Designer generated code "

  Public Sub New()
    MyBase.New()

    'This call is required by the Designer.
    InitializeComponent()
    Initialize()

    'Add any initialization after the InitializeComponent() call

  End Sub

#End Region

  Private Sub Initialize()
    AutoSize = False
  End Sub

  Private m_Height As Integer = 21
  <System.ComponentModel.DefaultValue(21), System.ComponentModel.Description("Height for the trackbar")> _
  Public Shadows Property Height() As Integer
    Get
      Return m_Height
    End Get
    Set(ByVal Value As Integer)
      m_Height = Value
      MyBase.Height = m_Height
    End Set
  End Property

  Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
    MyBase.Height = m_Height
    MyBase.OnResize(e)
  End Sub

End Class
