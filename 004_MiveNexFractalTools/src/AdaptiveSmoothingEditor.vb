' A WinForms panel that edits an Orbital's adaptive smoothing filter and its smoothing normalizer.
' Reset loads the filter's values into the checkbox, both combo boxes and the power box. While it
' does so, m_Frozen blocks any write-back. UpdateEnabled then writes the controls back to the
' filter and enables the other inputs only when Active is checked. The host reaches the panel
' through IPropertiesEditor, whose HandleCommand ignores every command.
Imports System.ComponentModel
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class AdaptiveSmoothingEditor
    Inherits System.Windows.Forms.UserControl
    Implements MiveNex.Utilities.IPropertiesEditor

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal label As String, ByVal obj As Orbital)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Reset(label, obj)
    End Sub

#End Region

    Private m_Orbital As Orbital
    Private m_Filter As AdaptiveSmoothing
    Private m_ControlSize As Size

#Region " Data Handlers "
    ''' <summary>
    ''' Starts True so a CheckedChanged raised during construction, before Reset finishes, cannot
    ''' write half-loaded values into the filter.
    ''' </summary>
    Private m_Frozen As Boolean = True
    Private Sub Reset(ByVal label As String, ByVal obj As Orbital)
        m_Frozen = True
        ' This captured size is what ControlSize reports to the host.
        m_ControlSize = MyBase.Size

        m_Orbital = obj
        m_Filter = m_Orbital.AdaptiveSmoothing

        gbMain.Text = label
        cboType.Items.Clear()
        cboWeight.Items.Clear()

        ' The items must be in place before SelectedIndex is set, since Type and Weight are used
        ' directly as indexes into these lists.
        cboType.Items.AddRange(AdaptiveSmoothing.KernelTypeDescriptors)
        cboWeight.Items.AddRange(AdaptiveSmoothing.WeightTypeDescriptors)

        chkActive.Checked = m_Filter.Active
        cboType.SelectedIndex = m_Filter.Type
        cboWeight.SelectedIndex = m_Filter.Weight
        txtPower.Value = m_Filter.Power

        normalizationEditor.Reset(m_Orbital.SmoothingNormalizer)

        m_Frozen = False
        UpdateEnabled()
    End Sub

    Private Sub UpdateData()
        m_Filter.Active = chkActive.Checked
        m_Filter.Type = cboType.SelectedIndex
        m_Filter.Weight = cboWeight.SelectedIndex
        m_Filter.Power = txtPower.Value

        normalizationEditor.UpdateData()
    End Sub

    Private Sub UpdateEnabled()
        If m_Frozen Then Return
        ' Writing the data first makes newState reflect the checkbox value the user just toggled.
        UpdateData()

        Dim newState As Boolean = m_Filter.Active

        lblType.Enabled = newState
        cboType.Enabled = newState

        lblWeight.Enabled = newState
        cboWeight.Enabled = newState

        lblPower.Enabled = newState
        lblPowerDetails.Enabled = newState
        txtPower.Enabled = newState

        normalizationEditor.Enabled = newState
    End Sub

    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkActive.CheckedChanged
        UpdateEnabled()
    End Sub


#End Region

#Region " IPropertiesEditor "
    Private Function Control() As System.Windows.Forms.Control Implements MiveNex.Utilities.IPropertiesEditor.Control
        Return Me
    End Function

    Private Function ControlSize() As System.Drawing.Size Implements MiveNex.Utilities.IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements MiveNex.Utilities.IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub HandleCommand(ByVal command As MiveNex.Utilities.IPropertiesEditor.CommandType) Implements MiveNex.Utilities.IPropertiesEditor.HandleCommand
    End Sub
#End Region
End Class
End Namespace
