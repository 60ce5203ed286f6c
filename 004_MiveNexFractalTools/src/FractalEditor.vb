' Provides a property-editing panel for a Fractal. Reset fills the drop-downs and copies the
' fractal's settings into the controls, and UpdateData copies the controls back into the fractal.
' The m_Frozen flag is shared by Reset, UpdateEnabled and UpdateChildren, so change events raised
' while Reset loads the controls neither write half-loaded values back nor notify the container.
' UpdateEnabled pushes the control values into the fractal before enabling or disabling dependent
' controls. A change of fractal type also sends the container a FractalChanged service request,
' and the colors are picked through a modal ColorBrowser.
Imports MiveNex.ImageTools

Namespace MiveNex.FractalTools
Public Class FractalEditor
    Inherits System.Windows.Forms.UserControl
    Implements Utilities.IPropertiesEditor

    Private m_Container As Utilities.IPropertiesEditorContainer
    Private m_Fractal As Fractal
    ''' <summary>
    ''' Holds the size captured in Reset right after InitializeComponent; ControlSize reports this
    ''' value, not the control's current size.
    ''' </summary>
    Private m_ControlSize As Size
    ''' <summary>
    ''' Stays True until Reset has loaded every control. While it is set, UpdateEnabled and
    ''' UpdateChildren do nothing, so the events fired by Reset's own assignments are ignored.
    ''' </summary>
    Private m_Frozen As Boolean = True


    ''' <summary>
    ''' InitializeComponent must run before Reset, because Reset reads and writes the controls it
    ''' creates.
    ''' </summary>
    Public Sub New(ByVal container As Utilities.IPropertiesEditorContainer, ByVal label As String, ByVal f As Fractal)
        MyBase.New()
        InitializeComponent()
        Reset(container, label, f)
    End Sub


    Private Sub Reset(ByVal container As Utilities.IPropertiesEditorContainer, ByVal label As String, ByVal f As Fractal)
        m_Frozen = True
        m_ControlSize = Me.Size
        m_Container = container
        m_Fractal = f
        gbMain.Text = label
        ' Clearing first keeps a repeated Reset from appending a second copy of each descriptor
        ' list.
        cboSolidGuessing.Items.Clear()
        cboOversampling.Items.Clear()
        cboAntiAliasingMethod.Items.Clear()
        cboFilterWeight.Items.Clear()
        cboEmbossGrayscale.Items.Clear()
        cboEmbossDirection.Items.Clear()
        cboEmbossWeight.Items.Clear()
        cboSolidGuessing.Items.AddRange(Fractal.SolidGuessingModeDescriptors)
        cboOversampling.Items.AddRange(Fractal.OverSamplingModeDescriptors)
        cboAntiAliasingMethod.Items.AddRange(AntiAliasingFilter.MethodTypeDescriptors)
        cboFilterWeight.Items.AddRange(ImageGaussianFilter.WeightTypeDescriptors)
        cboEmbossGrayscale.Items.AddRange(ImageRGB.GrayscaleMethodDescriptors)
        cboEmbossDirection.Items.AddRange(ImageEmbossingFilter.DirectionTypeDescriptors)
        cboEmbossWeight.Items.AddRange(ImageEmbossingFilter.WeightTypeDescriptors)
        ' With no Case Else, a type outside these three leaves every option unchecked, and
        ' UpdateData then keeps the fractal's Type unchanged.
        Select Case m_Fractal.Type
            Case Fractal.FractalType.Classic
                optClassic.Checked = True
            Case Fractal.FractalType.Orbital
                optOrbital.Checked = True
            Case Fractal.FractalType.LSystem
                optLSystem.Checked = True
        End Select
        ' Each drop-down index is used as the numeric setting value, so descriptor order must
        ' match value order; for example, SolidGuessing 2 selects the third item.
        cboSolidGuessing.SelectedIndex = m_Fractal.SolidGuessing
        chkAverageGuessedSamples.Checked = m_Fractal.AverageGuessedSamples
        picBackColor.BackColor = m_Fractal.BackColor.Color
        chkBackgroundVisible.Checked = m_Fractal.BackgroundVisible
        ' Only an alpha of exactly 0 counts as transparent.
        chkTransparentBackground.Checked = (m_Fractal.BackColor.Alpha = 0)
        chkFilterImage.Checked = m_Fractal.FilterImage
        cboFilterWeight.SelectedIndex = m_Fractal.FilterWeight
        txtFilterPower.Value = m_Fractal.FilterPower
        cboOversampling.SelectedIndex = m_Fractal.OverSampling
        cboAntiAliasingMethod.SelectedIndex = m_Fractal.AntiAliasingMethod
        chkEmbossImage.Checked = m_Fractal.EmbossImage
        chkEmbossMonochrome.Checked = m_Fractal.EmbossMonochrome
        picEmbossColor.BackColor = m_Fractal.EmbossColor.Color
        cboEmbossGrayscale.SelectedIndex = CInt(m_Fractal.EmbossGrayscale)
        cboEmbossDirection.SelectedIndex = CInt(m_Fractal.EmbossDirection)
        cboEmbossWeight.SelectedIndex = CInt(m_Fractal.EmbossWeight)
        txtEmbossPower.Value = m_Fractal.EmbossPower
        txtBorderWidth.Value = m_Fractal.BorderWidth
        chkStripBorder.Checked = m_Fractal.StripBorder
        picBorderColor.BackColor = m_Fractal.BorderColor.Color
        txtFractalNotes.Text = m_Fractal.FractalNotes
        viewport.Initialize(m_Fractal)
        ' Unfreezing before UpdateEnabled lets it run UpdateData, which brings the fractal in line
        ' with the controls; a background alpha of 128, for example, comes back as 255.
        m_Frozen = False
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Copies every control into the fractal and then into the viewport. It has no frozen check of
    ''' its own, so callers must not run it before Reset has filled the controls.
    ''' </summary>
    Private Sub UpdateData()
        If optClassic.Checked Then
            m_Fractal.Type = Fractal.FractalType.Classic
        ElseIf optOrbital.Checked Then
            m_Fractal.Type = Fractal.FractalType.Orbital
        ElseIf optLSystem.Checked Then
            m_Fractal.Type = Fractal.FractalType.LSystem
        End If
        ' Alpha is stored as either 0 or 255, so any partial transparency is lost on the first
        ' write-back.
        If chkTransparentBackground.Checked Then
            m_Fractal.BackColor.Alpha = 0
        Else
            m_Fractal.BackColor.Alpha = 255
        End If
        m_Fractal.SolidGuessing = cboSolidGuessing.SelectedIndex
        m_Fractal.AverageGuessedSamples = chkAverageGuessedSamples.Checked
        m_Fractal.BackgroundVisible = chkBackgroundVisible.Checked
        m_Fractal.FilterImage = chkFilterImage.Checked
        m_Fractal.FilterWeight = cboFilterWeight.SelectedIndex
        m_Fractal.FilterPower = txtFilterPower.Value
        m_Fractal.OverSampling = cboOversampling.SelectedIndex
        m_Fractal.AntiAliasingMethod = cboAntiAliasingMethod.SelectedIndex
        m_Fractal.EmbossImage = chkEmbossImage.Checked
        m_Fractal.EmbossMonochrome = chkEmbossMonochrome.Checked
        m_Fractal.EmbossGrayscale = cboEmbossGrayscale.SelectedIndex
        m_Fractal.EmbossDirection = cboEmbossDirection.SelectedIndex
        m_Fractal.EmbossWeight = cboEmbossWeight.SelectedIndex
        m_Fractal.EmbossPower = txtEmbossPower.Value
        m_Fractal.BorderWidth = CInt(txtBorderWidth.Value)
        m_Fractal.StripBorder = chkStripBorder.Checked
        m_Fractal.FractalNotes = txtFractalNotes.Text
        ' The viewport is updated after this editor's own fields.
        viewport.UpdateData()
    End Sub

    Private Sub UpdateChildren()
        If Not m_Frozen Then
            m_Container.ServiceRequest(Utilities.IPropertiesEditorContainer.ServiceRequestType.FractalChanged)
        End If
    End Sub


    ''' <summary>
    ''' Refreshes the fractal from the controls first, so the enable rules below test current values
    ''' rather than stale ones.
    ''' </summary>
    Private Sub UpdateEnabled()
        If Not m_Frozen Then
            Dim bSameDim As Integer
            Dim bMonochrome As Boolean
            UpdateData()
            ' True only for a Classic fractal with no oversampling; an Orbital fractal, or any
            ' oversampling mode, disables solid guessing.
            bSameDim = CInt(m_Fractal.Type = Fractal.FractalType.Classic AndAlso m_Fractal.OverSampling = Fractal.OverSamplingMode.None)
            Me.lblSolidGuessing.Enabled = bSameDim
            Me.cboSolidGuessing.Enabled = bSameDim
            ' Averaging guessed samples also needs solid guessing to be switched on.
            Me.chkAverageGuessedSamples.Enabled = (bSameDim AndAlso m_Fractal.SolidGuessing <> Fractal.SolidGuessingMode.None)
            Me.lblAntiAliasingMethod.Enabled = (m_Fractal.OverSampling <> Fractal.OverSamplingMode.None)
            Me.cboAntiAliasingMethod.Enabled = (m_Fractal.OverSampling <> Fractal.OverSamplingMode.None)
            Me.lblFilterWeight.Enabled = m_Fractal.FilterImage
            Me.cboFilterWeight.Enabled = m_Fractal.FilterImage
            Me.lblFilterPower.Enabled = m_Fractal.FilterImage
            Me.lblFilterPowerDetails.Enabled = m_Fractal.FilterImage
            Me.txtFilterPower.Enabled = m_Fractal.FilterImage
            ' The emboss settings follow EmbossImage; transparent background is disabled while
            ' embossing is on.
            bMonochrome = m_Fractal.EmbossImage
            lblTransparentBackground.Enabled = Not bMonochrome
            chkTransparentBackground.Enabled = Not bMonochrome
            lblEmbossMonochrome.Enabled = bMonochrome
            chkEmbossMonochrome.Enabled = bMonochrome
            lblEmbossGrayscale.Enabled = bMonochrome
            cboEmbossGrayscale.Enabled = bMonochrome
            lblEmbossDirection.Enabled = bMonochrome
            cboEmbossDirection.Enabled = bMonochrome
            lblEmbossWeight.Enabled = bMonochrome
            cboEmbossWeight.Enabled = bMonochrome
            lblEmbossPower.Enabled = bMonochrome
            lblEmbossPowerDetails.Enabled = bMonochrome
            txtEmbossPower.Enabled = bMonochrome
            ' When disabled, the swatch shows the system control color, but EmbossColor in the
            ' fractal is kept and shown again once it is re-enabled.
            If bMonochrome AndAlso m_Fractal.EmbossMonochrome Then
                lblEmbossColor.Enabled = True
                lblEmbossColorDetails.Enabled = True
                picEmbossColor.Enabled = True
                picEmbossColor.BackColor = m_Fractal.EmbossColor.Color
            Else
                lblEmbossColor.Enabled = False
                lblEmbossColorDetails.Enabled = False
                picEmbossColor.Enabled = False
                picEmbossColor.BackColor = SystemColors.Control
            End If
            viewport.UpdateEnabled()
        End If
    End Sub

    Private Sub ChooseBackgroundColor()
        ' ColorBrowser works on an array of colors; a one-element array edits a single color
        ' seeded with the current background color.
        Dim colors(0) As Drawing.Color
        colors(0) = m_Fractal.BackColor.Color
        Dim browser As New MiveNex.ImageTools.ColorBrowser(1, colors)
        ' Only OK updates the fractal and the swatch; on cancel both stay as they were. The dialog
        ' is disposed explicitly because a form shown with ShowDialog is not disposed when it
        ' closes.
        If browser.ShowDialog(Me) = DialogResult.OK Then
            m_Fractal.BackColor.Color = colors(0)
            picBackColor.BackColor = colors(0)
        End If
        browser.Dispose()
    End Sub

    Private Sub ChooseEmbossColor()
        Dim colors(0) As Drawing.Color
        colors(0) = m_Fractal.EmbossColor.Color
        Dim browser As New MiveNex.ImageTools.ColorBrowser(1, colors)
        ' Same pattern as the background chooser, applied to the emboss color.
        If browser.ShowDialog(Me) = DialogResult.OK Then
            m_Fractal.EmbossColor.Color = colors(0)
            picEmbossColor.BackColor = colors(0)
        End If
        browser.Dispose()
    End Sub

    Private Sub ChooseBorderColor()
        Dim colors(0) As Drawing.Color
        colors(0) = m_Fractal.BorderColor.Color
        Dim browser As New MiveNex.ImageTools.ColorBrowser(1, colors)
        ' Same pattern, applied to the border color.
        If browser.ShowDialog(Me) = DialogResult.OK Then
            m_Fractal.BorderColor.Color = colors(0)
            picBorderColor.BackColor = colors(0)
        End If
        browser.Dispose()
    End Sub

    Private Sub picBackColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picBackColor.Click
        ChooseBackgroundColor()
    End Sub

    Private Sub picEmbossColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picEmbossColor.Click
        ChooseEmbossColor()
    End Sub

    Private Sub picBorderColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picBorderColor.Click
        ChooseBorderColor()
    End Sub

    ''' <summary>
    ''' Only these five controls trigger an immediate write-back; changes to other fields reach the
    ''' fractal on the next UpdateData.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSolidGuessing.SelectedIndexChanged, chkFilterImage.CheckedChanged, cboOversampling.SelectedIndexChanged, chkEmbossImage.CheckedChanged, chkEmbossMonochrome.CheckedChanged
        UpdateEnabled()
    End Sub

    Private Sub UpdateChildren(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optClassic.CheckedChanged, optOrbital.CheckedChanged, optLSystem.CheckedChanged
        ' UpdateEnabled runs first, so the new Type is already stored in the fractal when the
        ' container is told the fractal changed.
        UpdateEnabled()
        UpdateChildren()
    End Sub

    Private Function ControlSize() As System.Drawing.Size Implements Utilities.IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Function Control() As System.Windows.Forms.Control Implements Utilities.IPropertiesEditor.Control
        Return Me
    End Function

    ''' <summary>
    ''' Lets the container flush the controls into the fractal on demand, which covers fields such
    ''' as the notes and numeric boxes that have no change handler here.
    ''' </summary>
    Private Sub IPropertiesEditor_UpdateData() Implements Utilities.IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub HandleCommand(ByVal command As Utilities.IPropertiesEditor.CommandType) Implements Utilities.IPropertiesEditor.HandleCommand
    End Sub

End Class
End Namespace
