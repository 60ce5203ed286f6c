' Edits one orbit trap controller and keeps it linked to a combined list of built-in and
' user-saved controllers. The combo box lists built-in entries first and user entries after them,
' so a list index maps to the two arrays by an offset. Choosing an entry, or pressing the
' synchronize button, loads that saved controller into the edited one. The m_Frozen flag is raised
' around changes made by code, so event handlers and container requests stay quiet during them.
' Saving goes into the user array, and its Saved event rebuilds the list.
Imports System.Windows.Forms
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class OrbitTrapControllerEditor
    Inherits UserControl
    Implements IPropertiesEditor

    ''' <summary>
    ''' WithEvents lets the Saved event reach MyObjects_Saved, which refreshes the combo box after
    ''' each save.
    ''' </summary>
    Private WithEvents m_MyObjects As OrbitTrapControllerArray = OrbitTrapControllerArray.MyControllers()
    Private m_BuiltInObjects As OrbitTrapControllerArray = OrbitTrapControllerArray.BuiltInControllers()
    Private m_Container As IPropertiesEditorContainer
    Private m_Controller As OrbitTrapController
    ''' <summary>
    ''' Holds the state the sync label last showed. ResetSyncControls only touches the label and
    ''' button when the state changes, so a first call with False leaves them as designed.
    ''' </summary>
    Private m_Synchronized As Boolean = False
    ''' <summary>
    ''' The size recorded in Reset, before UpdateForDisplay resizes the control. ControlSize returns
    ''' this value.
    ''' </summary>
    Private m_ControlSize As System.Drawing.Size
    ''' <summary>
    ''' Starts True, so events raised during InitializeComponent and the first Reset are ignored
    ''' until Reset clears it.
    ''' </summary>
    Private m_Frozen As Boolean = True

    Public Sub New( _
        ByVal container As IPropertiesEditorContainer, _
        ByVal c As OrbitTrapController _
    )

        MyBase.New()

        InitializeComponent()

        Reset(container, c)
    End Sub

    Private Sub HandleDispose()

        m_MyObjects = Nothing
    End Sub

    Private Sub Reset( _
        ByVal container As IPropertiesEditorContainer, _
        ByVal item As OrbitTrapController _
    )

        ' Recorded before UpdateForDisplay changes Me.Size.
        m_ControlSize = Me.Size

        m_Container = container
        m_Controller = item

        gbMain.Text = "Orbit Trap Controller"

        Reset()
    End Sub

    Private Sub Reset()

        ' Frozen so that SelectedIndexChanged, raised while the list is rebuilt, does not start
        ' Synchronize and its replace prompt.
        m_Frozen = True

        ResetItemSelectorCombobox()
        controller.Reset(m_Controller)

        UpdateForDisplay()

        m_Frozen = False

        ' Called after unfreezing, because UpdateEnabled does nothing while frozen.
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Anchors the child to top-left for a moment so that resizing this control does not stretch
    ''' it. It then sets this control to the child's width and to the child's height plus its top
    ''' offset, and restores full anchoring. For example, a child at Y=20 with height 300 gives a
    ''' height of 320.
    ''' </summary>
    Public Sub UpdateForDisplay()

        Dim loc As System.Drawing.Point = controller.Location

        controller.Anchor = AnchorStyles.Top Or AnchorStyles.Left

        controller.CodeView(m_Container.CodeViewActive())

        Dim newSize As System.Drawing.Size = controller.Size
        newSize.Height += loc.Y

        Me.Size = newSize

        controller.Location = loc

        controller.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
    End Sub

    Private Sub ResetItemSelectorCombobox()

        cboController.Items.Clear()
        cboController.Items.AddRange(m_BuiltInObjects.ToArray())
        cboController.Items.AddRange(m_MyObjects.ToArray())

        ' LookupCurrentIndex gives -1 when the edited controller is in neither array, which leaves
        ' nothing selected.
        cboController.SelectedIndex = LookupCurrentIndex()

        ResetSyncControls()
    End Sub

    Private Sub ResetSyncControls()
        ResetSyncControls(Synchronized(cboController.SelectedIndex))
    End Sub

    Private Sub ResetSyncControls(ByVal isSynchronized As Boolean)

        If m_Synchronized <> isSynchronized Then
            If isSynchronized Then
                lblInSync.Text = "Yes"
                cmdSynchronize.Enabled = False
            Else
                lblInSync.Text = "No"
                ' The button is enabled only when the edited controller matches a list entry.
                cmdSynchronize.Enabled = (LookupCurrentIndex() >= 0)
            End If

            m_Synchronized = isSynchronized
        End If
    End Sub

    Private Function LookupCurrentIndex() As Integer
        Return LookupIndex(m_Controller)
    End Function

    ''' <summary>
    ''' Built-in entries are searched first. A user entry's index is offset by the built-in count,
    ''' so with 5 built-ins, user index 2 becomes 7. The result is -1 when the controller is in
    ''' neither array.
    ''' </summary>
    Private Function LookupIndex( _
        ByVal item As OrbitTrapController _
    ) As Integer

        Dim builtInItems As Integer = m_BuiltInObjects.Count

        Dim index As Integer = m_BuiltInObjects.LookupIndex(item)
        If index >= 0 Then Return index

        index = m_MyObjects.LookupIndex(item)
        If index >= 0 Then Return builtInItems + index

        Return -1
    End Function

    ''' <summary>
    ''' The inverse of LookupIndex: with 5 built-ins, index 7 returns user item 2, and a negative
    ''' index returns Nothing.
    ''' </summary>
    Private Function LookupController( _
        ByVal index As Integer _
    ) As OrbitTrapController

        Dim builtInItems As Integer = m_BuiltInObjects.Count

        If index < 0 Then
            Return Nothing
        ElseIf index < builtInItems Then
            Return m_BuiltInObjects.Item(index)
        Else
            Return m_MyObjects.Item(index - builtInItems)
        End If
    End Function

    Private Function Synchronized( _
        ByVal index As Integer _
    ) As Boolean

        Dim item As OrbitTrapController = LookupController(index)

        ' An index that maps to no controller counts as synchronized.
        Return item Is Nothing OrElse m_Controller.Equals(item, False)
    End Function

    ''' <summary>
    ''' Compares the edited controller with the selected saved one and shows the result. It pulls
    ''' the control's current data first, so unapplied edits are included.
    ''' </summary>
    Private Sub CheckInstructions()

        UpdateData()

        Dim index As Integer = cboController.SelectedIndex
        Dim itemName As String = cboController.Text

        Dim compare As OrbitTrapController = LookupController(index)
        If Not compare Is Nothing Then

            Dim procEquals As ProcessingInstructions = m_Controller.Instructions
            Dim programEquals As Boolean = m_Controller.BuiltinPropertiesEqual(compare)
            Dim instructionsEquals As Boolean = procEquals.Equals(compare.Instructions, False)

            Dim message As String = _
                String.Format("Compare to saved program {0}:", itemName) & ControlChars.NewLine
            If programEquals Then
                message += "- Built-in properties match." & ControlChars.NewLine
            Else
                message += "- Built-in properties do not match." & ControlChars.NewLine
            End If
            If instructionsEquals Then
                message += "- Instructions match."
            Else
                ' The narrower properties check runs only when the instructions differ.
                message += "- Instructions do not match." & ControlChars.NewLine

                Dim propsEquals As Boolean = procEquals.ProgramPropertiesMatch(compare.Instructions)
                If propsEquals Then
                    message += "- Properties instructions match."
                Else
                    message += "- Properties instructions do not match."
                End If
            End If
            MessageBox.Show(message)
        Else
            MessageBox.Show("Saved program not found.")
        End If
    End Sub

    Private Sub lblInSync_MouseDown( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs _
    ) Handles lblInSync.MouseDown

        ' Runs only on a right click while Shift alone is held.
        If (e.Button = Windows.Forms.MouseButtons.Right) AndAlso (System.Windows.Forms.Control.ModifierKeys = Keys.Shift) Then

            CheckInstructions()
        End If
    End Sub

    Private Sub UpdateData()
        controller.UpdateData()
    End Sub

    ''' <summary>
    ''' UpdateLabel and UpdateChildren both stay silent while frozen, so requests made by code do
    ''' not reach the container.
    ''' </summary>
    Private Sub UpdateLabel()

        If (Not m_Frozen) Then

            m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.UpdateLabel)
        End If
    End Sub

    Private Sub UpdateChildren()

        If (Not m_Frozen) Then

            m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.UpdateChildren)
        End If
    End Sub

    Private Sub UpdateEnabled()

        If Not m_Frozen Then
            UpdateData()
            UpdateLabel()
        End If
    End Sub

    ''' <summary>
    ''' Loads the saved controller into the child while frozen, so the child's Changed event does
    ''' not mark it out of sync. It then marks the state as synchronized. After unfreezing, it
    ''' pushes the data and notifies the container.
    ''' </summary>
    Private Sub UpdateController(ByVal item As OrbitTrapController)

        If (Not m_Frozen) Then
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

    ''' <summary>
    ''' Index -1 gives False, so no selection is treated like a built-in entry.
    ''' </summary>
    Private Function IsMyController(ByVal index As Integer) As Boolean

        Return index >= m_BuiltInObjects.Count
    End Function

    ''' <summary>
    ''' The dialog receives the current title and whether the selection is a user entry. Save As
    ''' appends a clone to the user array. A plain save copies the edited controller into the
    ''' selected entry. Both paths save the user array, which raises Saved.
    ''' </summary>
    Private Sub HandleSave()
        Dim index As Integer = cboController.SelectedIndex
        Dim saveDialog As New SaveDialog(m_Controller.Title, IsMyController(index))

        If (saveDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
            UpdateData()

            If saveDialog.SaveAs Then
                If index >= 0 Then

                    ' A new Id is given only when the edited controller matched a list entry, so
                    ' the new copy does not share that entry's Id.
                    m_Controller.Id = System.Guid.NewGuid()
                End If
                m_Controller.Title = saveDialog.Title

                Dim controller As OrbitTrapController = m_Controller.Clone(False)
                m_MyObjects.Add(controller)

                ' Save raises Saved, which rebuilds the combo box so it includes the new entry.
                m_MyObjects.Save()

                UpdateLabel()
            Else
                m_Controller.Title = saveDialog.Title

                Dim item As OrbitTrapController = LookupController(index)

                item.Copy(m_Controller, False)

                m_MyObjects.Save()
            End If
        End If

        saveDialog.Dispose()
    End Sub

    ''' <summary>
    ''' Handles both the combo box and the button. From the combo box, an out-of-sync controller
    ''' needs confirmation, and No restores the previous selection. From the button, holding Shift
    ''' first sets PreserveOptionSettings, then the entry is loaded.
    ''' </summary>
    Private Sub Synchronize( _
        ByVal sender As Object, _
        ByVal e As EventArgs _
    ) Handles cboController.SelectedIndexChanged, _
        cmdSynchronize.Click

        If Not m_Frozen Then
            Dim index As Integer = cboController.SelectedIndex

            If index >= 0 Then
                If sender Is cboController Then
                    If Not Me.m_Synchronized Then
                        Select Case MessageBox.Show( _
                            "This action will result in replacing the current program." & _
                            "  Any changes to the current program will be lost." & _
                            "  Do you want to continue?", _
                            "Reset Program", _
                            MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, _
                            MessageBoxDefaultButton.Button2 _
                        )
                            Case Windows.Forms.DialogResult.Yes
                                UpdateController(LookupController(index))

                            Case Windows.Forms.DialogResult.No
                                ' Frozen so that restoring the selection does not run this handler
                                ' again.
                                m_Frozen = True

                                cboController.SelectedIndex = LookupCurrentIndex()

                                m_Frozen = False
                        End Select
                    Else
                        UpdateController(LookupController(index))
                    End If
                Else
                    If System.Windows.Forms.Control.ModifierKeys = Keys.Shift Then
                        PreserveOptions()
                    End If

                    UpdateController(LookupController(index))
                End If
            End If
        End If
    End Sub

    Private Sub PreserveOptions()
        m_Controller.Instructions.Properties.PreserveOptionSettings = True
    End Sub

    ''' <summary>
    ''' An edit in the child marks the controller out of sync. Freezing keeps the label change from
    ''' starting other handlers.
    ''' </summary>
    Private Sub controller_Changed() Handles controller.Changed

        If (Not m_Frozen) Then
            m_Frozen = True

            ResetSyncControls(False)

            m_Frozen = False
        End If
    End Sub

    Private Sub controller_ChildrenChanged() Handles controller.ChildrenChanged

        If (Not m_Frozen) Then

            UpdateData()

            UpdateChildren()
        End If
    End Sub

    ''' <summary>
    ''' Frozen while the new Id and title go to the child and the list is rebuilt, so the rebuilt
    ''' selection does not start Synchronize.
    ''' </summary>
    Private Sub MyObjects_Saved( _
        ByVal sender As Object, _
        ByVal e As EventArgs _
    ) Handles m_MyObjects.Saved

        m_Frozen = True

        controller.UpdateIdentification(m_Controller.Id, m_Controller.Title)

        controller.UpdateData()

        ResetItemSelectorCombobox()

        m_Frozen = False
    End Sub

    Private Function IPropertiesEditor_Control() As Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    ''' <summary>
    ''' Returns the size recorded in Reset, not the size after UpdateForDisplay.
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

            ' Reset clears the instruction properties, then pushes the data and asks the container
            ' to update its children.
            Case IPropertiesEditor.CommandType.Reset
                ResetProperties()

                UpdateData()
                UpdateChildren()
        End Select
    End Sub
End Class
End Namespace
