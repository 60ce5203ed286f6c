' A Windows Forms panel edits an LSystemProperties object. Reset loads its path, line width,
' margin, rotation, quality flag, order and gradient into the controls, and UpdateData writes the
' control values back. m_Frozen is held true while controls are being filled, so change handlers
' do not act on half-loaded values. The gradient combobox lists built-in gradients followed by
' saved ones, and two lookup functions translate between combobox positions and those two arrays.
Imports MiveNex.Utilities
Imports MiveNex.ImageTools

Namespace MiveNex.FractalTools
Public Class LSystemEditor
    Inherits System.Windows.Forms.UserControl
    Implements IPropertiesEditor

#Region "Construction"

    ''' <summary>
    ''' Reset reads and sets controls, so it must run after InitializeComponent.
    ''' </summary>
    Public Sub New(ByVal label As String, ByVal obj As LSystemProperties)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        Reset(label, obj)
    End Sub

#End Region

#Region "Implementation"

    ''' <summary>
    ''' WithEvents lets the Saved event rebuild the combobox when the saved list changes.
    ''' </summary>
    Private WithEvents m_MyGradients As GradientArray = GradientArray.MyGradients()
    Private m_BuiltInGradients As GradientArray = GradientArray.BuiltInGradients()

    Private m_LSystemProperties As LSystemProperties
    Private m_Gradient As Gradient
    Private m_ControlSize As Size
    ''' <summary>
    ''' Starts true so that control events raised before Reset finishes are ignored.
    ''' </summary>
    Private m_Frozen As Boolean = True

#Region "Lifetime"

    Private Sub Reset(ByVal label As String, ByVal obj As LSystemProperties)
        m_Frozen = True
        ' The size at load time is what IPropertiesEditor.ControlSize later reports.
        m_ControlSize = Size
        m_LSystemProperties = obj
        m_Gradient = m_LSystemProperties.Gradient
        gbMain.Text = label
        cboRotation.Items.Clear()
        cboRotation.Items.AddRange(LSystemProperties.RotationTypeDescriptors())

        ResetItemSelectorCombobox()
        txtPath.Text = GlobalState.RelativePathToMyFile(m_LSystemProperties.Path)
        txtLineWidth.Value = m_LSystemProperties.LineWidth
        txtMargin.Value = m_LSystemProperties.Margin
        ' The enum value is used directly as the combobox index, so the descriptor order must
        ' match the enum order.
        cboRotation.SelectedIndex = CInt(m_LSystemProperties.Rotation)
        chkHighQuality.Checked = m_LSystemProperties.HighQuality
        txtOrder.Value = m_LSystemProperties.Order
        UpdateGradientControl()
        m_Frozen = False
        ' Once unfrozen, this immediately writes the loaded control values back into the object.
        UpdateEnabled()
    End Sub

    Private Sub ResetItemSelectorCombobox()
        cboGradients.Items.Clear()
        cboGradients.Items.AddRange(m_BuiltInGradients.ToArray())
        cboGradients.Items.AddRange(m_MyGradients.ToArray()) 'custom gradients
        ' A gradient found in neither array gives -1, which leaves nothing selected.
        cboGradients.SelectedIndex = LookupGradientIndex(m_Gradient)
    End Sub

#End Region

#Region "Commands"

    Private Sub UpdateData()
        Dim path As String = txtPath.Text.Trim
        m_LSystemProperties.Path = GlobalState.FullPathToMyFile(path)
        m_LSystemProperties.LineWidth = txtLineWidth.Value
        m_LSystemProperties.Margin = txtMargin.Value
        ' This reverses the index mapping used in Reset.
        m_LSystemProperties.Rotation = CType(cboRotation.SelectedIndex, LSystemProperties.RotationType)
        m_LSystemProperties.HighQuality = chkHighQuality.Checked
        m_LSystemProperties.Order = CInt(txtOrder.Value)
    End Sub

#End Region

#Region "Invariants"

    Private Sub UpdateEnabled()
        If m_Frozen Then Exit Sub
        UpdateData()
    End Sub

    Private Sub UpdateGradientControl()
        If m_Gradient Is Nothing Then Return
        ' The gradient is sized to the preview's image and then regenerated, so the picture
        ' matches the control after a resize.
        m_Gradient.Resize(picGradient.ImageSize().X, picGradient.ImageSize().Y)
        m_Gradient.ResetImage()
        picGradient.ResetImageData(m_Gradient.Image)
    End Sub

#End Region

#Region "Predefined Gradients and Saved Gradients"

    Private Sub Synchronize(ByVal sender As Object, ByVal e As EventArgs) Handles cboGradients.SelectedIndexChanged
        If m_Frozen Then Exit Sub
        Dim index As Integer = cboGradients.SelectedIndex
        If index < 0 Then Exit Sub
        ' Cloning means later edits through the preview change this copy and not the list entry.
        m_Gradient = LookupGradient(index).Clone
        m_LSystemProperties.Gradient = m_Gradient
        UpdateGradientControl()
    End Sub

    'Get the index of a gradient in the combobox.  Built-in gradients come first,
    'followed by saved gradients.  Value -1 means not found.
    Private Function LookupGradientIndex(ByVal g As Gradient) As Integer
        ' For example, with 5 built-ins, a saved gradient at position 2 maps to combobox index 7.
        Dim offset As Integer = m_BuiltInGradients.Count
        Dim index As Integer = m_BuiltInGradients.LookupGradientIndex(g)
        If index >= 0 Then Return index
        index = m_MyGradients.LookupGradientIndex(g)
        If index >= 0 Then Return offset + index
        Return -1
    End Function
    'Retrieve gradient at a given index in the combobox
    Private Function LookupGradient(ByVal index As Integer) As Gradient
        Dim offset As Integer = m_BuiltInGradients.Count
        If index < 0 Then Return Nothing
        If index < offset Then
            Return m_BuiltInGradients.Item(index)
        Else
            ' For example, index 7 with 5 built-ins returns saved gradient 2.
            Return m_MyGradients.Item(index - offset)
        End If
    End Function

#End Region

#Region "User Interface"

    Private Sub picGradient_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles picGradient.Resize
        UpdateGradientControl()
    End Sub

    Private Sub picGradient_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picGradient.Click
        Dim dlg As New GradientEditor(m_Gradient, False)
        If dlg.ShowDialog(Me) = DialogResult.OK Then
            ' Freezing keeps the combobox rebuild from replacing m_Gradient with a clone of the
            ' selected list entry.
            m_Frozen = True
            ' Copying into the existing object keeps the same instance that
            ' m_LSystemProperties.Gradient was given in Reset or Synchronize.
            m_Gradient.Copy(dlg.WorkingGradient)
            ResetItemSelectorCombobox()
            UpdateGradientControl()
            m_Frozen = False
        End If
        dlg.Dispose()
    End Sub

    'Handle saving a gradient
    Private Sub MyGradients_Saved(ByVal sender As Object, ByVal e As EventArgs) Handles m_MyGradients.Saved
        ' The combobox is rebuilt and the current gradient is reselected without firing
        ' Synchronize.
        m_Frozen = True
        ResetItemSelectorCombobox()
        m_Frozen = False
    End Sub

    Private Sub Browse(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBrowse.Click
        Dim filename As String = ""
        ' On success, filename holds the chosen file, and UpdateEnabled stores it at once.
        If GlobalState.BrowseForFile("L-System", "l", filename) Then
            txtPath.Text = filename
            UpdateEnabled()
        End If
    End Sub

#End Region

#End Region

#Region "IPropertiesEditor"

    Private Function Control() As Windows.Forms.Control Implements IPropertiesEditor.Control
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

End Class
End Namespace
