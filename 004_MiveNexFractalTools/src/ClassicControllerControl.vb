' Connects one ClassicController to a panel of WinForms editors. Reset copies every controller
' setting into the controls while frozen, records the layout that CodeView later restores, and
' then sets which groups are enabled. Edits made by the user go through handlers that raise
' Changed, and also ChildrenChanged for the transformation-array checkbox. The controller itself
' is written only when UpdateData runs, either directly or through UpdateEnabled. The shared
' m_Frozen flag silences all handlers during bulk loads. Reset must run before any other member,
' because most of them read m_Controller or the recorded sizes.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class ClassicControllerControl
    Inherits UserControl
    Implements IObjectControl

    ''' <summary>
    ''' Controller given to the last Reset. The parameterless UpdateData writes into it, and
    ''' UpdateEnabled reads its flags rather than the checkboxes.
    ''' </summary>
    Private m_Controller As ClassicController
    ''' <summary>
    ''' Starts True, so control events raised by InitializeComponent and by the setters in Reset or
    ''' UpdateController return at once. While it is True, HandleChange, HandleChildrenChange,
    ''' UpdateEnabled and UpdateController do nothing.
    ''' </summary>
    Private m_Frozen As Boolean = True

    ''' <summary>
    ''' Id and title are held apart from the controller, and UpdateData stamps them onto whatever
    ''' controller it fills, including a fresh one in IObjectMatch.
    ''' </summary>
    Private m_Id As System.Guid
    Private m_Title As String

    ''' <summary>
    ''' Full-layout sizes recorded by Reset. CodeView shrinks the control and later restores it from
    ''' these, and ControlSize reports m_ControlSize.
    ''' </summary>
    Private m_ControlSize As Size
    Private m_CodeSize As Size
    Private m_CodeLocation As Point

    Public Sub New()

        MyBase.New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Takes the current font off the control before disposing it. Any exception is swallowed.
    ''' </summary>
    Private Sub DisposeFonts()

        Try
            With Me
                Dim f As Font = .Font
                .Font = Nothing
                f.Dispose()
            End With
        Catch ex As Exception
        End Try

    End Sub

    Public Event ChildrenChanged()
    Public Event Changed()

    Public Sub Reset(ByVal c As ClassicController)

        ' Freezing first keeps every setter below from raising Changed or writing half-loaded
        ' values back into the controller.
        m_Frozen = True
        m_Controller = c

        m_Id = m_Controller.Id
        m_Title = m_Controller.Title

        ' Recorded from the current layout. If Reset runs while CodeView(True) is in effect, the
        ' collapsed sizes are stored and become the ones later restored.
        m_ControlSize = Me.Size
        m_CodeSize = gbInstructions.Size
        m_CodeLocation = gbInstructions.Location

        ' Cleared first so that repeated Resets do not duplicate the descriptor entries.
        cboMap3DType.Items.Clear()
        cboColorSpace.Items.Clear()
        cboDepthMapping.Items.Clear()

        cboMap3DType.Items.AddRange(ClassicController.Map3DTypeDescriptors())
        cboColorSpace.Items.AddRange(ClassicController.ColorSpaceMapDescriptors())
        cboDepthMapping.Items.AddRange(ClassicController.DepthMapDescriptors())

        gradientList.Reset(m_Controller.GradientArray)
        textureList.Reset(m_Controller.TextureArray)

        txtOpacityFactor.Value = m_Controller.OpacityFactor
        chkClearMSetPoints.Checked = m_Controller.ClearMSetPoints

        chkTransformationArrayActive.Checked = m_Controller.Instructions.TransformationArrayActive
        chkForceExecution.Checked = m_Controller.Instructions.ForceExecution
        txtInstructions.Text = m_Controller.Instructions.Instructions

        ' Combo indexes are the controller's enum values, so each descriptor array has to be in
        ' enum order. The same holds for the two other combos.
        cboColorSpace.SelectedIndex = m_Controller.ColorSpace
        txtHueAdjustment.Value = m_Controller.HueAdjustment
        txtSaturationAdjustment.Value = m_Controller.SaturationAdjustment
        txtLightnessAdjustment.Value = m_Controller.LightnessAdjustment
        txtContrastAdjustment.Value = m_Controller.ContrastAdjustment
        txtContrastAdjustmentCenter.Value = m_Controller.ContrastAdjustmentCenter
        txtBrightness.Value = m_Controller.BrightnessCorrection
        txtContrast.Value = m_Controller.ContrastCorrection
        txtContrastCenter.Value = m_Controller.ContrastCenter
        chkContrastLuminance.Checked = m_Controller.ContrastLuminance
        txtGamma.Value = m_Controller.GammaCorrection

        chkApplyDepth.Checked = m_Controller.ApplyDepth
        cboDepthMapping.SelectedIndex = m_Controller.DepthMapping
        txtDepthPower.Value = m_Controller.DepthPower
        txtDepthFactor.Value = m_Controller.DepthFactor
        chkHighlightDepth.Checked = m_Controller.HighlightDepth
        chkInvertDepth.Checked = m_Controller.InvertDepth

        chkApply3D.Checked = m_Controller.Apply3D
        cboMap3DType.SelectedIndex = m_Controller.Map3D
        txtLightIntensity.Value = m_Controller.LightIntensity
        txtAmbientLight.Value = m_Controller.AmbientLight
        txtSpecularK.Value = m_Controller.SpecularK
        txtSpecularN.Value = m_Controller.SpecularN
        txtPower.Value = m_Controller.Power
        txtFactor.Value = m_Controller.Factor
        txtOffset.Value = m_Controller.Offset
        chkBounceValue.Checked = m_Controller.BounceValue
        txtBounceCenter.Value = m_Controller.BounceCenter
        chkSmoothBounce.Checked = m_Controller.SmoothBounce
        chkInvertValue.Checked = m_Controller.InvertValue
        txtCurvature.Value = m_Controller.Curvature
        chkApplyDepth3D.Checked = m_Controller.ApplyDepth3D
        txtDepthPower3D.Value = m_Controller.DepthPower3D
        txtDepthFactor3D.Value = m_Controller.DepthFactor3D

        ' Passes False because the controls were just filled from m_Controller, so writing them
        ' back would change nothing. Enabling reads m_Controller directly.
        m_Frozen = False
        UpdateEnabled(False)

    End Sub

    ''' <summary>
    ''' Hides every group except the instructions box, and either stretches that box over a
    ''' 48-pixel-high control or puts back the recorded layout.
    ''' </summary>
    Public Sub CodeView(ByVal enabled As Boolean)

        gbMain.Visible = Not enabled
        gbColorSpaceAdjustment.Visible = Not enabled
        gbColorAdjustment.Visible = Not enabled
        gbDepthMapping.Visible = Not enabled
        gb3DMapping.Visible = Not enabled
        gradientList.Visible = Not enabled
        textureList.Visible = Not enabled

        ' Anchoring to Top|Left only while the control is resized stops the group box from
        ' stretching with the parent. Full anchoring is restored afterwards.
        gbInstructions.Anchor = AnchorStyles.Top Or AnchorStyles.Left

        If enabled Then
            ' Example: with a recorded size of 400x600 the control becomes 400x48, and
            ' gbInstructions sits at 0,0 with that same 400x48 size.
            Dim s As Size = m_ControlSize
            s.Height = 48
            Me.Size = s
            gbInstructions.Location = New Point(0, 0)
            gbInstructions.Size = s
        Else
            Me.Size = m_ControlSize
            gbInstructions.Location = m_CodeLocation
            gbInstructions.Size = m_CodeSize
        End If

        gbInstructions.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

    End Sub

    ''' <summary>
    ''' The new identity reaches a controller only at the next UpdateData.
    ''' </summary>
    Public Sub UpdateIdentification(ByVal id As System.Guid, ByVal title As String)
        m_Id = id
        m_Title = title
    End Sub

    Public Sub UpdateData()
        UpdateData(m_Controller)
    End Sub

    ''' <summary>
    ''' Writes the control state into any controller, not only the bound one. IObjectMatch relies on
    ''' this to compare against a scratch instance.
    ''' </summary>
    Public Sub UpdateData(ByVal obj As ClassicController)

        obj.Id = m_Id
        obj.Title = m_Title

        obj.OpacityFactor = txtOpacityFactor.Value
        obj.ClearMSetPoints = chkClearMSetPoints.Checked

        obj.Instructions.ResetTransformationArrayActive(chkTransformationArrayActive.Checked)
        obj.Instructions.ForceExecution = chkForceExecution.Checked
        obj.Instructions.Reset(txtInstructions.Text())

        gradientList.UpdateData(obj.GradientArray)
        textureList.UpdateData(obj.TextureArray)

        ' An empty selection gives SelectedIndex -1, which is stored as it stands.
        obj.ColorSpace = cboColorSpace.SelectedIndex
        obj.HueAdjustment = txtHueAdjustment.Value
        obj.SaturationAdjustment = txtSaturationAdjustment.Value
        obj.LightnessAdjustment = txtLightnessAdjustment.Value
        obj.ContrastAdjustment = txtContrastAdjustment.Value
        obj.ContrastAdjustmentCenter = txtContrastAdjustmentCenter.Value
        obj.BrightnessCorrection = txtBrightness.Value
        obj.ContrastCorrection = txtContrast.Value
        obj.ContrastCenter = txtContrastCenter.Value
        obj.ContrastLuminance = chkContrastLuminance.Checked
        obj.GammaCorrection = txtGamma.Value

        obj.ApplyDepth = chkApplyDepth.Checked
        obj.DepthMapping = cboDepthMapping.SelectedIndex
        obj.DepthPower = txtDepthPower.Value
        obj.DepthFactor = txtDepthFactor.Value
        obj.HighlightDepth = chkHighlightDepth.Checked
        obj.InvertDepth = chkInvertDepth.Checked

        obj.Apply3D = chkApply3D.Checked
        obj.Map3D = cboMap3DType.SelectedIndex
        obj.LightIntensity = txtLightIntensity.Value
        obj.AmbientLight = txtAmbientLight.Value
        obj.SpecularK = txtSpecularK.Value
        obj.SpecularN = txtSpecularN.Value
        obj.Power = txtPower.Value
        obj.Factor = txtFactor.Value
        obj.Offset = txtOffset.Value
        obj.BounceValue = chkBounceValue.Checked
        obj.BounceCenter = txtBounceCenter.Value
        obj.SmoothBounce = chkSmoothBounce.Checked
        obj.InvertValue = chkInvertValue.Checked
        obj.Curvature = txtCurvature.Value
        obj.ApplyDepth3D = chkApplyDepth3D.Checked
        obj.DepthPower3D = txtDepthPower3D.Value
        obj.DepthFactor3D = txtDepthFactor3D.Value

    End Sub

    ''' <summary>
    ''' With refreshData, the control values are first written into m_Controller, so a checkbox just
    ''' toggled is reflected in the flags read below.
    ''' </summary>
    Private Sub UpdateEnabled(Optional ByVal refreshData As Boolean = True)

        If m_Frozen Then
            Return
        End If

        If refreshData Then
            UpdateData()
        End If

        gbDepthMapping.Enabled = m_Controller.ApplyDepth
        gb3DMapping.Enabled = m_Controller.Apply3D

        lblBounceCenter.Enabled = m_Controller.BounceValue
        lblBounceCenterDetails.Enabled = m_Controller.BounceValue
        txtBounceCenter.Enabled = m_Controller.BounceValue
        lblSmoothBounce.Enabled = m_Controller.BounceValue
        chkSmoothBounce.Enabled = m_Controller.BounceValue

        lblDepthPower3D.Enabled = m_Controller.ApplyDepth3D
        lblDepthPower3DDetails.Enabled = m_Controller.ApplyDepth3D
        txtDepthPower3D.Enabled = m_Controller.ApplyDepth3D
        lblDepthFactor3D.Enabled = m_Controller.ApplyDepth3D
        lblDepthFactor3DDetails.Enabled = m_Controller.ApplyDepth3D
        txtDepthFactor3D.Enabled = m_Controller.ApplyDepth3D

        ' Only HSV and HSL relabel the lightness field. For any other color space the previous
        ' label text is kept.
        Select Case m_Controller.ColorSpace
            Case ClassicController.ColorSpaceMap.HSV
                lblLightness.Text = "Value:"
            Case ClassicController.ColorSpaceMap.HSL
                lblLightness.Text = "Lightness:"
        End Select

    End Sub

    ''' <summary>
    ''' Loads another controller's settings into the controls but keeps m_Controller bound. The
    ''' UpdateEnabled call at the end then writes the loaded values into m_Controller. It does
    ''' nothing while frozen, including before the first Reset.
    ''' </summary>
    Public Sub UpdateController(ByVal controller As ClassicController)

        If m_Frozen Then
            Return
        End If

        m_Frozen = True

        m_Id = controller.Id
        m_Title = controller.Title

        ' The arrays are cloned, so the lists do not share arrays with the source controller.
        gradientList.Copy(controller.GradientArray.Clone())
        textureList.Copy(controller.TextureArray.Clone())

        txtOpacityFactor.Value = controller.OpacityFactor
        chkClearMSetPoints.Checked = controller.ClearMSetPoints

        chkTransformationArrayActive.Checked = controller.Instructions.TransformationArrayActive
        chkForceExecution.Checked = controller.Instructions.ForceExecution
        txtInstructions.Text = controller.Instructions.Instructions

        cboColorSpace.SelectedIndex = controller.ColorSpace
        txtHueAdjustment.Value = controller.HueAdjustment
        txtSaturationAdjustment.Value = controller.SaturationAdjustment
        txtLightnessAdjustment.Value = controller.LightnessAdjustment
        txtContrastAdjustment.Value = controller.ContrastAdjustment
        txtContrastAdjustmentCenter.Value = controller.ContrastAdjustmentCenter
        txtBrightness.Value = controller.BrightnessCorrection
        txtContrast.Value = controller.ContrastCorrection
        txtContrastCenter.Value = controller.ContrastCenter
        chkContrastLuminance.Checked = controller.ContrastLuminance
        txtGamma.Value = controller.GammaCorrection

        chkApplyDepth.Checked = controller.ApplyDepth
        cboDepthMapping.SelectedIndex = controller.DepthMapping
        txtDepthPower.Value = controller.DepthPower
        txtDepthFactor.Value = controller.DepthFactor
        chkHighlightDepth.Checked = controller.HighlightDepth
        chkInvertDepth.Checked = controller.InvertDepth

        chkApply3D.Checked = controller.Apply3D
        cboMap3DType.SelectedIndex = controller.Map3D
        txtLightIntensity.Value = controller.LightIntensity
        txtAmbientLight.Value = controller.AmbientLight
        txtSpecularK.Value = controller.SpecularK
        txtSpecularN.Value = controller.SpecularN
        txtPower.Value = controller.Power
        txtFactor.Value = controller.Factor
        txtOffset.Value = controller.Offset
        chkBounceValue.Checked = controller.BounceValue
        txtBounceCenter.Value = controller.BounceCenter
        chkSmoothBounce.Checked = controller.SmoothBounce
        chkInvertValue.Checked = controller.InvertValue
        txtCurvature.Value = controller.Curvature
        chkApplyDepth3D.Checked = controller.ApplyDepth3D
        txtDepthPower3D.Value = controller.DepthPower3D
        txtDepthFactor3D.Value = controller.DepthFactor3D

        m_Frozen = False
        UpdateEnabled()

    End Sub

#Region "MiveNex Handlers"

    ''' <summary>
    ''' Redraws the instructions box after each resize.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        txtInstructions.Refresh()
    End Sub

    ''' <summary>
    ''' Single point where Changed is raised, so the frozen check covers every change handler.
    ''' </summary>
    Private Sub HandleChange()
        If m_Frozen Then
            Return
        End If
        RaiseEvent Changed()
    End Sub

    ''' <summary>
    ''' Handles the toggles that decide which groups are enabled. The values are written back and
    ''' the enabled states refreshed before Changed is raised, so listeners see an updated
    ''' controller.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkApply3D.CheckedChanged, _
        chkBounceValue.CheckedChanged, chkApplyDepth.CheckedChanged, chkApplyDepth3D.CheckedChanged, _
        cboColorSpace.SelectedIndexChanged
        UpdateEnabled(True)
        HandleChange()
    End Sub

    Private Sub HandleChangedLists() Handles gradientList.Changed, textureList.Changed
        HandleChange()
    End Sub

    ''' <summary>
    ''' These edits only raise Changed and leave the controller untouched. A listener needs
    ''' UpdateData to see the new values.
    ''' </summary>
    Private Sub HandleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInstructions.TextChanged, _
        txtBrightness.TextChanged, txtContrastCenter.TextChanged, txtGamma.TextChanged, txtContrast.TextChanged, _
        chkClearMSetPoints.CheckedChanged, txtOpacityFactor.TextChanged, _
        chkForceExecution.CheckedChanged, txtDepthFactor.TextChanged, txtDepthPower.TextChanged, _
        txtLightIntensity.TextChanged, txtAmbientLight.TextChanged, txtSpecularK.TextChanged, _
        txtSpecularN.TextChanged, txtCurvature.TextChanged, txtPower.TextChanged, _
        txtFactor.TextChanged, txtOffset.TextChanged, txtBounceCenter.TextChanged, _
        chkSmoothBounce.CheckedChanged, chkInvertValue.CheckedChanged, _
        cboDepthMapping.SelectedIndexChanged, chkInvertDepth.CheckedChanged, _
        cboMap3DType.SelectedIndexChanged, txtDepthFactor3D.TextChanged, _
        txtDepthPower3D.TextChanged, chkHighlightDepth.CheckedChanged, chkContrastLuminance.CheckedChanged, _
        txtContrastAdjustment.TextChanged, txtContrastAdjustmentCenter.TextChanged, _
        txtLightnessAdjustment.TextChanged, txtSaturationAdjustment.TextChanged, txtHueAdjustment.TextChanged
        HandleChange()
    End Sub

    Private Sub HandleChildrenChange()
        If m_Frozen Then
            Return
        End If
        RaiseEvent ChildrenChanged()
    End Sub

    ''' <summary>
    ''' The transformation-array checkbox raises ChildrenChanged and then Changed. It is not in
    ''' UpdateEnabled's list, so its value is not written back at that moment.
    ''' </summary>
    Private Sub HandleChildrenChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTransformationArrayActive.CheckedChanged
        HandleChildrenChange()
        HandleChange()
    End Sub

#End Region

#Region "IObjectControl"

    ''' <summary>
    ''' Returns the full size recorded by Reset, even while code view is active.
    ''' </summary>
    Private Function IControlSize() As System.Drawing.Size Implements IObjectControl.ControlSize
        Return m_ControlSize
    End Function

    Private Function IControl() As System.Windows.Forms.Control Implements IObjectControl.Control
        Return Me
    End Function

    ''' <summary>
    ''' In read-only mode the groups are disabled after Reset has run UpdateEnabled. A later
    ''' UpdateEnabled, such as through UpdateController, sets gbDepthMapping and gb3DMapping from
    ''' the controller flags again.
    ''' </summary>
    Private Sub IReset(ByVal obj As Object, ByVal isReadOnly As Boolean) Implements IObjectControl.Reset
        Reset(CType(obj, ClassicController))
        If isReadOnly Then
            gradientList.Enabled = False
            textureList.Enabled = False
            gbMain.Enabled = False
            gbColorSpaceAdjustment.Enabled = False
            gbColorAdjustment.Enabled = False
            gbDepthMapping.Enabled = False
            gb3DMapping.Enabled = False
            txtInstructions.ReadOnly = True
        End If
    End Sub

    Private Sub IUpdateData() Implements IObjectControl.UpdateData
        UpdateData()
    End Sub

    Private Function IObjectId() As System.Guid Implements IObjectControl.ObjectId
        Return m_Id
    End Function

    Private Function IInstructions() As Utilities.RichTextBoxEx Implements IObjectControl.Instructions
        Return txtInstructions
    End Function

    ''' <summary>
    ''' Setting the title updates both the held title and the bound controller at once.
    ''' </summary>
    Private Property ITitle() As String Implements IObjectControl.Title
        Set(ByVal value As String)
            m_Title = value
            m_Controller.Title = m_Title
        End Set
        Get
            Return m_Title
        End Get
    End Property

    ''' <summary>
    ''' DirectCast throws if obj is not a ClassicController. Any instance other than the bound one
    ''' gives False, even if its values are equal. Otherwise the current control state is copied
    ''' into a new controller and compared using Equals with False as its second argument.
    ''' </summary>
    Private Function IObjectMatch(ByVal obj As Object) As Boolean Implements IObjectControl.ObjectMatch
        Dim controller As ClassicController = DirectCast(obj, ClassicController)
        If controller IsNot m_Controller Then
            Return False
        End If
        Dim cc As New ClassicController()
        UpdateData(cc)
        Return controller.Equals(cc, False)
    End Function

    Private Sub ICodeView(ByVal enabled As Boolean) Implements IObjectControl.CodeView
        CodeView(enabled)
    End Sub

#End Region

End Class
End Namespace
