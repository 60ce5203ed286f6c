' A Windows Forms user control that edits the settings of an OrbitalController through checkboxes,
' combo boxes, numeric boxes and child editors for gradients, textures and two transfer
' processors. Reset loads a controller into the inputs, UpdateData writes the inputs back into a
' controller, and UpdateController reloads the inputs from another controller instance. The
' m_Frozen flag is the shared guard: while it is true, the change handlers raise no events and
' UpdateEnabled does nothing, so loading values does not echo back as edits. Reset must run before
' CodeView or ControlSize, because it captures the layout sizes they use.
Imports MiveNex.Geometry
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class OrbitalControllerControl
    Inherits System.Windows.Forms.UserControl
    Implements IObjectControl


#Region "Class variables"

    ''' <summary>
    ''' Controller loaded by Reset. The parameterless UpdateData, UpdateEnabled, the Title setter
    ''' and the attractor opacity dialog all read or write this instance directly.
    ''' </summary>
    Private m_Controller As OrbitalController
    ''' <summary>
    ''' Starts true, so every handler is inert until the first Reset finishes.
    ''' </summary>
    Private m_Frozen As Boolean = True  'until set to false, controls are not checked for changes
    Private m_Id As Guid
    Private m_Title As String
    ''' <summary>
    ''' Captured in Reset from the current layout. CodeView uses these three values to restore the
    ''' full view, and ControlSize reports m_ControlSize.
    ''' </summary>
    Private m_ControlSize As Size
    Private m_CodeSize As Size
    Private m_CodeLocation As Point

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
#End Region

#Region "Public properties"

    ''' <summary>
    ''' Clears the Font property before disposing the old font, so the control does not keep a
    ''' reference to a disposed object. Any exception is swallowed.
    ''' </summary>
    Private Sub DisposeFonts()
        Try
            Dim myfont As Font = Me.Font
            Me.Font = Nothing
            myfont.Dispose()
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Reset"

    ''' <summary>
    ''' Freezes the handlers, binds the controller and copies every setting into the inputs. This is
    ''' the required first call before the control is used.
    ''' </summary>
    Public Sub Reset(ByVal c As OrbitalController)

        m_Frozen = True
        m_Controller = c
        m_Id = m_Controller.Id
        m_Title = m_Controller.Title
        m_ControlSize = Me.Size
        m_CodeSize = Me.gbInstructions.Size
        m_CodeLocation = Me.gbInstructions.Location

        ' The descriptor lists are refilled before any SelectedIndex is set. Each enum value is
        ' used directly as an index, so each descriptor array must be in the same order as its
        ' enum.
        Me.cboOpacityMapping.Items.Clear()
        Me.cboColorSpace.Items.Clear()
        Me.cboDepthLightnessBlend.Items.Clear()
        Me.cboOpacityMapping.Items.AddRange(OrbitalController.OpacityMapDescriptors())
        Me.cboColorSpace.Items.AddRange(OrbitalController.ColorSpaceMapDescriptors())
        Me.cboDepthLightnessBlend.Items.AddRange(OrbitalController.DepthLightnessBlendTypeDescriptors())

        ' The child editors are handed the controller's own arrays and processors, not clones;
        ' UpdateController, by contrast, passes clones.
        Me.gradientList.Reset(m_Controller.GradientArray)
        Me.textureList.Reset(m_Controller.TextureArray)

        Me.chkTransformationArrayActive.Checked = m_Controller.Instructions.TransformationArrayActive
        Me.chkForceExecution.Checked = m_Controller.Instructions.ForceExecution
        Me.txtInstructions.Text = m_Controller.Instructions.Instructions
        Me.chkApplyOpacity.Checked = m_Controller.ApplyOpacity
        Me.chkBlendColors.Checked = m_Controller.BlendColors
        Me.cboOpacityMapping.SelectedIndex = m_Controller.OpacityMapping
        Me.chkInvertOpacity.Checked = m_Controller.InvertOpacity
        Me.txtOpacityFactor.Value = m_Controller.OpacityFactor
        Me.cboColorSpace.SelectedIndex = m_Controller.ColorSpace
        Me.txtHueAdjustment.Value = CSng(m_Controller.HueAdjustment)
        Me.txtSaturationAdjustment.Value = CSng(m_Controller.SaturationAdjustment)
        Me.txtLightnessAdjustment.Value = CSng(m_Controller.LightnessAdjustment)
        Me.txtContrastAdjustment.Value = m_Controller.ContrastAdjustment
        Me.txtContrastAdjustmentCenter.Value = m_Controller.ContrastAdjustmentCenter
        Me.txtBrightness.Value = m_Controller.BrightnessCorrection
        Me.txtContrast.Value = m_Controller.ContrastCorrection
        Me.txtContrastCenter.Value = m_Controller.ContrastCenter
        Me.chkContrastLuminance.Checked = m_Controller.ContrastLuminance
        Me.txtGamma.Value = m_Controller.GammaCorrection
        Me.chkAdjustDepth.Checked = m_Controller.AdjustDepth
        Me.chkScaleDepth.Checked = m_Controller.ScaleDepth
        Me.txtMinDepth.Value = m_Controller.MinDepth
        Me.txtMaxDepth.Value = m_Controller.MaxDepth
        Me.depthProcessor.Reset(m_Controller.DepthTransferProcessor)
        Me.chkAdjustLightness.Checked = m_Controller.AdjustLightness
        Me.chkScaleLightness.Checked = m_Controller.ScaleLightness
        Me.txtMinLightness.Value = m_Controller.MinLightness
        Me.txtMaxLightness.Value = m_Controller.MaxLightness
        Me.lightnessProcessor.Reset(m_Controller.LightnessTransferProcessor)
        Me.cboDepthLightnessBlend.SelectedIndex = m_Controller.DepthLightnessBlend

        ' Unfreezing must come first, because UpdateEnabled exits while frozen. False skips
        ' writing back, since the inputs were just loaded from m_Controller and already match it.
        m_Frozen = False
        UpdateEnabled(False)

    End Sub
#End Region

#Region "Code view"

    ''' <summary>
    ''' Switches between the full editor and an instructions-only strip. Example: with m_ControlSize
    ''' at 400x600, enabling gives a 400x48 control with gbInstructions at (0,0) filling it.
    ''' </summary>
    Public Sub CodeView(ByVal enabled As Boolean)

        Me.gbMain.Visible = Not enabled
        Me.gbOpacityMapping.Visible = Not enabled
        Me.gbDepthAdjustment.Visible = Not enabled
        Me.gbLightnessAdjustment.Visible = Not enabled
        Me.gbColorSpaceAdjustment.Visible = Not enabled
        Me.gbColorAdjustment.Visible = Not enabled
        Me.gradientList.Visible = Not enabled
        Me.textureList.Visible = Not enabled
        ' Anchoring to Left and Top only keeps the instruction box from being stretched or moved
        ' while the control itself is resized below.
        Me.gbInstructions.Anchor = AnchorStyles.Left Or AnchorStyles.Top

        If enabled Then
            Dim sz As Size = m_ControlSize
            sz.Height = 48
            Me.Size = sz
            Me.gbInstructions.Location = New Point(0, 0)
            Me.gbInstructions.Size = sz
        Else
            Me.Size = m_ControlSize
            Me.gbInstructions.Location = Me.m_CodeLocation
            Me.gbInstructions.Size = m_CodeSize
        End If
        ' Full anchoring is restored so the instruction box follows later resizes in either view.
        Me.gbInstructions.Anchor = AnchorStyles.Bottom Or AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right


    End Sub
#End Region

#Region "UpdateData"

    ''' <summary>
    ''' Only the stored id and title change; they reach a controller on the next UpdateData, apart
    ''' from the Title setter, which also writes them at once.
    ''' </summary>
    Public Sub UpdateIdentification(ByVal id As Guid, ByVal title As String)
        m_Id = id
        m_Title = title
    End Sub

    Public Sub UpdateData()
        UpdateData(m_Controller)
    End Sub

    ''' <summary>
    ''' Writes every input into obj. The id and title come from the stored fields, and combo indexes
    ''' are cast back to their enums.
    ''' </summary>
    Public Sub UpdateData(ByVal obj As OrbitalController)

        obj.Id = m_Id
        obj.Title = m_Title
        obj.Instructions.ResetTransformationArrayActive(Me.chkTransformationArrayActive.Checked)
        obj.Instructions.ForceExecution = Me.chkForceExecution.Checked
        obj.Instructions.Reset(Me.txtInstructions.Text)

        Me.gradientList.UpdateData(obj.GradientArray)
        Me.textureList.UpdateData(obj.TextureArray)

        obj.ApplyOpacity = Me.chkApplyOpacity.Checked
        obj.BlendColors = Me.chkBlendColors.Checked

        obj.OpacityMapping = CType(Me.cboOpacityMapping.SelectedIndex, OrbitalController.OpacityMap)
        obj.InvertOpacity = Me.chkInvertOpacity.Checked
        obj.OpacityFactor = Me.txtOpacityFactor.Value
        ' The attractor opacity adjustment has no input on this control. It is edited through the
        ' dialog on m_Controller and copied from there.
        obj.CopyAttractorOpacityAdjustment(m_Controller)
        obj.ColorSpace = CType(Me.cboColorSpace.SelectedIndex, OrbitalController.ColorSpaceMap)
        ' The boxes hold Single values, and CInt rounds them to the nearest integer; 12.5 becomes
        ' 12 under banker's rounding.
        obj.HueAdjustment = CInt(Me.txtHueAdjustment.Value)
        obj.SaturationAdjustment = CInt(Me.txtSaturationAdjustment.Value)
        obj.LightnessAdjustment = CInt(Me.txtLightnessAdjustment.Value)
        obj.ContrastAdjustment = Me.txtContrastAdjustment.Value
        obj.ContrastAdjustmentCenter = Me.txtContrastAdjustmentCenter.Value
        obj.BrightnessCorrection = Me.txtBrightness.Value
        obj.ContrastCorrection = Me.txtContrast.Value
        obj.ContrastCenter = Me.txtContrastCenter.Value
        obj.ContrastLuminance = Me.chkContrastLuminance.Checked
        obj.GammaCorrection = Me.txtGamma.Value
        obj.AdjustDepth = Me.chkAdjustDepth.Checked
        obj.ScaleDepth = Me.chkScaleDepth.Checked
        obj.MinDepth = Me.txtMinDepth.Value
        obj.MaxDepth = Me.txtMaxDepth.Value
        ' Each child processor editor first pushes its data, then obj gets a copy of
        ' m_Controller's processor. When obj is m_Controller itself, it copies from itself.
        Me.depthProcessor.UpdateData()
        obj.DepthTransferProcessor.Copy(m_Controller.DepthTransferProcessor)
        obj.AdjustLightness = Me.chkAdjustLightness.Checked
        obj.ScaleLightness = Me.chkScaleLightness.Checked
        obj.MinLightness = Me.txtMinLightness.Value
        obj.MaxLightness = Me.txtMaxLightness.Value
        Me.lightnessProcessor.UpdateData()
        obj.LightnessTransferProcessor.Copy(m_Controller.LightnessTransferProcessor)
        obj.DepthLightnessBlend = CType(Me.cboDepthLightnessBlend.SelectedIndex, OrbitalController.DepthLightnessBlendType)


    End Sub
    ''' <summary>
    ''' Recomputes which inputs are enabled from m_Controller. With refreshData, it first writes the
    ''' inputs into m_Controller so the decision reflects what is on screen rather than stale
    ''' controller values.
    ''' </summary>
    Private Sub UpdateEnabled(Optional ByVal refreshData As Boolean = True)

        If m_Frozen Then Exit Sub

        If refreshData Then
            Me.UpdateData()
        End If

        ' The blend choice only applies when both depth and lightness adjustment are on.
        Me.lblDepthLightnessBlend.Enabled = m_Controller.AdjustDepth AndAlso m_Controller.AdjustLightness
        Me.cboDepthLightnessBlend.Enabled = m_Controller.AdjustDepth AndAlso m_Controller.AdjustLightness


        Me.lblBlendColors.Enabled = m_Controller.ApplyOpacity
        Me.chkBlendColors.Enabled = m_Controller.ApplyOpacity
        Me.gbOpacityMapping.Enabled = m_Controller.ApplyOpacity
        Me.gbDepthAdjustment.Enabled = m_Controller.AdjustDepth
        Me.gbLightnessAdjustment.Enabled = m_Controller.AdjustLightness

        ' Inverting opacity only applies when a mapping other than None is chosen.
        Dim b As Boolean = Not (m_Controller.OpacityMapping = OrbitalController.OpacityMap.None)
        Me.lblInvertOpacity.Enabled = b
        Me.chkInvertOpacity.Enabled = b


        ' Only the HSL and HSV cases relabel the third adjustment; any other color space leaves
        ' the previous label text.
        Select Case m_Controller.ColorSpace
            Case OrbitalController.ColorSpaceMap.HSL
                Me.lblLightness.Text = "Lightness:"
            Case OrbitalController.ColorSpaceMap.HSV
                Me.lblLightness.Text = "Value:"
        End Select

    End Sub

#End Region

#Region "Update control from controller"

    ''' <summary>
    ''' Reloads the inputs from another controller while keeping m_Controller bound. Calls made
    ''' while frozen are ignored, and freezing here stops the loads from raising Changed.
    ''' </summary>
    Public Sub UpdateController(ByVal controller As OrbitalController)

        If m_Frozen Then Exit Sub
        m_Frozen = True

        m_Id = controller.Id
        m_Title = controller.Title
        ' The arrays are cloned so the lists do not share storage with the source controller.
        Me.gradientList.Copy(controller.GradientArray.Clone())
        Me.textureList.Copy(controller.TextureArray.Clone())

        Me.chkTransformationArrayActive.Checked = controller.Instructions.TransformationArrayActive
        Me.chkForceExecution.Checked = controller.Instructions.ForceExecution
        Me.txtInstructions.Text = controller.Instructions.Instructions
        Me.chkApplyOpacity.Checked = controller.ApplyOpacity
        Me.chkBlendColors.Checked = controller.BlendColors
        Me.cboOpacityMapping.SelectedIndex = controller.OpacityMapping
        Me.chkInvertOpacity.Checked = controller.InvertOpacity
        Me.txtOpacityFactor.Value = controller.OpacityFactor
        ' This copies straight into m_Controller, because the attractor opacity adjustment has no
        ' input to carry it.
        m_Controller.CopyAttractorOpacityAdjustment(controller)
        Me.cboColorSpace.SelectedIndex = controller.ColorSpace
        Me.txtHueAdjustment.Value = CSng(controller.HueAdjustment)
        Me.txtSaturationAdjustment.Value = CSng(controller.SaturationAdjustment)
        Me.txtLightnessAdjustment.Value = CSng(controller.LightnessAdjustment)
        Me.txtContrastAdjustment.Value = controller.ContrastAdjustment
        Me.txtContrastAdjustmentCenter.Value = controller.ContrastAdjustmentCenter
        Me.txtBrightness.Value = controller.BrightnessCorrection
        Me.txtContrast.Value = controller.ContrastCorrection
        Me.txtContrastCenter.Value = controller.ContrastCenter
        Me.chkContrastLuminance.Checked = controller.ContrastLuminance
        Me.txtGamma.Value = controller.GammaCorrection
        Me.chkAdjustDepth.Checked = controller.AdjustDepth
        Me.chkScaleDepth.Checked = controller.ScaleDepth
        Me.txtMinDepth.Value = controller.MinDepth
        Me.txtMaxDepth.Value = controller.MaxDepth
        Me.depthProcessor.Copy(controller.DepthTransferProcessor)
        Me.chkAdjustLightness.Checked = controller.AdjustLightness
        Me.chkScaleLightness.Checked = controller.ScaleLightness
        Me.txtMinLightness.Value = controller.MinLightness
        Me.txtMaxLightness.Value = controller.MaxLightness
        Me.lightnessProcessor.Copy(controller.LightnessTransferProcessor)
        Me.cboDepthLightnessBlend.SelectedIndex = controller.DepthLightnessBlend
        ' Unfreezes, then passes True so the newly loaded values are written into m_Controller
        ' before the enabled states are recomputed.
        m_Frozen = False
        UpdateEnabled(True)

    End Sub

#End Region

#Region "Form events"

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        ' Repaints the instruction box after every resize, including the ones CodeView causes.
        Me.txtInstructions.Refresh()
    End Sub

#End Region

#Region "Advanced form control"

    Private Sub cmdAdjustAttractorOpacity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdjustAttractorOpacity.Click
        ' The dialog works on m_Controller itself. Using disposes the dialog once it is closed.
        Using o As New AdjustAttractorOpacity(m_Controller)
            o.ShowDialog(Me)
        End Using
    End Sub
#End Region

#Region "Changed event"

    Public Event Changed()
    ''' <summary>
    ''' Every public change notification passes through here, so it is suppressed while the control
    ''' is frozen.
    ''' </summary>
    Private Sub HandleChange()
        If m_Frozen Then Exit Sub
        RaiseEvent Changed()
    End Sub

    Private Sub HandleChangedLists() Handles _
        gradientList.Changed, textureList.Changed
        Me.HandleChange()
    End Sub
    Private Sub HandleChangedProcessor() Handles lightnessProcessor.Changed, depthProcessor.Changed
        Me.HandleChange()
    End Sub

    ''' <summary>
    ''' Inputs that do not affect which other inputs are enabled only raise Changed. Unlike the
    ''' UpdateEnabled path, they write nothing into m_Controller.
    ''' </summary>
    Private Sub HandleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        chkBlendColors.CheckedChanged, _
        chkInvertOpacity.CheckedChanged, chkScaleLightness.CheckedChanged, _
        txtOpacityFactor.TextChanged, _
        txtHueAdjustment.TextChanged, txtSaturationAdjustment.TextChanged, txtLightnessAdjustment.TextChanged, _
        txtContrastAdjustment.TextChanged, txtContrastAdjustmentCenter.TextChanged, _
        txtBrightness.TextChanged, txtContrast.TextChanged, txtGamma.TextChanged, txtContrastCenter.TextChanged, _
        chkContrastLuminance.CheckedChanged, _
        txtMinLightness.TextChanged, txtMaxLightness.TextChanged, _
        txtMinDepth.TextChanged, txtMaxDepth.TextChanged, chkScaleDepth.CheckedChanged, _
        cboDepthLightnessBlend.SelectedIndexChanged, chkForceExecution.CheckedChanged, _
        txtInstructions.TextChanged

        Me.HandleChange()

    End Sub

    ''' <summary>
    ''' These inputs affect enabled states, so m_Controller is refreshed from the form and the
    ''' enabled states recomputed before Changed is raised.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        chkApplyOpacity.CheckedChanged, chkAdjustLightness.CheckedChanged, cboColorSpace.SelectedIndexChanged, _
        chkAdjustDepth.CheckedChanged, cboOpacityMapping.SelectedIndexChanged
        Me.UpdateEnabled()
        Me.HandleChange()
    End Sub


#End Region

#Region "ChildrenChanged Event"
    ''' <summary>
    ''' Raised only when the transformation-array checkbox changes, and always just before Changed.
    ''' </summary>
    Public Event ChildrenChanged()

    Private Sub HandleChildrenChange()
        If m_Frozen Then Exit Sub
        RaiseEvent ChildrenChanged()
    End Sub

    Private Sub HandleChildrenChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        chkTransformationArrayActive.CheckedChanged
        Me.HandleChildrenChange()
        Me.HandleChange()
    End Sub

#End Region

#Region "IObjectControl"

    Private Function Control() As System.Windows.Forms.Control Implements IObjectControl.Control
        Control = Me
    End Function

    Private Function ControlSize() As System.Drawing.Size Implements IObjectControl.ControlSize
        ControlSize = m_ControlSize
    End Function

    ''' <summary>
    ''' Loads through Reset, then for read-only use disables the groups and lists and locks the
    ''' instruction text. The non-read-only path makes no enabled-state changes of its own.
    ''' </summary>
    Private Sub Reset(ByVal obj As Object, ByVal isReadOnly As Boolean) Implements IObjectControl.Reset
        Me.Reset(CType(obj, OrbitalController))
        If Not isReadOnly Then Exit Sub
        Me.gradientList.Enabled = False
        Me.textureList.Enabled = False
        Me.gbMain.Enabled = False
        Me.gbOpacityMapping.Enabled = False
        Me.gbDepthAdjustment.Enabled = False
        Me.gbLightnessAdjustment.Enabled = False
        Me.gbColorSpaceAdjustment.Enabled = False
        Me.gbColorAdjustment.Enabled = False
        Me.txtInstructions.ReadOnly = True


    End Sub

    Private Sub ObjectControl_UpdateData() Implements IObjectControl.UpdateData
        Me.UpdateData()
    End Sub

    Private Function ObjectId() As System.Guid Implements IObjectControl.ObjectId
        ObjectId = m_Id
    End Function

    Private Function Instructions() As RichTextBoxEx Implements IObjectControl.Instructions
        Instructions = Me.txtInstructions
    End Function

    ''' <summary>
    ''' Setting the title updates the stored field and also writes it straight into m_Controller.
    ''' </summary>
    Private Property Title() As String Implements IObjectControl.Title
        Get
            Title = m_Title
        End Get
        Set(ByVal Value As String)
            m_Title = Value
            m_Controller.Title = m_Title
        End Set
    End Property

    ''' <summary>
    ''' Returns the Function default False unless obj is the same instance as m_Controller.
    ''' Otherwise it writes the current inputs into a fresh controller and compares through Equals
    ''' with False as the second argument. The attractor adjustment and processors in that fresh
    ''' controller are copied from m_Controller itself.
    ''' </summary>
    Private Function ObjectMatch(ByVal obj As Object) As Boolean Implements IObjectControl.ObjectMatch
        Dim c2 As OrbitalController
        Dim c As OrbitalController = CType(obj, OrbitalController)
        If Not c Is m_Controller Then Exit Function
        c2 = New OrbitalController()
        Me.UpdateData(c2)
        Return c.Equals(c2, False)

    End Function

    Private Sub ObjectControl_CodeView(ByVal enabled As Boolean) Implements IObjectControl.CodeView
        CodeView(enabled)
    End Sub

#End Region

End Class
End Namespace
