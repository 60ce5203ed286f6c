' Lets the user pick a saved master controller from a combo box, load it into the embedded
' controller control, and see whether the edited controller still matches the saved one. The combo
' box lists the built-in controllers first and the user's controllers after them, so one combined
' index addresses both collections. m_Frozen is a re-entrancy guard: while it is True, event
' handlers and container service requests do nothing, so changes made by code to the combo box or
' the child control cause no prompts or label updates. The container calls in through
' IPropertiesEditor. Its Save command writes to the user collection, whose Saved event then
' rebuilds the list.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Geometry
Imports MiveNex.ImageTools

Namespace MiveNex.FractalTools

    ''' <summary>
    ''' A class that encapsules all of the controls and data necessary to 
    ''' describe the generation of a master controller (image decision map),
    ''' with a GUI to create and edit the controller.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class OrbitalMasterControllerEditor
        Implements IPropertiesEditor

        ''' <summary>
        ''' Declared WithEvents so that MyObjects_Saved runs whenever this collection saves. Combo
        ''' indices at or past the built-in count address this collection.
        ''' </summary>
        Private WithEvents m_MyObjects As OrbitalMasterControllerArray
        ''' <summary>
        ''' Built-in controllers take combo indices 0 to Count-1.
        ''' </summary>
        Private m_BuiltInObjects As OrbitalMasterControllerArray

        Private m_Container As IPropertiesEditorContainer
        Private m_OrbitalMasterController As OrbitalMasterController

        ''' <summary>
        ''' Cached in-sync state. ResetSyncControls changes the label and button only when the new
        ''' state differs from this value.
        ''' </summary>
        Private m_Synchronized As Boolean

        ''' <summary>
        ''' Size recorded in Reset before UpdateForDisplay resizes the editor. ControlSize returns
        ''' this value.
        ''' </summary>
        Private m_ControlSize As Size

        Private m_Frozen As Boolean

        Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal controller As OrbitalMasterController)
            m_MyObjects = OrbitalMasterControllerArray.MyControllers
            m_BuiltInObjects = OrbitalMasterControllerArray.BuiltInControllers

            m_Synchronized = False
            ' Starts frozen, so events raised while the designer builds the controls and while
            ' Reset fills them are ignored.
            m_Frozen = True

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call
            Reset(container, controller)
        End Sub

        Private Sub HandleDispose()

            ' Assigning to a WithEvents field also detaches the Saved handler from the collection
            ' it held.
            m_MyObjects = Nothing

        End Sub

        Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal ex As OrbitalMasterController)
            ' Taken before Reset() calls UpdateForDisplay, so it records the size from before that
            ' resize.
            m_ControlSize = Me.Size

            m_Container = container
            m_OrbitalMasterController = ex

            gbMain.Text = "Orbital Master Controller"

            Reset()
        End Sub

        ''' <summary>
        ''' The combo box is filled while frozen, so setting SelectedIndex does not trigger
        ''' Synchronize. Unfreezing comes before UpdateEnabled so that its data push and label
        ''' request actually run.
        ''' </summary>
        Private Sub Reset()
            m_Frozen = True

            ResetItemSelectorCombobox()
            controller.Reset(m_OrbitalMasterController)

            UpdateForDisplay()
            m_Frozen = False
            UpdateEnabled()
        End Sub
        ''' <summary>
        ''' The child is anchored top-left while the editor resizes, so it is not stretched. The new
        ''' height is the child's height plus its top offset: a child at Y=24 with height 300 gives
        ''' an editor height of 324. The full anchoring is then restored so the child follows later
        ''' resizes.
        ''' </summary>
        Public Sub UpdateForDisplay()
            Dim loc As Point = controller.Location
            controller.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            ' Switching code view can change the child's size, so the child is measured only after
            ' this call.
            controller.CodeView(m_Container.CodeViewActive)

            Dim sz As Size = controller.Size
            sz.Height += loc.Y
            Me.Size = sz

            controller.Location = loc
            controller.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        End Sub

        Private Sub ResetItemSelectorCombobox()
            cboController.Items.Clear()
            cboController.Items.AddRange(m_BuiltInObjects.ToArray)
            cboController.Items.AddRange(m_MyObjects.ToArray)
            ' The index is -1 when the current controller is in neither list, which leaves nothing
            ' selected.
            cboController.SelectedIndex = LookupCurrentIndex()

            ResetSyncControls()
        End Sub
        Private Sub ResetSyncControls()
            ' With no selection, LookupController returns Nothing and Synchronized reports True.
            ResetSyncControls(Synchronized(cboController.SelectedIndex))
        End Sub
        Private Sub ResetSyncControls(ByVal inSync As Boolean)
            If m_Synchronized <> inSync Then
                If inSync Then
                    lblInSync.Text = "Yes"
                    cmdSynchronize.Enabled = False
                Else
                    lblInSync.Text = "No"
                    ' The Synchronize button is enabled only when the current controller is found
                    ' in one of the lists.
                    cmdSynchronize.Enabled = LookupCurrentIndex() >= 0
                End If
                m_Synchronized = inSync
            End If
        End Sub
        Private Function LookupCurrentIndex() As Integer
            Return LookupIndex(m_OrbitalMasterController)
        End Function
        ''' <summary>
        ''' Converts a controller into a combined combo index. Built-in controllers are searched
        ''' first, and a hit in the user list is offset by the built-in count. With 5 built-ins,
        ''' user item 2 maps to index 7. The result is -1 if the controller is in neither list.
        ''' </summary>
        Private Function LookupIndex(ByVal equation As OrbitalMasterController) As Integer
            Dim bi As Integer = m_BuiltInObjects.Count

            Dim lookup As Integer = m_BuiltInObjects.LookupIndex(equation)
            If lookup >= 0 Then
                Return lookup
            End If

            lookup = m_MyObjects.LookupIndex(equation)
            If lookup >= 0 Then
                Return bi + lookup
            End If

            Return -1
        End Function
        ''' <summary>
        ''' Inverse of LookupIndex: with 5 built-ins, index 7 returns user item 2. A negative index
        ''' returns Nothing.
        ''' </summary>
        Private Function LookupController(ByVal index As Integer) As OrbitalMasterController
            Dim bi As Integer = m_BuiltInObjects.Count

            If index < 0 Then
                Return Nothing
            ElseIf index < bi Then
                Return m_BuiltInObjects.Item(index)
            Else
                Return m_MyObjects.Item(index - bi)
            End If
        End Function
        Private Function Synchronized(ByVal index As Integer) As Boolean
            Dim nd As OrbitalMasterController = LookupController(index)
            ' True when nothing is selected or when the current controller equals the selected
            ' saved one under Equals(nd, False).
            Return nd Is Nothing OrElse m_OrbitalMasterController.Equals(nd, False)
        End Function
        Private Sub CheckInstructions()
            ' Child edits are pushed first, so the comparison sees the latest values.
            UpdateData()

            Dim idx As Integer = cboController.SelectedIndex
            Dim programName As String = cboController.Text
            Dim ifs As OrbitalMasterController = LookupController(idx)

            If ifs IsNot Nothing Then
                Dim bcm As Boolean
                Dim instructionsmatch As Boolean

                Dim currentInstructions As ProcessingInstructions = m_OrbitalMasterController.Instructions
                bcm = m_OrbitalMasterController.BuiltinPropertiesEqual(ifs)
                instructionsmatch = currentInstructions.Equals(ifs.Instructions, False)

                Dim msg As String
                msg = String.Format("Compare to saved program {0}:", programName) & vbCrLf

                If bcm Then
                    msg &= "- Built-in properties match." & vbCrLf
                Else
                    msg &= "- Built-in properties do not match." & vbCrLf
                End If

                If instructionsmatch Then
                    msg &= "- Instructions match."
                Else
                    msg &= "- Instructions do not match." & vbCrLf

                    ' The program properties are compared only when the full instructions differ,
                    ' to narrow down where they differ.
                    Dim equalProperties As Boolean = currentInstructions.ProgramPropertiesMatch(ifs.Instructions)

                    If equalProperties Then
                        msg &= "- Properties instructions match."
                    Else
                        msg &= "- Properties instructions do not match."
                    End If

                End If

                MessageBox.Show(msg)

            Else
                MessageBox.Show("Saved program not found.")
            End If
        End Sub
        Private Sub lblInSync_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblInSync.MouseDown
            ' Hidden trigger: a right click on the in-sync label with Shift as the only modifier.
            If e.Button = Windows.Forms.MouseButtons.Right AndAlso Control.ModifierKeys = Keys.Shift Then
                CheckInstructions()
            End If
        End Sub

        Private Sub UpdateData()
            controller.UpdateData()
        End Sub
        Private Sub UpdateLabel()
            If Not m_Frozen Then
                m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.updateLabel)
            End If
        End Sub
        Private Sub UpdateChildren()
            If Not m_Frozen Then
                m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.updateChildren)
            End If
        End Sub
        ''' <summary>
        ''' Pushes child edits into the data and then asks the container to refresh the label.
        ''' </summary>
        Private Sub UpdateEnabled()
            If Not m_Frozen Then
                UpdateData()
                UpdateLabel()
            End If
        End Sub
        ''' <summary>
        ''' Loads eq while frozen, so the child's Changed event cannot mark the editor out of sync.
        ''' The state is then set to in sync, because the loaded program matches the selection. The
        ''' editor unfreezes before the data, label and children updates so that they run.
        ''' </summary>
        Private Sub UpdateController(ByVal eq As OrbitalMasterController)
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
            m_OrbitalMasterController.Instructions.ResetProperties()
        End Sub
        Private Function IsMyController(ByVal index As Integer) As Boolean
            ' An index of -1 returns False. Any index at or past the built-in count belongs to the
            ' user collection.
            Return index >= m_BuiltInObjects.Count
        End Function
        ''' <summary>
        ''' The dialog receives the current title and whether the selected entry is a user
        ''' controller. Saving either way triggers MyObjects_Saved, which rebuilds the combo box.
        ''' </summary>
        Private Sub HandleSave()
            Dim index As Integer = cboController.SelectedIndex

            Dim d As New SaveDialog(m_OrbitalMasterController.Title, IsMyController(index))

            If d.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                UpdateData()

                If d.SaveAs Then
                    ' When the current controller came from a list, it gets a new Id, so the added
                    ' entry does not share its identity with the stored one. An unlisted
                    ' controller keeps its Id.
                    If index >= 0 Then
                        m_OrbitalMasterController.Id = Guid.NewGuid()
                    End If

                    m_OrbitalMasterController.Title = d.Title

                    ' The collection receives a clone rather than the edited object itself.
                    Dim ex As OrbitalMasterController = m_OrbitalMasterController.Clone(False)

                    m_MyObjects.Add(ex)
                    m_MyObjects.Save()

                    UpdateLabel()
                Else
                    m_OrbitalMasterController.Title = d.Title

                    ' Overwrite branch: the stored entry at the selected combo index takes the
                    ' current controller's contents, and then the user collection is saved.
                    Dim ex As OrbitalMasterController = LookupController(index)
                    ex.Copy(m_OrbitalMasterController, False)

                    m_MyObjects.Save()
                End If
            End If

            ' The dialog is disposed whether or not the user confirmed.
            d.Dispose()
        End Sub
        ''' <summary>
        ''' Shared by the Synchronize button and combo selection changes. From the combo box, an
        ''' in-sync editor loads the choice silently. Otherwise the user must confirm, with No as
        ''' the default. On No, the selection reverts while frozen, so the revert does not re-enter
        ''' this handler.
        ''' </summary>
        Private Sub Synchronize(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSynchronize.Click, cboController.SelectedIndexChanged
            If Not m_Frozen Then
                Dim index As Integer = cboController.SelectedIndex

                If index >= 0 Then
                    If sender Is cboController Then
                        If m_Synchronized Then
                            UpdateController(LookupController(index))
                        Else
                            Select Case MessageBox.Show("This action will result in replacing the current program.  Any changes to the current program will be lost.  Do you want to continue?", "Reset Program", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                                Case Windows.Forms.DialogResult.Yes
                                    UpdateController(LookupController(index))

                                Case Windows.Forms.DialogResult.No
                                    m_Frozen = True
                                    cboController.SelectedIndex = LookupCurrentIndex()
                                    m_Frozen = False
                            End Select
                        End If
                    Else
                        ' Shift-clicking the button sets PreserveOptionSettings on the current
                        ' instructions before the reload.
                        If Control.ModifierKeys = Keys.Shift Then
                            PreserveOptions()
                        End If

                        UpdateController(LookupController(index))
                    End If
                End If
            End If
        End Sub
        Private Sub PreserveOptions()
            m_OrbitalMasterController.Instructions.Properties.PreserveOptionSettings = True
        End Sub

        ''' <summary>
        ''' Any edit in the child marks the editor out of sync. Freezing blocks re-entry while the
        ''' label and button change.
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
        ''' After a save, the new Id and title go to the child and the combo box is rebuilt. This
        ''' lets new or renamed entries appear and the current one be found and re-checked for sync.
        ''' It runs frozen, so the selection change and container requests are suppressed.
        ''' </summary>
        Private Sub MyObjects_Saved(ByVal sender As Object, ByVal e As EventArgs) Handles m_MyObjects.Saved
            m_Frozen = True
            controller.UpdateIdentification(m_OrbitalMasterController.Id, m_OrbitalMasterController.Title)
            controller.UpdateData()
            ResetItemSelectorCombobox()
            m_Frozen = False
        End Sub

#Region " IPropertiesEditor Implementation "

        Private Function RefControl() As Control Implements IPropertiesEditor.Control
            Return Me
        End Function
        Private Function RefControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
            Return m_ControlSize
        End Function

        Private Sub RefUpdateData() Implements IPropertiesEditor.UpdateData
            UpdateData()
        End Sub

        ''' <summary>
        ''' Only Save and ResetProperties are acted on. After properties are reset, the container is
        ''' asked to refresh the children.
        ''' </summary>
        Private Sub HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
            Select Case command
                Case IPropertiesEditor.CommandType.Save
                    HandleSave()

                Case IPropertiesEditor.CommandType.ResetProperties
                    ResetProperties()

                    UpdateData()
                    UpdateChildren()

            End Select
        End Sub
#End Region

    End Class

End Namespace
