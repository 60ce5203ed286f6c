' A user control that edits one OrbitalController for a properties-editor container and lets the
' user load it from a combo box that lists built-in programs first and user-saved programs after
' them. The m_Frozen flag stops the control's own event handlers and container notifications from
' acting while the control changes the combo box or the child editor itself. Edits from the child
' editor mark the program as out of sync. Picking an entry or clicking Synchronize loads that
' entry into the editor. Saving adds or overwrites an entry in the user list, and that list's
' Saved event rebuilds the combo box.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class OrbitalControllerEditor : Inherits System.Windows.Forms.UserControl : Implements IPropertiesEditor

    ''' <summary>
    ''' InitializeComponent has to run before Reset, because Reset uses gbMain, cboController and
    ''' the child controller editor.
    ''' </summary>
    Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal c As OrbitalController)
        MyBase.New()
        InitializeComponent()
        Reset(container, c)
    End Sub

    ''' <summary>
    ''' Declared WithEvents so that MyObjects_Saved runs whenever the user list is saved, including
    ''' saves made by HandleSave.
    ''' </summary>
    Private WithEvents m_MyObjects As OrbitalControllerArray = OrbitalControllerArray.MyControllers()
    Private m_BuiltInObjects As OrbitalControllerArray = OrbitalControllerArray.BuiltInControllers()

    Private Sub HandleDispose()
        ' Setting a WithEvents field to Nothing detaches its handlers, so Saved events no longer
        ' reach this control.
        m_MyObjects = Nothing
    End Sub

    Private m_Container As IPropertiesEditorContainer
    Private m_Controller As OrbitalController
    ''' <summary>
    ''' ResetSyncControls acts only when the requested state differs from this value, so the label
    ''' and button change only on a transition.
    ''' </summary>
    Private m_Synchronized As Boolean = False
    Private m_ControlSize As System.Drawing.Size
    ''' <summary>
    ''' Starts True so that handlers fired while the control is being built do nothing until Reset
    ''' finishes.
    ''' </summary>
    Private m_Frozen As Boolean = True

    Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal item As OrbitalController)
        ' The size is recorded before UpdateForDisplay resizes the control, so ControlSize reports
        ' the size the control had at that point.
        m_ControlSize = Me.Size
        m_Container = container
        m_Controller = item
        gbMain.Text = "Orbital Controller"

        Reset()
    End Sub

    Private Sub Reset()

        ' Everything between freezing and unfreezing fills the combo box and child editor without
        ' triggering Synchronize or container requests; UpdateEnabled then runs unfrozen so the
        ' container is notified once.
        m_Frozen = True
        ResetItemSelectorCombobox()
        controller.Reset(m_Controller)
        UpdateForDisplay()
        m_Frozen = False
        UpdateEnabled()

    End Sub

    Public Sub UpdateForDisplay()

        ' The child is anchored top-left while it switches view, so resizing this control cannot
        ' stretch it. The new height is the child's height plus its top offset: a child at Y=40
        ' that is 300 high gives a control 340 high.
        Dim pt As System.Drawing.Point = controller.Location
        controller.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        controller.CodeView(m_Container.CodeViewActive( _
            ))
        Dim sz As System.Drawing.Size = controller.Size
        sz.Height += pt.Y
        Me.Size = sz
        controller.Location = pt
        controller.Anchor = AnchorStyles.Bottom Or AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

    End Sub

    Private Sub ResetItemSelectorCombobox()

        ' Built-ins are added first and user items after them, which is the order LookupIndex and
        ' LookupController assume when they apply the built-in count as an offset.
        cboController.Items.Clear()
        cboController.Items.AddRange(m_BuiltInObjects.ToArray)
        cboController.Items.AddRange(m_MyObjects.ToArray)
        cboController.SelectedIndex = LookupCurrentIndex()
        ResetSyncControls()

    End Sub

    Private Sub ResetSyncControls()

        ResetSyncControls(Synchronized(cboController.SelectedIndex))

    End Sub

    Private Sub ResetSyncControls(ByVal isSynchronized As Boolean)

        If (m_Synchronized <> isSynchronized) Then
            If (isSynchronized) Then
                lblInSync.Text = "Yes"
                cmdSynchronize.Enabled() = False
            Else
                lblInSync.Text = "No"
                ' The Synchronize button is offered only when the edited controller can be found
                ' in one of the lists.
                cmdSynchronize.Enabled() = LookupCurrentIndex() >= 0
            End If
            m_Synchronized = isSynchronized
        End If

    End Sub

    Private Function LookupCurrentIndex() As Integer

        Return LookupIndex(m_Controller)

    End Function

    Private Function LookupIndex(ByVal item As OrbitalController) As Integer

        ' For example, with 5 built-ins and the item at position 2 of the user list, the combined
        ' index is 5 + 2 = 7. If the item is in neither list, the result is -1.
        Dim Offset As Integer = m_BuiltInObjects.Count
        Dim Index As Integer = m_BuiltInObjects.LookupIndex(item)
        If (Index >= 0) Then
            Return Index
        End If
        Index = m_MyObjects.LookupIndex(item)
        If (Index >= 0) Then
            Return Offset + Index
        End If

        Return -1

    End Function

    Private Function LookupController(ByVal index As Integer) As OrbitalController

        ' This is the inverse of LookupIndex: with 5 built-ins, index 7 maps to user item 7 - 5 =
        ' 2, and a negative index yields Nothing.
        Dim Offset As Integer = m_BuiltInObjects.Count
        If (index < 0) Then
            Return Nothing
        ElseIf (index < Offset) Then
            Return m_BuiltInObjects.Item(index)
        Else
            Return m_MyObjects.Item(index - Offset)
        End If

    End Function

    Private Function Synchronized(ByVal index As Integer) As Boolean

        Dim Item As OrbitalController = LookupController(index)
        ' When nothing is selected there is nothing to compare against, so the state counts as
        ' synchronized.
        If (Item Is Nothing) Then Return True
        Return m_Controller.Equals(Item, False)

    End Function

    Private Sub CheckInstructions()

        ' UpdateData runs first so the comparison sees the child editor's latest state.
        UpdateData()
        Dim Index As Integer = cboController.SelectedIndex
        Dim Title As String = cboController.Text
        Dim Item As OrbitalController = LookupController(Index)

        If (Not (Item Is Nothing)) Then

            Dim MP1 As ProcessingInstructions = m_Controller.Instructions

            Dim BuiltInOptionsEqual As Boolean = m_Controller.BuiltinPropertiesEqual(Item)
            Dim InstructionsEqual As Boolean = MP1.Equals(Item.Instructions, False)
            Dim Msg As String = String.Format("Compare to saved program {0}:", Title) & System.Environment.NewLine
            If (BuiltInOptionsEqual) Then
                Msg = Msg & "- Built-in properties match." & System.Environment.NewLine
            Else
                Msg = Msg & "- Built-in properties do not match." & System.Environment.NewLine
            End If

            If (InstructionsEqual) Then
                Msg = Msg & "- Instructions match."
            Else
                Msg = Msg & "- Instructions do not match." & System.Environment.NewLine
                ' Property instructions are compared only when the full instruction sets differ,
                ' to narrow down where they differ.
                Dim OptionsEqual As Boolean = MP1.ProgramPropertiesMatch(Item.Instructions)
                If (OptionsEqual) Then
                    Msg = Msg & "- Properties instructions match."
                Else
                    Msg = Msg & "- Properties instructions do not match."
                End If
            End If
            System.Windows.Forms.MessageBox.Show(Msg)

        Else

            System.Windows.Forms.MessageBox.Show("Saved program not found.")

        End If

    End Sub

    Private Sub lblInSync_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblInSync.MouseDown

        If (e.Button = Windows.Forms.MouseButtons.Right) Then
            ' The comparison report needs a right-click with Shift as the only modifier, since
            ' ModifierKeys must equal Shift exactly.
            If (ModifierKeys = Windows.Forms.Keys.Shift) Then
                CheckInstructions()
            End If
        End If

    End Sub

    Private Sub UpdateData()

        controller.UpdateData()

    End Sub

    Private Sub UpdateLabel()

        If Not (m_Frozen) Then m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.VariableChanged)

    End Sub

    Private Sub UpdateChildren()

        If Not (m_Frozen) Then m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.ChildVariableChanged)

    End Sub

    Private Sub UpdateEnabled()

        If Not (m_Frozen) Then
            UpdateData()
            UpdateLabel()
        End If

    End Sub

    Private Sub UpdateController(ByVal item As OrbitalController)

        If Not (m_Frozen) Then
            ' The control is frozen so the child's Changed event, raised while it loads the item,
            ' does not mark the program out of sync. It is then forced to in-sync, and the
            ' container is notified after unfreezing.
            m_Frozen = True
            controller.UpdateController(item)
            ResetSyncControls(True)
            m_Frozen = False

            UpdateEnabled()
            UpdateChildren()
        End If

    End Sub

    Private Sub ResetProperties()

        ' Only the instruction properties are reset; HandleCommand refreshes the child editor and
        ' notifies the container afterwards.
        m_Controller.Instructions.ResetProperties()

    End Sub

    Private Function IsMyController(ByVal index As Integer) As Boolean

        ' An index at or past the built-in count is a user entry; -1 counts as not a user entry.
        Return (index >= m_BuiltInObjects.Count)

    End Function

    Private Sub HandleSave()

        Dim Index As Integer = cboController.SelectedIndex
        Dim dlg As New SaveDialog(m_Controller.Title, IsMyController(Index))
        If (dlg.ShowDialog(Me) = DialogResult.OK) Then
            UpdateData()
            If (dlg.SaveAs) Then
                ' A copy saved from an existing entry gets a new Id so it does not share one with
                ' its source; with no selection the current Id is kept.
                If Not (Index < 0) Then
                    m_Controller.Id = System.Guid.NewGuid()
                End If
                m_Controller.Title = dlg.Title
                ' A clone is stored rather than m_Controller itself.
                Dim Item As OrbitalController = m_Controller.Clone(False)
                m_MyObjects.Add(Item)
                m_MyObjects.Save()
                UpdateLabel()
            Else
                m_Controller.Title = dlg.Title
                ' Overwrite path: the selected list entry takes the edited values, and saving
                ' raises Saved, which refreshes the combo box.
                Dim Item As OrbitalController = LookupController(Index)
                Item.Copy(m_Controller, False)
                m_MyObjects.Save()
            End If
        End If
        dlg.Dispose()

    End Sub

    Private Sub Synchronize(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSynchronize.Click, cboController.SelectedIndexChanged

        If Not (m_Frozen) Then

            Dim Index As Integer = cboController.SelectedIndex
            If (Index >= 0) Then
                If (sender Is cboController) Then
                    ' Switching programs while out of sync asks for confirmation first. On No, the
                    ' previous selection is restored under freeze so this handler is not
                    ' re-entered.
                    If Not (m_Synchronized) Then
                        Select Case MessageBox.Show("This action will result in replacing the current " & _
                                                    "program.  Any changes to the current program will " & _
                                                    "be lost.  Do you want to continue?", _
                                                    "Reset Program", _
                                                    MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, _
                                                    MessageBoxDefaultButton.Button2)
                            Case Windows.Forms.DialogResult.Yes
                                UpdateController(LookupController(Index))
                            Case Windows.Forms.DialogResult.No
                                m_Frozen = True
                                cboController.SelectedIndex = LookupCurrentIndex()
                                m_Frozen = False
                            Case Else
                                ' Cancel, do nothing.
                        End Select
                    Else
                        UpdateController(LookupController(Index))
                    End If
                Else
                    ' Shift-clicking Synchronize sets PreserveOptionSettings on the current
                    ' instructions before the selected program is loaded.
                    If (ModifierKeys = Windows.Forms.Keys.Shift) Then
                        PreserveOptions()
                    End If
                    UpdateController(LookupController(Index))

                End If
            End If

        End If

    End Sub

    Private Sub PreserveOptions()

        m_Controller.Instructions.Properties.PreserveOptionSettings = True

    End Sub

    Private Sub controller_Changed() Handles controller.Changed

        ' Any edit in the child editor marks the program out of sync; the freeze blocks the
        ' handlers that would otherwise run during the label update.
        If Not (m_Frozen) Then
            m_Frozen = True
            ResetSyncControls(False)
            m_Frozen = False
        End If

    End Sub

    Private Sub controller_ChildrenChanged() Handles controller.ChildrenChanged

        If Not (m_Frozen) Then
            UpdateData()
            UpdateChildren()
        End If

    End Sub

    Private Sub MyObjects_Saved(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_MyObjects.Saved

        m_Frozen = True
        ' The child editor is given the possibly new Id and Title, and the combo box is rebuilt so
        ' it includes the saved entry and selects it. This happens frozen so SelectedIndexChanged
        ' does not reload the program.
        controller.UpdateIdentification(m_Controller.Id, m_Controller.Title)
        controller.UpdateData()
        ResetItemSelectorCombobox()
        m_Frozen = False

    End Sub

    Private Function IPropertiesEditor_Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function IPropertiesEditor_ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        ' This is the size recorded in Reset before UpdateForDisplay resized the control.
        Return m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub HandleCommand(ByVal command As IPropertiesEditor.CommandType) _
        Implements IPropertiesEditor.HandleCommand
        ' Save opens the save dialog. Reset clears the instruction properties, refreshes the child
        ' editor and raises ChildVariableChanged.
        Select Case command
            Case IPropertiesEditor.CommandType.Save
                HandleSave()
            Case IPropertiesEditor.CommandType.Reset
                ResetProperties()
                UpdateData()
                UpdateChildren()
        End Select
    End Sub

End Class
End Namespace
