' A Windows Forms control edits a ShapeOrbitTrap's properties on behalf of an
' IPropertiesEditorContainer. The constructor calls Reset, which copies the trap's values into the
' controls while the editor is frozen, then unfreezes it and calls UpdateEnabled. UpdateEnabled
' first writes every control value back into the trap through UpdateData, then enables or disables
' controls based on the Solid flag and the processing directive. The editor asks the container to
' update layers and refreshes the group caption when a shape type changes, or when a directive
' change switches between shape-1-only and another mode.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class ShapeOrbitTrapEditor
    Inherits UserControl
    Implements IPropertiesEditor

    Private m_Container As IPropertiesEditorContainer
    Private m_ShapeOrbitTrap As ShapeOrbitTrap
    Private m_Shape1Only As Boolean
    Private m_ControlSize As Size

    ''' <summary>
    ''' Starts True so that change events raised while Reset fills the controls do not write
    ''' half-filled values back into the trap or send requests to the container.
    ''' </summary>
    Private m_Frozen As Boolean = True

    ' *********************************************************************************************
    ' Class initialization

    Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal ot As ShapeOrbitTrap)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Call Reset(container, label, ot)
    End Sub

    Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal ot As ShapeOrbitTrap)
        m_Frozen = True
        ' ControlSize later returns this size, captured at reset, rather than the control's
        ' current size.
        m_ControlSize = Me.Size
        m_Container = container
        m_ShapeOrbitTrap = ot

        gbMain.Text = label

        ' Set processing directive first - it controls what else will be enabled
        cboDirective.Items.Clear()
        cboDirective.Items.AddRange(ShapeTransformationSet.ProcessingDirectiveDescriptors())
        ' The directive's enum value is used directly as the list index, so the descriptor order
        ' must match the enum order.
        cboDirective.SelectedIndex = m_ShapeOrbitTrap.ShapeTransformationSet.Directive

        ' Create editors
        shape1.Reset(m_ShapeOrbitTrap.ShapeTransformationSet.Shape(0))
        shape2.Reset(m_ShapeOrbitTrap.ShapeTransformationSet.Shape(1))

        ' Set remaining...
        txtCenter.Value = m_ShapeOrbitTrap.Center
        txtAngle.Value = m_ShapeOrbitTrap.Angle
        txtCount.Value = m_ShapeOrbitTrap.Count
        txtRadialSpacing.Value = m_ShapeOrbitTrap.RadialSpacing
        chkSolid.Checked = m_ShapeOrbitTrap.Solid
        chkPeakAtHole.Checked = m_ShapeOrbitTrap.PeakAtHole
        txtHole.Value = m_ShapeOrbitTrap.Hole
        txtLineWidth.Value = m_ShapeOrbitTrap.LineWidth
        ' Must be cleared before UpdateEnabled, because that method does nothing while frozen.
        m_Frozen = False

        ' Set enabled state
        Call UpdateEnabled()
    End Sub

    ' *********************************************************************************************
    ' Implementation

    Private Sub UpdateLabel()
        If Not m_Frozen Then
            ' The container is asked to update layers before the caption is rebuilt from the
            ' trap's long name.
            m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.UpdateLayers)
            gbMain.Text = m_ShapeOrbitTrap.LongTrapName
        End If
    End Sub

    Private Sub UpdateData()
        ' Update shape
        m_ShapeOrbitTrap.ShapeTransformationSet.Directive = CType(cboDirective.SelectedIndex, ShapeTransformationSet.ProcessingDirective)
        shape1.UpdateData()
        shape2.UpdateData()

        ' Set remaining...
        m_ShapeOrbitTrap.Center = txtCenter.Value
        m_ShapeOrbitTrap.Angle = txtAngle.Value
        ' CInt rounds the entered value to a whole count.
        m_ShapeOrbitTrap.Count = CInt(txtCount.Value)
        m_ShapeOrbitTrap.RadialSpacing = txtRadialSpacing.Value
        m_ShapeOrbitTrap.PeakAtHole = chkPeakAtHole.Checked
        m_ShapeOrbitTrap.Solid = chkSolid.Checked
        m_ShapeOrbitTrap.Hole = txtHole.Value
        m_ShapeOrbitTrap.LineWidth = txtLineWidth.Value

        ' This is the only place m_Shape1Only changes, which lets the event handler compare its
        ' value before and after an update.
        m_Shape1Only = (m_ShapeOrbitTrap.ShapeTransformationSet.Directive = ShapeTransformationSet.ProcessingDirective.Shape1)
    End Sub

    Private Sub UpdateEnabled()
        If Not m_Frozen Then
            ' Start with data
            Call UpdateData()

            ' Update controls that can be disabled
            gbShape1.Enabled = True
            ' Shape 2 is disabled only when the directive is Shape1.
            gbShape2.Enabled = Not m_Shape1Only

            ' Update solid-dependent controls
            Dim solid As Boolean = m_ShapeOrbitTrap.Solid
            Me.lblPeakAtHole.Enabled = solid
            Me.chkPeakAtHole.Enabled = solid
            Me.lblHole.Enabled = solid
            Me.lblHoleDetails.Enabled = solid
            Me.txtHole.Enabled = solid
            Me.lblLineWidth.Enabled = Not solid
            Me.lblLineWidthDetails.Enabled = Not solid
            Me.txtLineWidth.Enabled = Not solid
            Me.lblCount.Enabled = Not solid
            Me.lblCountDetails.Enabled = Not solid
            Me.txtCount.Enabled = Not solid
            Me.lblRadialSpacing.Enabled = Not solid
            Me.lblRadialSpacingDetails.Enabled = Not solid
            Me.txtRadialSpacing.Enabled = Not solid
        End If
    End Sub

    ''' <summary>
    ''' For example, ticking chkSolid leaves m_Shape1Only unchanged, so the caption stays the same,
    ''' while changing the directive to or from Shape1 flips the flag and triggers UpdateLabel.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As EventArgs) Handles chkSolid.CheckedChanged, cboDirective.SelectedIndexChanged
        Dim lastShape1Only As Boolean = m_Shape1Only
        Call UpdateEnabled()
        If lastShape1Only <> m_Shape1Only Then
            Call UpdateLabel()
        End If
    End Sub

    ''' <summary>
    ''' Handles type changes from both shape editors.
    ''' </summary>
    Private Sub shape1_TypeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles shape1.TypeChanged, shape2.TypeChanged
        Call UpdateLabel()
    End Sub

    Private Function ControlF() As Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function ControlSize() As Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    ''' <summary>
    ''' Lets the container pull the current control values into the trap without changing which
    ''' controls are enabled.
    ''' </summary>
    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        Call UpdateData()
    End Sub

    ''' <summary>
    ''' No command is acted on.
    ''' </summary>
    Private Sub HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
        ' Do nothing
    End Sub

End Class
End Namespace
