' Lets the user edit a Fractal's classic and orbit-trap settings (processing modes, bailout, dwell
' limits, smoothing, root detection and cycle detection) through combo boxes, text fields, check
' boxes and three radio options. Reset loads every control from the fractal with m_Frozen set, so
' the change events it triggers do nothing. UpdateData writes the controls back into the same
' fractal. Change handlers call UpdateEnabled, which writes the data and then sets which controls
' are enabled, and UpdateChildren, which asks the container to refresh. The radio options and the
' two processing combos mirror each other through UpdateTypeSelectors and
' UpdateProcessingSelectors.
Imports MiveNex.Utilities
Namespace MiveNex.FractalTools
''' <summary>
''' A classic fractal editor.
''' </summary>
Public Class ClassicFractalEditor
    Implements IPropertiesEditor
    ''' <summary>
    ''' Reset must come after InitializeComponent, because it fills controls that
    ''' InitializeComponent creates.
    ''' </summary>
    Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal f As Fractal)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Reset(container, label, f)
    End Sub
    ''' <summary>
    ''' The host that receives UpdateContainer requests when a processing or expression choice
    ''' changes.
    ''' </summary>
    Dim m_Container As IPropertiesEditorContainer
    Dim m_Fractal As Fractal
    ''' <summary>
    ''' The control's size as captured in Reset, reported through IPropertiesEditor.ControlSize.
    ''' </summary>
    Dim m_ControlSize As Size
    ''' <summary>
    ''' Starts True so that events raised while InitializeComponent and Reset set control values
    ''' skip UpdateData and container requests; only Reset and the option handler clear it.
    ''' </summary>
    Private m_Frozen As Boolean = True
    'Initialize the data from the fractal to the editor controls
    Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal f As Fractal)
        ' Freezing first keeps the SelectedIndex, Checked and Value assignments below from writing
        ' half-loaded controls back into the fractal.
        m_Frozen = True

        ' This takes the size at construction time, after InitializeComponent, before any later
        ' resizing by the container.
        m_ControlSize = MyBase.Size
        m_Container = container
        m_Fractal = f
        gbMain.Text = label

        ' Clearing before AddRange keeps the lists from holding duplicates if Reset runs again.
        cboClassicProcessing.Items.Clear()
        cboOrbitTrapProcessing.Items.Clear()
        cboOrbitExpression.Items.Clear()
        cboMagnitudeReferencePoint.Items.Clear()
        cboAngleReferencePoint.Items.Clear()

        cboClassicProcessing.Items.AddRange(Fractal.ProcessingModeDescriptors)
        cboOrbitTrapProcessing.Items.AddRange(Fractal.ProcessingModeDescriptors)
        cboOrbitExpression.Items.AddRange(Fractal.MagnitudeValueExpressionMapDescriptors)
        cboMagnitudeReferencePoint.Items.AddRange(Fractal.MagnitudeReferencePointMapDescriptors)
        cboAngleReferencePoint.Items.AddRange(Fractal.AngleReferencePointMapDescriptors)

        ' Each enum value is used directly as a list index, so the descriptor arrays must be
        ' ordered like their enums; an enum value past the end of its list makes SelectedIndex
        ' throw.
        cboClassicProcessing.SelectedIndex = m_Fractal.ClassicProcessing
        cboOrbitTrapProcessing.SelectedIndex = m_Fractal.OrbitTrapProcessing
        cboOrbitExpression.SelectedIndex = m_Fractal.MagnitudeValueExpression
        cboMagnitudeReferencePoint.SelectedIndex = m_Fractal.MagnitudeReferencePoint
        cboAngleReferencePoint.SelectedIndex = m_Fractal.AngleReferencePoint

        txtMaxValue.DefaultValue = 256
        txtMaxValue.Value = m_Fractal.MagnitudeBailout
        txtEpsilon.DefaultValue = 0.00001
        txtEpsilon.Value = m_Fractal.MagnitudeEpsilon
        txtMinDwell.Value = m_Fractal.ClassicMinDwell
        txtMaxDwell.Value = m_Fractal.ClassicMaxDwell
        txtOrbitTrapMinDwell.Value = m_Fractal.OrbitTrapMinDwell
        txtOrbitTrapMaxDwell.Value = m_Fractal.OrbitTrapMaxDwell
        txtOrbitTrapModDwell.Value = m_Fractal.OrbitTrapModDwell

        chkCosSmoothing.Checked = m_Fractal.ApplyCosSmoothingToMagnitude
        chkSmoothOrbitAngle.Checked = m_Fractal.SmoothOrbitAngle

        chkRootDetectionActive.Checked = m_Fractal.RootDetectionActive
        txtRootDetectionEpsilon.Value = m_Fractal.RootDetectionEpsilon
        txtRootDetectionThreshold.Value = m_Fractal.RootDetectionThreshold
        txtRootDetectionMaxRoots.Value = m_Fractal.RootDetectionMaxRoots

        chkCycleDetectionActive.Checked = m_Fractal.CycleDetectionActive
        txtCycleFactor.Value = m_Fractal.CycleFactor
        txtCycleMax.Value = m_Fractal.CycleMax

        ' This runs while still frozen, so checking a radio option here does not push processing
        ' indices back into the combos and overwrite the fractal's own modes.
        UpdateTypeSelectors()

        ' After unfreezing, UpdateEnabled writes the loaded values straight back through
        ' UpdateData and sets the initial enabled states.
        m_Frozen = False
        UpdateEnabled()
    End Sub
    'Set the data from the editor controls in the fractal, many values mapped from rounded numbers to integers
    Private Sub UpdateData()
        ' Each combo index is cast straight to its enum, the reverse of the mapping in Reset.
        m_Fractal.ClassicProcessing = CType(cboClassicProcessing.SelectedIndex, Fractal.ProcessingMode)
        m_Fractal.OrbitTrapProcessing = CType(cboOrbitTrapProcessing.SelectedIndex, Fractal.ProcessingMode)
        m_Fractal.MagnitudeValueExpression = CType(cboOrbitExpression.SelectedIndex, Fractal.MagnitudeValueExpressionMap)
        m_Fractal.MagnitudeReferencePoint = CType(cboMagnitudeReferencePoint.SelectedIndex, Fractal.MagnitudeReferencePointMap)
        m_Fractal.AngleReferencePoint = CType(cboAngleReferencePoint.SelectedIndex, Fractal.AngleReferencePointMap)

        m_Fractal.MagnitudeBailout = txtMaxValue.Value
        m_Fractal.MagnitudeEpsilon = txtEpsilon.Value
        ' If the field holds a fraction, CShort rounds to the nearest whole number with halves
        ' going to the even neighbour (2.5 becomes 2, 3.5 becomes 4), and it throws if the result
        ' is outside the Short range.
        m_Fractal.ClassicMinDwell = CShort(txtMinDwell.Value)
        m_Fractal.ClassicMaxDwell = CShort(txtMaxDwell.Value)
        m_Fractal.OrbitTrapMinDwell = CShort(txtOrbitTrapMinDwell.Value)
        m_Fractal.OrbitTrapMaxDwell = CShort(txtOrbitTrapMaxDwell.Value)
        m_Fractal.OrbitTrapModDwell = CShort(txtOrbitTrapModDwell.Value)

        m_Fractal.ApplyCosSmoothingToMagnitude = chkCosSmoothing.Checked
        m_Fractal.SmoothOrbitAngle = chkSmoothOrbitAngle.Checked

        m_Fractal.RootDetectionActive = chkRootDetectionActive.Checked
        m_Fractal.RootDetectionEpsilon = txtRootDetectionEpsilon.Value
        m_Fractal.RootDetectionThreshold = txtRootDetectionThreshold.Value
        m_Fractal.RootDetectionMaxRoots = CInt(txtRootDetectionMaxRoots.Value)

        m_Fractal.CycleDetectionActive = chkCycleDetectionActive.Checked
        m_Fractal.CycleFactor = txtCycleFactor.Value
        m_Fractal.CycleMax = CShort(txtCycleMax.Value)

    End Sub
    Private Sub UpdateChildren()
        ' Requests are suppressed while frozen, so loading and bulk combo changes do not send
        ' several refreshes.
        If Not m_Frozen Then
            m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.UpdateContainer)
        End If
    End Sub
    'Set the enabled status of all labels and sub-editors based on the value of the controls in this editor.
    'Note that these update any associated values set for these controls so that the enabled state is transfered to the underlying data
    Private Sub UpdateEnabled()
        If Not m_Frozen Then
            ' The fractal is updated first so the enabled states below follow the current control
            ' values rather than stale data.
            UpdateData()

            lblRootDetectionEpsilon.Enabled = m_Fractal.RootDetectionActive
            lblRootDetectionEpsilonDetails.Enabled = m_Fractal.RootDetectionActive
            txtRootDetectionEpsilon.Enabled = m_Fractal.RootDetectionActive
            lblRootDetectionThreshold.Enabled = m_Fractal.RootDetectionActive
            lblRootDetectionThresholdDetails.Enabled = m_Fractal.RootDetectionActive
            txtRootDetectionThreshold.Enabled = m_Fractal.RootDetectionActive
            lblRootDetectionMaxRoots.Enabled = m_Fractal.RootDetectionActive
            lblRootDetectionMaxRootsDetails.Enabled = m_Fractal.RootDetectionActive
            txtRootDetectionMaxRoots.Enabled = m_Fractal.RootDetectionActive

            lblCycleFactor.Enabled = m_Fractal.CycleDetectionActive
            lblCycleFactorDetails.Enabled = m_Fractal.CycleDetectionActive
            txtCycleFactor.Enabled = m_Fractal.CycleDetectionActive
            lblCycleMax.Enabled = m_Fractal.CycleDetectionActive
            lblCycleMaxDetails.Enabled = m_Fractal.CycleDetectionActive
            txtCycleMax.Enabled = m_Fractal.CycleDetectionActive

            ' Both single-view options disable the processing combos, because
            ' UpdateProcessingSelectors sets them; only the combined option lets the user choose
            ' modes by hand.
            If optClassic.Checked Then
                lblClassicProcessing.Enabled = False
                cboClassicProcessing.Enabled = False
                lblOrbitTrapProcessing.Enabled = False
                cboOrbitTrapProcessing.Enabled = False
            ElseIf optOrbitTrap.Checked Then
                lblClassicProcessing.Enabled = False
                cboClassicProcessing.Enabled = False
                lblOrbitTrapProcessing.Enabled = False
                cboOrbitTrapProcessing.Enabled = False
            Else
                lblClassicProcessing.Enabled = True
                cboClassicProcessing.Enabled = True
                lblOrbitTrapProcessing.Enabled = True
                cboOrbitTrapProcessing.Enabled = True
            End If

            ' This uses the value just written by UpdateData, so picking None in the orbit-trap
            ' combo disables the orbit generation group at once.
            gbOrbitTrapOrbitGeneration.Enabled = m_Fractal.OrbitTrapProcessing <> Fractal.ProcessingMode.None
        End If
    End Sub
    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As EventArgs) Handles chkCycleDetectionActive.CheckedChanged, chkRootDetectionActive.CheckedChanged
        ' The two detection check boxes only change enabled states and data and do not ask the
        ' container to update.
        UpdateEnabled()
    End Sub
    'Update the child properties editors after first updating the enabled status of all shown controls
    Private Sub UpdateChildren(ByVal sender As Object, ByVal e As EventArgs) Handles cboClassicProcessing.SelectedIndexChanged, cboOrbitExpression.SelectedIndexChanged, cboOrbitTrapProcessing.SelectedIndexChanged
        ' The order matters: UpdateEnabled writes the new selection into the fractal before the
        ' container is asked to refresh from it.
        UpdateEnabled()
        UpdateChildren()
    End Sub
    Private Sub UpdateTypeSelectors()
        ' Each single view needs its own mode set to ActivateControllers and the other set to
        ' None; for example, ActivateControllers with ActivateControllers, or any other pair,
        ' falls through to the combined option.
        If m_Fractal.ClassicProcessing = Fractal.ProcessingMode.ActivateControllers AndAlso m_Fractal.OrbitTrapProcessing = Fractal.ProcessingMode.None Then
            optClassic.Checked = True
        ElseIf m_Fractal.OrbitTrapProcessing = Fractal.ProcessingMode.ActivateControllers AndAlso m_Fractal.ClassicProcessing = Fractal.ProcessingMode.None Then
            optOrbitTrap.Checked = True
        Else
            optClassicAndOrbitTrap.Checked = True
        End If
    End Sub
    Private Sub UpdateProcessingSelectors()
        If optClassic.Checked Then
            ' These indices are cast straight to ProcessingMode by UpdateData, so they become the
            ' enum values with those numbers.
            cboClassicProcessing.SelectedIndex = 2
            cboOrbitTrapProcessing.SelectedIndex = 0
        ElseIf optOrbitTrap.Checked Then
            cboClassicProcessing.SelectedIndex = 0
            cboOrbitTrapProcessing.SelectedIndex = 2
        Else
            cboClassicProcessing.SelectedIndex = 2
            cboOrbitTrapProcessing.SelectedIndex = 2
        End If
    End Sub
    'Update processing mode selectors to match view selectors
    Private Sub UpdateProcessingSelectors(ByVal sender As Object, ByVal e As EventArgs) Handles optClassic.CheckedChanged, optOrbitTrap.CheckedChanged, optClassicAndOrbitTrap.CheckedChanged
        If Not m_Frozen Then
            ' Freezing while the combos change keeps their SelectedIndexChanged handlers from each
            ' writing data and notifying the container; one UpdateEnabled and one UpdateChildren
            ' then run afterwards.
            m_Frozen = True
            UpdateProcessingSelectors()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

#Region "IPropertiesEditor"
    Private Function IPropertiesEditor_Control() As System.Windows.Forms.Control Implements Utilities.IPropertiesEditor.Control
        Return Me
    End Function

    Private Function IPropertiesEditor_ControlSize() As System.Drawing.Size Implements Utilities.IPropertiesEditor.ControlSize
        ' This returns the size captured in Reset rather than the current Size.
        Return m_ControlSize
    End Function
    Private Sub IPropertiesEditor_UpdateData() Implements Utilities.IPropertiesEditor.UpdateData
        ' Unlike UpdateEnabled, this writes the data even while frozen, so the container can force
        ' the current control values into the fractal.
        UpdateData()
    End Sub
    Private Sub IPropertiesEditor_HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements Utilities.IPropertiesEditor.HandleCommand

    End Sub
#End Region
End Class
End Namespace
