' Edits a ClassicController through a hosted controller control, with a combo box listing the
' built-in controllers followed by the user's saved ones and a label and button showing whether
' the current controller matches the selected entry. m_Frozen is set while the code changes
' controls itself, so the resulting events do not run Synchronize or controller_Changed and no
' requests reach the container. Choosing an entry or clicking Synchronize loads that entry into
' the editor. Saving adds or overwrites a user entry, and the list's Saved event then rebuilds the
' combo box.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

Public Class ClassicControllerEditor
	Implements IPropertiesEditor

	Private WithEvents m_MyObjects As ClassicControllerArray = ClassicControllerArray.MyControllers()
	Private m_BuiltInObjects As ClassicControllerArray = ClassicControllerArray.BuiltInControllers
	Private m_Container As IPropertiesEditorContainer
	Private m_Controller As ClassicController
	''' <summary>
	''' This starts False, and ResetSyncControls ignores a value that has not changed, so a first
	''' "out of sync" result leaves the label and button in their designer state.
	''' </summary>
	Private m_Synchronized As Boolean = False
	Private m_ControlSize As Size

	''' <summary>
	''' This starts True so events raised while the form is built and first loaded are ignored until
	''' Reset clears it.
	''' </summary>
	Private m_Frozen As Boolean = True

	Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal c As ClassicController)

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		Reset(container, c)

	End Sub

	Private Sub HandleDispose()
		m_MyObjects = Nothing
	End Sub

	Private Sub Reset(ByVal editorContainer As IPropertiesEditorContainer, ByVal item As ClassicController)
		' The size is captured before UpdateForDisplay resizes the control, and ControlSize
		' reports it.
		m_ControlSize = Size
		m_Container = editorContainer
		m_Controller = item

		gbMain.Text = "Classic Controller"
		' The combo box and controller are loaded while frozen so SelectedIndexChanged does not
		' fire Synchronize. Only after unfreezing does UpdateEnabled push data and request a label
		' update.
		Reset()
	End Sub

	Private Sub Reset()

		m_Frozen = True
		ResetItemSelectorCombobox()
		controller.Reset(m_Controller)
		UpdateForDisplay()
		m_Frozen = False

		UpdateEnabled()

	End Sub

	Public Sub UpdateForDisplay()

		Dim controllerLocation As Point = controller.Location

		' The controller is anchored only top-left while this control is resized, so the resize
		' does not stretch it. For example, a controller at Y=40 with height 300 makes this
		' control 340 high and as wide as the controller.
		controller.Anchor = AnchorStyles.Top Or AnchorStyles.Left
		controller.CodeView(m_Container.CodeViewActive)

		Dim siz As Size = controller.Size
		siz.Height += controllerLocation.Y
		Size = siz

		controller.Location = controllerLocation
		' All four anchors are restored so the controller follows later resizes of this control.
		controller.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

	End Sub

	Private Sub ResetItemSelectorCombobox()
		cboController.Items.Clear()
		cboController.Items.AddRange(m_BuiltInObjects.ToArray)
		cboController.Items.AddRange(m_MyObjects.ToArray)
		' LookupCurrentIndex gives -1 when the current controller is in neither list, which leaves
		' nothing selected.
		cboController.SelectedIndex = LookupCurrentIndex()
		ResetSyncControls()
	End Sub

	Private Sub ResetSyncControls()
		ResetSyncControls(Synchronized(cboController.SelectedIndex))
	End Sub

	Private Sub ResetSyncControls(ByVal isSynchronized As Boolean)
		If m_Synchronized = isSynchronized Then Exit Sub

		If isSynchronized Then
			lblInSync.Text = "Yes"
			cmdSynchronize.Enabled = False
		Else
			lblInSync.Text = "No"
			' Synchronizing is only offered when the current controller has an entry in one of the
			' lists.
			cmdSynchronize.Enabled = (LookupCurrentIndex() >= 0)
		End If
		m_Synchronized = isSynchronized
	End Sub

	Private Function LookupCurrentIndex() As Integer
		Return LookupIndex(m_Controller)
	End Function

	''' <summary>
	''' Combined indexes list the built-ins first and then the user entries shifted by the built-in
	''' count. With 3 built-ins, user entry 1 becomes 4.
	''' </summary>
	Private Function LookupIndex(ByVal item As ClassicController) As Integer
		Dim offset As Integer = m_BuiltInObjects.Count
		Dim IndexInBuiltInObjects As Integer = m_BuiltInObjects.LookupIndex(item)
		If IndexInBuiltInObjects >= 0 Then
			Return IndexInBuiltInObjects
		End If
		Dim IndexInMyObjects As Integer = m_MyObjects.LookupIndex(item)
		If IndexInMyObjects >= 0 Then
			Return offset + IndexInMyObjects
		End If
		Return -1
	End Function

	''' <summary>
	''' This is the inverse of LookupIndex. With 3 built-ins, index 4 maps to m_MyObjects(1), and a
	''' negative index gives Nothing.
	''' </summary>
	Private Function LookupController(ByVal index As Integer) As ClassicController
		Dim offset As Integer = m_BuiltInObjects.Count
		If index < 0 Then Return Nothing
		If index < offset Then
			Return m_BuiltInObjects(index)
		End If
		Return m_MyObjects(index - offset)
	End Function

	Private Function Synchronized(ByVal index As Integer) As Boolean
		Dim item As ClassicController = LookupController(index)
		' When nothing is selected there is nothing to differ from, so the editor counts as in
		' sync.
		If item Is Nothing Then Return True
		Return m_Controller.Equals(item, False)
	End Function

	Private Sub CheckInstructions()
		' Pending edits are flushed first so the report compares what is currently shown.
		UpdateData()
		Dim index As Integer = cboController.SelectedIndex
		Dim controllerTitle As String = cboController.Text
		Dim item As ClassicController = LookupController(index)
		If item IsNot Nothing Then
			Dim instructionsMatch As Boolean
			Dim outcome As String
			Dim i As ProcessingInstructions = m_Controller.Instructions
			Dim builtInPropertiesMatch As Boolean = m_Controller.BuiltinPropertiesEqual(item)
			instructionsMatch = i.Equals(item.Instructions, False)
			outcome = String.Format("Compare to saved program {0}:", controllerTitle) & ControlChars.CrLf
			If builtInPropertiesMatch Then
				outcome &= "- Built-in properties match." & ControlChars.CrLf
			Else
				outcome &= "- Built-in properties do not match." & ControlChars.CrLf
			End If
			If instructionsMatch Then
				outcome &= "- Instructions match."
			Else
				outcome &= "- Instructions do not match." & ControlChars.CrLf
				Dim propertiesMatch As Boolean = i.ProgramPropertiesMatch(item.Instructions)
				If propertiesMatch Then
					outcome &= "- Properties instructions match."
				Else
					outcome &= "- Properties instructions do not match."
				End If
			End If
			MessageBox.Show(outcome)
		Else
			MessageBox.Show("Saved program not found.")
		End If
	End Sub

	Private Sub lblInSync_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblInSync.MouseDown
		' This diagnostic report only opens on a right click on the label while Shift is held.
		If e.Button = Windows.Forms.MouseButtons.Right AndAlso Control.ModifierKeys = Keys.Shift Then
			CheckInstructions()
		End If
	End Sub

	Private Sub UpdateData()
		controller.UpdateData()
	End Sub

	Private Sub UpdateLabel()
		If Not m_Frozen Then
			m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.UpdateLabel)
		End If
	End Sub

	Private Sub UpdateChildren()
		If Not m_Frozen Then
			m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.UpdateChildren)
		End If
	End Sub

	Private Sub UpdateEnabled()
		If Not m_Frozen Then
			UpdateData()
			UpdateLabel()
		End If
	End Sub

	Private Sub UpdateController(ByVal item As ClassicController)
		If Not m_Frozen Then
			' Loading stays frozen so the controller's Changed event does not mark the editor out
			' of sync. It is then marked in sync, and the container is asked to refresh the label
			' and children.
			m_Frozen = True
			controller.UpdateController(item)
			ResetSyncControls(True)
			m_Frozen = False
			UpdateEnabled()
			UpdateChildren()
		End If
	End Sub

	Private Sub ResetProperties()
		m_Controller.Instructions.ResetProperties()
	End Sub

	Private Function IsMyController(ByVal index As Integer) As Boolean
		' An index of -1 (no selection) counts as built-in here.
		Return index >= m_BuiltInObjects.Count
	End Function

	Private Sub HandleSave()
		Dim index As Integer = cboController.SelectedIndex
		Dim dlg As New SaveDialog(m_Controller.Title, IsMyController(index))
		If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
			UpdateData()
			' Save As appends a clone as a new user entry. If the controller matched a list entry,
			' it first gets a new Guid so the clone is not given that entry's Id.
			If dlg.SaveAs Then
				If index >= 0 Then
					m_Controller.Id = Guid.NewGuid
				End If
				m_Controller.Title = dlg.Title
				Dim newItem As ClassicController = m_Controller.Clone(False)
				m_MyObjects.Add(newItem)
				m_MyObjects.Save()
				UpdateLabel()
			Else
				m_Controller.Title = dlg.Title
				' Overwrite copies the current controller into the selected entry in place.
				Dim itemToRedefine As ClassicController = LookupController(index)
				itemToRedefine.Copy(m_Controller, False)
				m_MyObjects.Save()
			End If
		End If
		' The dialog is disposed whether or not it was accepted.
		dlg.Dispose()
	End Sub

	Private Sub Synchronize(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSynchronize.Click, cboController.SelectedIndexChanged
		If m_Frozen Then Exit Sub

		Dim index As Integer = cboController.SelectedIndex
		If index < 0 Then Exit Sub

		' A combo change that would discard unsynchronized edits asks for confirmation first.
		' Answering No restores the previous selection while frozen, so this handler does not run
		' again.
		If sender Is cboController Then
			If m_Synchronized = False Then
				Select Case MessageBox.Show("This action will result in replacing the current program.  Any changes to the current program will be lost.  Do you want to continue?", _
					"Reset Program", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
					Case Windows.Forms.DialogResult.Yes
						UpdateController(LookupController(index))
					Case Windows.Forms.DialogResult.No
						m_Frozen = True
						cboController.SelectedIndex = LookupCurrentIndex()
						m_Frozen = False
				End Select
			Else
				UpdateController(LookupController(index))
			End If

			Exit Sub
		End If

		' For the Synchronize button, holding Shift sets PreserveOptionSettings before the
		' selected entry is loaded.
		If Control.ModifierKeys = Keys.Shift Then
			PreserveOptions()
		End If

		UpdateController(LookupController(index))
	End Sub

	Private Sub PreserveOptions()
		m_Controller.Instructions.Properties.PreserveOptionSettings = True
	End Sub

	Private Sub controller_Changed() Handles controller.Changed
		If m_Frozen Then Exit Sub
		m_Frozen = True
		' Any edit the user makes in the controller marks the editor out of sync. Freezing keeps
		' the change from re-entering this code.
		ResetSyncControls(False)
		m_Frozen = False
	End Sub

	Private Sub controller_ChildrenChanged() Handles controller.ChildrenChanged
		If m_Frozen Then Exit Sub
		UpdateData()
		UpdateChildren()
	End Sub

	Private Sub MyObjects_Saved(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_MyObjects.Saved
		' After a save the Id and title shown are refreshed and the combo box is rebuilt while
		' frozen, so the new selection does not run Synchronize. The rebuild also recomputes the
		' sync state.
		m_Frozen = True
		controller.UpdateIdentification(m_Controller.Id, m_Controller.Title)
		controller.UpdateData()
		ResetItemSelectorCombobox()
		m_Frozen = False
	End Sub

	Private Function ctrl() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
		Return Me
	End Function

	Private Function ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
		Return m_ControlSize
	End Function

	Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
		UpdateData()
	End Sub

	Private Sub HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
		Select Case command
			Case IPropertiesEditor.CommandType.SaveConfiguration
				HandleSave()
			Case IPropertiesEditor.CommandType.ResetProperties
				' The properties are reset on the model itself, then data is pushed and the
				' container is asked to refresh the children.
				ResetProperties()
				UpdateData()
				UpdateChildren()
		End Select
	End Sub

End Class

End Namespace
