' Provides a Windows Forms editor that shows and changes the settings of one OrbitTrap object in
' place. Reset loads the trap's values into the combo boxes, numeric inputs and check boxes while
' the editor is frozen, then unfreezes it. Changing the directive or the opacity-processing check
' box copies every control back into the trap and then enables or disables the option groups to
' match. A host container uses the IPropertiesEditor members to get the control and its designed
' size and to commit pending edits.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class OrbitTrapEditor
    Implements IPropertiesEditor
    Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal ot As OrbitTrap)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Reset(container, label, ot)
    End Sub

    Private m_Container As IPropertiesEditorContainer
    Private m_OrbitTrap As OrbitTrap
    Private m_ControlSize As System.Drawing.Size
    ''' <summary>
    ''' Starts True so that change events raised during InitializeComponent and while Reset loads
    ''' the controls do not run UpdateData against a missing or half-loaded trap.
    ''' </summary>
    Private m_Frozen As Boolean = True

    Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal ot As OrbitTrap)
        m_Frozen = True

        ' Records the size before any host resizes the control, and ControlSize reports this size.
        m_ControlSize = Me.Size
        m_Container = container
        m_OrbitTrap = ot

        gbMain.Text = label

        ' Clearing first lets Reset run again without adding the descriptor items twice.
        cboDirective.Items.Clear()
        cboMatchCriteria.Items.Clear()
        cboDwellPattern.Items.Clear()

        cboDirective.Items.AddRange(OrbitTrap.TrapDirectiveDescriptors)
        cboMatchCriteria.Items.AddRange(OrbitTrap.MatchCriteriaMapDescriptors)
        cboDwellPattern.Items.AddRange(OrbitTrap.DwellPatternMapDescriptors)

        ' Each SelectedIndex is taken straight from the trap's value, so the descriptor arrays
        ' must be in the same order as the enum values; for example, a Directive of 2 selects the
        ' third descriptor.
        cboDirective.SelectedIndex = m_OrbitTrap.Directive
        cboMatchCriteria.SelectedIndex = m_OrbitTrap.MatchCriteria
        cboDwellPattern.SelectedIndex = m_OrbitTrap.DwellPattern

        txtPatternN.Value = m_OrbitTrap.PatternN
        txtPatternRotate.Value = m_OrbitTrap.PatternRotate
        chkReversePattern.Checked = m_OrbitTrap.ReversePattern
        chkBlendMatchingPoints.Checked = m_OrbitTrap.BlendMatchingPoints
        chkPerformOrbitOpacityProcessing.Checked = m_OrbitTrap.PerformOrbitOpacityProcessing
        txtMaxTrapCount.Value = m_OrbitTrap.MaxTrapCount

        txtMaxTrapIndex.Value = m_OrbitTrap.MaxTrapIndex
        txtMaxTrapDelta.Value = m_OrbitTrap.MaxTrapDelta

        ' Unfreezing before UpdateEnabled lets that call write the loaded values back and set the
        ' initial enabled state of the groups.
        m_Frozen = False

        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Copies all controls into the trap, and CInt rounds any fractional numeric value to the
    ''' nearest integer.
    ''' </summary>
    Private Sub UpdateData()
        m_OrbitTrap.Directive = cboDirective.SelectedIndex
        m_OrbitTrap.MatchCriteria = cboMatchCriteria.SelectedIndex
        m_OrbitTrap.DwellPattern = cboDwellPattern.SelectedIndex
        m_OrbitTrap.PatternN = CInt(txtPatternN.Value)
        m_OrbitTrap.PatternRotate = CInt(txtPatternRotate.Value)
        m_OrbitTrap.ReversePattern = chkReversePattern.Checked
        m_OrbitTrap.BlendMatchingPoints = chkBlendMatchingPoints.Checked
        m_OrbitTrap.PerformOrbitOpacityProcessing = chkPerformOrbitOpacityProcessing.Checked
        m_OrbitTrap.MaxTrapCount = CInt(txtMaxTrapCount.Value)

        m_OrbitTrap.MaxTrapIndex = CInt(txtMaxTrapIndex.Value)
        m_OrbitTrap.MaxTrapDelta = CInt(txtMaxTrapDelta.Value)
    End Sub

    Private Sub UpdateEnabled()
        If Not m_Frozen Then
            ' The trap is refreshed first so that the Select below reads the directive the user
            ' just chose.
            UpdateData()

            ' A directive not listed below leaves both groups in their previous enabled state.
            Select Case m_OrbitTrap.Directive
                Case OrbitTrap.TrapDirective.TrapFirstPoint, OrbitTrap.TrapDirective.TrapLastPoint, OrbitTrap.TrapDirective.TrapClosestPoint
                    gbMatchCriteria.Enabled = False
                    gbDwellPattern.Enabled = False
                Case OrbitTrap.TrapDirective.TrapMatchingPoint
                    gbMatchCriteria.Enabled = True
                    gbDwellPattern.Enabled = False
                Case OrbitTrap.TrapDirective.TrapPointsUsingDwellPattern
                    gbMatchCriteria.Enabled = False
                    gbDwellPattern.Enabled = True
            End Select

            gbNormalization.Enabled = m_OrbitTrap.PerformOrbitOpacityProcessing
        End If
    End Sub

    ''' <summary>
    ''' Only these two events are handled, so edits to other controls reach the trap only through a
    ''' later UpdateData call.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDirective.SelectedIndexChanged, _
                                                                                           chkPerformOrbitOpacityProcessing.CheckedChanged
        UpdateEnabled()
    End Sub

#Region "IPropertiesEditor"
    Private Function Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    ''' <summary>
    ''' Lets the container commit the editor's current values to the trap, for example before using
    ''' it.
    ''' </summary>
    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
        'Nothing is required.
    End Sub
#End Region
End Class
End Namespace
