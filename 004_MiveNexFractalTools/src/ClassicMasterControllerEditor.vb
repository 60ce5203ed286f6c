' A Windows Forms user control that edits one classic master controller for a properties-editor
' container. It offers built-in and user-saved controllers in a combo box, shows whether the
' edited controller still matches the selected entry, and can save it. The combo lists built-in
' entries first and user entries after them, so combined indices are split at the built-in count.
' The m_Frozen flag blocks event handlers while the code itself changes the combo or the child
' editor, and it also blocks refresh requests to the container. The embedded controller control
' does the field editing, and UpdateData is called on it before comparisons and saves.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
    Partial Public Class ClassicMasterControllerEditor
        Inherits UserControl
        Implements IPropertiesEditor

        ''' <summary>
        ''' InitializeComponent must run before Reset, because Reset uses the designer-created
        ''' gbMain, cboController and controller.
        ''' </summary>
        Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal controller As ClassicMasterController)
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            Reset(container, controller)
        End Sub

        ' Private variables
        Private WithEvents m_MyObjects As ClassicMasterControllerArray = ClassicMasterControllerArray.MyControllers()
        ''' <summary>
        ''' Built-in entries fill the first part of the combo, so its Count is the offset where user
        ''' entries begin.
        ''' </summary>
        Private m_BuiltInObjects As ClassicMasterControllerArray = ClassicMasterControllerArray.BuiltInControllers()
        Private m_Container As IPropertiesEditorContainer
        Private m_ClassicMasterController As ClassicMasterController
        ''' <summary>
        ''' Caches the in-sync state last shown, so the label and button are only rewritten when
        ''' that state changes.
        ''' </summary>
        Private m_Synchronized As Boolean = False
        ''' <summary>
        ''' Holds the control's size as it was before UpdateForDisplay resized it, and
        ''' IPropertiesEditor.ControlSize returns this value.
        ''' </summary>
        Private m_ControlSize As Size
        ''' <summary>
        ''' Starts True so that events raised during construction are ignored until Reset has
        ''' finished.
        ''' </summary>
        Private m_Frozen As Boolean = True

        ''' <summary>
        ''' Because the field is declared WithEvents, setting it to Nothing detaches the Saved
        ''' handler.
        ''' </summary>
        Private Sub HandleDispose()
            m_MyObjects = Nothing
        End Sub

        ' Initialization
        Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal ex As ClassicMasterController)
            ' Size is captured here, before the nested Reset calls UpdateForDisplay and changes
            ' it.
            m_ControlSize = Size
            m_Container = container
            m_ClassicMasterController = ex
            gbMain.Text = "Classic Master Controller"
            Reset()
        End Sub

        Private Sub Reset()
            ' Freezing stops SelectedIndexChanged and controller.Changed, raised while the list
            ' and child are rebuilt, from running Synchronize or marking the program
            ' unsynchronized.
            m_Frozen = True
            ResetItemSelectorCombobox()
            controller.Reset(m_ClassicMasterController)
            UpdateForDisplay()
            m_Frozen = False
            ' This runs only after unfreezing, because UpdateEnabled does nothing while frozen.
            UpdateEnabled()
        End Sub

        ''' <summary>
        ''' Temporarily anchors the child top-left so resizing this control does not stretch it,
        ''' then fits this control to it. For example, a child at Y=40 with height 300 gives a
        ''' height of 340. Full anchoring is restored afterwards so that later resizes follow the
        ''' container.
        ''' </summary>
        Public Sub UpdateForDisplay()
            Dim controllerLocation As Point = controller.Location
            controller.Anchor = AnchorStyles.Left Or AnchorStyles.Top
            controller.CodeView(m_Container.CodeViewActive)
            Dim controllerSize As Size = controller.Size
            controllerSize.Height += controllerLocation.Y
            Size = controllerSize
            controller.Location = controllerLocation
            controller.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom

        End Sub
        Private Sub ResetItemSelectorCombobox()
            cboController.Items.Clear()
            cboController.Items.AddRange(m_BuiltInObjects.ToArray)
            cboController.Items.AddRange(m_MyObjects.ToArray)
            ' If the edited controller is in neither list, the index is -1 and nothing is
            ' selected.
            cboController.SelectedIndex = LookupCurrentIndex()
            ResetSyncControls()
        End Sub
        Private Sub ResetSyncControls()
            ResetSyncControls(Synchronized(cboController.SelectedIndex))
        End Sub
        Private Sub ResetSyncControls(ByVal synchronized As Boolean)
            If m_Synchronized <> synchronized Then
                If synchronized Then
                    lblInSync.Text = "Yes"
                    cmdSynchronize.Enabled = False
                Else
                    lblInSync.Text = "No"
                    ' Synchronize is offered only when the edited controller can be found in one
                    ' of the lists.
                    cmdSynchronize.Enabled = LookupCurrentIndex() >= 0
                End If
                m_Synchronized = synchronized
            End If
        End Sub
        Private Function LookupCurrentIndex() As Integer
            Return LookupIndex(m_ClassicMasterController)
        End Function
        ''' <summary>
        ''' Returns a combined combo index. For example, with 5 built-ins, a match at user position
        ''' 2 gives 7. Built-ins are searched first, and -1 means no match.
        ''' </summary>
        Private Function LookupIndex(ByVal equation As ClassicMasterController) As Integer
            Dim builtinCount As Integer = m_BuiltInObjects.Count
            Dim index As Integer = m_BuiltInObjects.LookupIndex(equation)
            If index >= 0 Then Return index
            index = m_MyObjects.LookupIndex(equation)
            If index >= 0 Then Return builtinCount + index
            Return -1
        End Function
        ''' <summary>
        ''' The inverse of LookupIndex: with 5 built-ins, index 7 maps to user entry 2. A negative
        ''' index gives Nothing, and indices past the end are not checked.
        ''' </summary>
        Private Function LookupController(ByVal index As Integer) As ClassicMasterController
            Dim builtinCount As Integer = m_BuiltInObjects.Count
            If index < 0 Then
                Return Nothing
            ElseIf index < builtinCount Then
                Return m_BuiltInObjects(index)
            Else
                Return m_MyObjects(index - builtinCount)
            End If
        End Function
        ''' <summary>
        ''' When nothing is selected, there is nothing to differ from, so it counts as synchronized.
        ''' </summary>
        Private Function Synchronized(ByVal index As Integer) As Boolean
            Dim match As ClassicMasterController = LookupController(index)
            If match Is Nothing Then
                Return True
            Else
                ' Compares the edited controller with the selected entry using Equals with False
                ' as its second argument.
                Return m_ClassicMasterController.Equals(match, False)
            End If
        End Function
        Private Sub CheckInstructions()
            ' Pulls the pending edits from the child first, so the comparison sees the current
            ' values.
            UpdateData()
            Dim index As Integer = cboController.SelectedIndex
            Dim title As String = cboController.Text
            Dim [match] As ClassicMasterController = LookupController(index)
            If [match] IsNot Nothing Then
                Dim instructions As ProcessingInstructions = m_ClassicMasterController.Instructions
                Dim builtInMatch As Boolean = m_ClassicMasterController.BuiltinPropertiesEqual([match])
                Dim instructionsMatch As Boolean = instructions.Equals([match].Instructions, False)
                Dim message As String = String.Format("Compare to saved program {0}:", title) + ControlChars.NewLine
                If builtInMatch Then
                    message &= "- Built-in properties match." + ControlChars.NewLine
                Else
                    message &= "- Built-in properties do not match." + ControlChars.NewLine
                End If
                If instructionsMatch Then
                    message &= "- Instructions match."
                Else
                    message &= "- Instructions do not match." + ControlChars.NewLine
                    ' Only when the instructions differ does it check whether the property
                    ' instructions alone match.
                    Dim propertiesMatch As Boolean = instructions.ProgramPropertiesMatch([match].Instructions)
                    If propertiesMatch Then
                        message &= "- Properties instructions match."
                    Else
                        message &= "- Properties instructions do not match."
                    End If
                End If
                MessageBox.Show(message)
            Else
                MessageBox.Show("Saved program not found.")
            End If
        End Sub
        Private Sub lblInSync_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblInSync.MouseDown
            ' This diagnostic is reached only by a right-click on the sync label while Shift is
            ' held.
            If e.Button = MouseButtons.Right AndAlso Control.ModifierKeys = Keys.Shift Then
                CheckInstructions()
            End If
        End Sub
        Private Sub UpdateData()
            controller.UpdateData()
        End Sub
        Private Sub UpdateLabel()
            ' Refresh requests are suppressed while frozen, so internal rebuilds do not cause the
            ' container to refresh.
            If Not m_Frozen Then m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.RefreshLabel)
        End Sub
        Private Sub UpdateChildren()
            If Not m_Frozen Then m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.RefreshChildren)
        End Sub
        Private Sub UpdateEnabled()
            If Not m_Frozen Then
                UpdateData()
                UpdateLabel()
            End If
        End Sub
        ''' <summary>
        ''' Loads eq into the child while frozen, so its Changed event does not mark the program
        ''' unsynchronized. It then marks the program synchronized and, once unfrozen, pulls data
        ''' and asks the container to refresh the label and children.
        ''' </summary>
        Private Sub UpdateController(ByVal eq As ClassicMasterController)
            If Not m_Frozen Then
                m_Frozen = True
                controller.UpdateController(eq)
                ResetSyncControls(True)
                m_Frozen = False
                UpdateEnabled()
                UpdateChildren()
            End If
        End Sub

        Private Sub ResetProperties()
            m_ClassicMasterController.Instructions.ResetProperties()
        End Sub
        Private Function IsMyController(ByVal index As Integer) As Boolean
            ' A negative index (no selection) is below Count, so it is not treated as a user
            ' entry.
            Return index >= m_BuiltInObjects.Count
        End Function

        ''' <summary>
        ''' Save As appends a clone of the edited controller to the user list. A plain save copies
        ''' the edited controller into the selected entry. Either way m_MyObjects.Save is called,
        ''' and the list's Saved event rebuilds the combo through MyObjects_Saved.
        ''' </summary>
        Private Sub HandleSave()
            Dim index As Integer = cboController.SelectedIndex
            Dim dlg As New SaveDialog(m_ClassicMasterController.Title, IsMyController(index))
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                UpdateData()
                If dlg.SaveAs Then
                    ' A controller loaded from a list entry gets a fresh Id, so the new saved copy
                    ' is distinct from that entry. With no selection, the existing Id is kept.
                    If index >= 0 Then m_ClassicMasterController.Id = System.Guid.NewGuid()
                    m_ClassicMasterController.Title = dlg.Title
                    Dim controller As ClassicMasterController = m_ClassicMasterController.Clone(False)
                    m_MyObjects.Add(controller)
                    m_MyObjects.Save()
                    UpdateLabel()
                Else
                    m_ClassicMasterController.Title = dlg.Title
                    ' Writes into whichever entry is currently selected in the combo.
                    Dim controller As ClassicMasterController = LookupController(index)
                    controller.Copy(m_ClassicMasterController, False)
                    m_MyObjects.Save()
                End If
            End If
            dlg.Dispose()
        End Sub
        ''' <summary>
        ''' Handles both a combo selection change and the Synchronize button. Selecting another
        ''' entry replaces the program right away if it is in sync; otherwise the user must confirm
        ''' first. The button reloads the selected entry.
        ''' </summary>
        Private Sub Synchronize(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboController.SelectedIndexChanged, cmdSynchronize.Click
            If Not m_Frozen Then
                Dim index As Integer = cboController.SelectedIndex
                If index >= 0 Then
                    If sender Is cboController Then
                        If m_Synchronized Then
                            UpdateController(LookupController(index))
                        Else
                            Dim result As DialogResult = MessageBox.Show("This action will result in replacing the current program.  Any changes to the current program will be lost.  Do you want to continue?", "Reset Program", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                            Select Case result
                                Case DialogResult.Yes
                                    UpdateController(LookupController(index))
                                Case DialogResult.No
                                    ' Restores the previous selection while frozen, so this
                                    ' handler is not re-entered by the resulting
                                    ' SelectedIndexChanged.
                                    m_Frozen = True
                                    cboController.SelectedIndex = LookupCurrentIndex()
                                    m_Frozen = False
                            End Select
                        End If
                    Else
                        ' Holding Shift sets PreserveOptionSettings on the edited program's
                        ' properties before the reload.
                        If Control.ModifierKeys = Keys.Shift Then
                            PreserveOptions()
                        End If
                        UpdateController(LookupController(index))
                    End If
                End If
            End If
        End Sub
        Private Sub PreserveOptions()
            m_ClassicMasterController.Instructions.Properties.PreserveOptionSettings = True
        End Sub

        ''' <summary>
        ''' Any edit in the child marks the program out of sync with its list entry. The freeze
        ''' guards against re-entry while the controls update.
        ''' </summary>
        Private Sub controller_Changed() Handles controller.Changed
            If Not m_Frozen Then
                m_Frozen = True
                ResetSyncControls(False)
                m_Frozen = False
            End If
        End Sub
        Private Sub controller_ChildrenChanged() Handles controller.ChildrenChanged
            If Not m_Frozen Then
                UpdateData()
                UpdateChildren()
            End If
        End Sub

        ''' <summary>
        ''' Runs after the user list is saved. It refreshes the child's id and title, then rebuilds
        ''' the combo while frozen, so the new SelectedIndex does not trigger Synchronize and the
        ''' sync state is recomputed.
        ''' </summary>
        Private Sub MyObjects_Saved(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_MyObjects.Saved
            m_Frozen = True
            controller.UpdateIdentification(m_ClassicMasterController.Id, m_ClassicMasterController.Title)
            controller.UpdateData()
            ResetItemSelectorCombobox()
            m_Frozen = False
        End Sub

        ' IPropertiesEditor
        Private Function IPropertiesEditor_Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
            Return Me
        End Function
        ''' <summary>
        ''' Returns the size captured in Reset, not the size produced by UpdateForDisplay.
        ''' </summary>
        Private Function IPropertiesEditor_ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
            Return m_ControlSize
        End Function
        Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
            UpdateData()
        End Sub
        Private Sub IPropertiesEditor_HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
            Select Case command
                Case IPropertiesEditor.CommandType.Save
                    HandleSave()
                Case IPropertiesEditor.CommandType.ResetProperties
                    ' Resets the instruction properties on the model, then pulls the child data
                    ' and asks the container to refresh the children.
                    ResetProperties()
                    UpdateData()
                    UpdateChildren()
            End Select
        End Sub

    End Class

End Namespace
