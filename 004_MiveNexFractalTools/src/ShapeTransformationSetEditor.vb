' Edits a ShapeTransformationSet through a form: a directive combo and two shape sub-editors. The
' constructor calls Reset, which fills the combo and the sub-editors while m_Frozen is True, so
' change events fired during that filling write nothing back. After that, each combo change runs
' UpdateEnabled, which writes every control back into the set through UpdateData and enables or
' disables the second shape group. The IPropertiesEditor members hand out the form itself, the
' size captured in Reset, and the same write-back.
Namespace MiveNex.FractalTools
Public Class ShapeTransformationSetEditor
    Implements Utilities.IPropertiesEditor

    Public Sub New(ByVal label As String, ByVal ots As ShapeTransformationSet)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Reset(label, ots)
    End Sub


    Private Sub Reset(ByVal label As String, ByVal sts As ShapeTransformationSet)

        ' Setting SelectedIndex below raises SelectedIndexChanged, and the freeze keeps
        ' UpdateEnabled from copying half-filled controls into the set.
        m_Frozen = True
        ' ControlSize later reports this value.
        m_ControlSize = Size

        m_ShapeTransformationSet = sts

        gbMain.Text = label
        cboDirective.Items.Clear()
        cboDirective.Items.AddRange(ShapeTransformationSet.ProcessingDirectiveDescriptors())
        ' The combo index is used as the enum value directly, so the descriptor list order has to
        ' match the ProcessingDirective values.
        cboDirective.SelectedIndex = CInt(m_ShapeTransformationSet.Directive)

        shape1.Reset(m_ShapeTransformationSet.Shape(0))
        shape2.Reset(m_ShapeTransformationSet.Shape(1))

        m_Frozen = False

        ' One call, now unfrozen, syncs the group states and writes the controls back.
        UpdateEnabled()

    End Sub
    Private Sub UpdateData()

        m_ShapeTransformationSet.Directive = CType(cboDirective.SelectedIndex, ShapeTransformationSet.ProcessingDirective)

        shape1.UpdateData()
        shape2.UpdateData()

    End Sub

    Private Sub UpdateEnabled()

        If Not m_Frozen Then

            UpdateData()


            ' Only the Shape1 directive disables the second shape group, and every other directive
            ' enables both groups.
            Select Case m_ShapeTransformationSet.Directive
                Case ShapeTransformationSet.ProcessingDirective.Shape1
                    gbShape1.Enabled = True
                    gbShape2.Enabled = False
                Case Else
                    gbShape1.Enabled = True
                    gbShape2.Enabled = True
            End Select

        End If

    End Sub
    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As EventArgs) Handles cboDirective.SelectedIndexChanged
        UpdateEnabled()
    End Sub

    Private Function Control() As System.Windows.Forms.Control Implements MiveNex.Utilities.IPropertiesEditor.Control
        Return Me
    End Function
    Private Function ControlSize() As System.Drawing.Size Implements MiveNex.Utilities.IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function
    Private Sub PropertiesEditorUpdateData() Implements MiveNex.Utilities.IPropertiesEditor.UpdateData
        UpdateData()
    End Sub
    Private Sub HandleCommand(ByVal command As MiveNex.Utilities.IPropertiesEditor.CommandType) Implements MiveNex.Utilities.IPropertiesEditor.HandleCommand
    End Sub

    Private m_ShapeTransformationSet As ShapeTransformationSet

    Private m_ControlSize As Size
    ''' <summary>
    ''' Starts True, so any SelectedIndexChanged raised before Reset finishes is ignored.
    ''' </summary>
    Private m_Frozen As Boolean = True

End Class
End Namespace
