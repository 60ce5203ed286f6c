Partial Public Class PictureBoxEx
  Inherits PictureBox

  'Control overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
      m_ZoomBoxRotate1Cursor.Dispose()
      m_ZoomBoxRotate2Cursor.Dispose()
      m_ZoomBoxRotate3Cursor.Dispose()
      m_ZoomBoxRotate4Cursor.Dispose()
      m_ZoomBoxRotate1Cursor = Nothing
      m_ZoomBoxRotate2Cursor = Nothing
      m_ZoomBoxRotate3Cursor = Nothing
      m_ZoomBoxRotate4Cursor = Nothing
      If m_Bitmap IsNot Nothing Then
        m_Bitmap.Dispose()
        m_Bitmap = Nothing
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    components = New System.ComponentModel.Container
  End Sub

End Class
