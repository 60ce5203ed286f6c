' A Windows Forms control that edits a Classic object's outside normalizer settings (smooth
' colors, color compression and its percentage) and hands inside normalizer editing to a child
' editor. Reset loads the Classic's values into the controls with m_Frozen set, so change events
' raised during loading exit without writing back. The host reaches the control, its size and
' UpdateData through the IPropertiesEditor members.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class ClassicEditor
    Inherits System.Windows.Forms.UserControl
    Implements IPropertiesEditor

    Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal c As Classic)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Reset(container, label, c)
    End Sub

    Dim m_Container As IPropertiesEditorContainer
    Dim m_Classic As Classic
    Dim m_CurrentIndex As Integer
    Dim m_ControlSize As Size
    ''' <summary>
    ''' Starts True so a CheckedChanged raised inside InitializeComponent exits before m_Classic is
    ''' assigned.
    ''' </summary>
    Dim m_Frozen As Boolean = True

    Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal c As Classic)
        m_Frozen = True
        ' Size is captured once here, so ControlSize keeps reporting it even if the control is
        ' resized later.
        m_ControlSize = Me.Size()
        m_Container = container
        m_Classic = c
        Me.gbMain.Text = label

        Me.chkSmoothColors.Checked = m_Classic.ClassicOutsideNormalizer.SmoothColors
        Me.chkCompressColors.Checked = m_Classic.ClassicOutsideNormalizer.CompressColors
        Me.sdrColorCompression.Value = m_Classic.ClassicOutsideNormalizer.PercentCompression
        insideNormalizationEditor.Reset(m_Classic.ClassicInsideNormalizer, True)
        m_Frozen = False
        UpdateEnabled()
    End Sub

    Private Sub UpdateData()
        m_Classic.ClassicOutsideNormalizer.CompressColors = chkCompressColors.Checked
        m_Classic.ClassicOutsideNormalizer.PercentCompression = sdrColorCompression.Value
        m_Classic.ClassicOutsideNormalizer.SmoothColors = chkSmoothColors.Checked
        insideNormalizationEditor.UpdateData()
    End Sub

    Private Sub UpdateEnabled()
        If m_Frozen Then Exit Sub
        ' Copies the controls into the Classic first, so CompressColors read next reflects the
        ' checkbox just toggled.
        UpdateData()
        Dim enabled As Boolean = m_Classic.ClassicOutsideNormalizer.CompressColors
        gbColorCompression.Enabled = True
        insideNormalizationEditor.Visible = True
        lblColorCompression.Enabled = enabled
        sdrColorCompression.Enabled = enabled
    End Sub

    Private Sub UpdateChildren()
        ' While frozen, no resize request goes to the container.
        If m_Frozen Then Exit Sub
        m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.Resize)
    End Sub

#Region "IPropertiesEditor Implementation"
    Private Function Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
    End Sub
#End Region

    ''' <summary>
    ''' Only the compress checkbox is wired here; smooth colors and slider edits reach the Classic
    ''' only when UpdateData runs.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCompressColors.CheckedChanged
        UpdateEnabled()
    End Sub
End Class
End Namespace
