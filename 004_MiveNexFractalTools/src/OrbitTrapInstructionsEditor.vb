' A Windows Forms control for editing one orbit trap's instructions. A combo box lists the
' built-in traps first and the user's traps after them, and the control tracks whether the edited
' trap still matches the selected entry. The user can reload the trap from that entry or save it
' back. Edits flow from the child control ot through UpdateData into m_OrbitTrapInstructions, and
' the container is then asked to refresh labels. While the code changes controls itself, it sets
' m_Frozen so that the event handlers and container requests triggered by those changes do
' nothing, then clears it.
Imports System.ComponentModel
Imports System.Windows.Forms

Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

    Public Class OrbitTrapInstructionsEditor
        Inherits UserControl
        Implements IPropertiesEditor

        ''' <summary>
        ''' Declared WithEvents so that the list's Saved event reaches MyObjects_Saved, which
        ''' rebuilds the combo box after the user list is saved.
        ''' </summary>
        Private WithEvents m_MyObjects As OrbitTrapInstructionsArray = OrbitTrapInstructionsArray.MyOrbitTraps
        Private m_BuiltInObjects As OrbitTrapInstructionsArray = OrbitTrapInstructionsArray.BuiltInOrbitTraps

        Private m_Container As IPropertiesEditorContainer
        Private m_OrbitTrapInstructions As OrbitTrapInstructions
        ''' <summary>
        ''' Caches the in-sync state last shown, so ResetSyncControls only touches the label and
        ''' button when the state actually changes.
        ''' </summary>
        Private m_Synchronized As Boolean = False
        Private m_ControlSize As Size
        ''' <summary>
        ''' Starts True so that events raised while the constructor builds the control are ignored
        ''' until Reset clears the flag.
        ''' </summary>
        Private m_Frozen As Boolean = True

        Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal trap As OrbitTrapInstructions)
            '  This call is required by the Windows Form Designer.
            InitializeComponent()

            '  Add any initialization after the InitializeComponent() call.
            Reset(container, trap)
        End Sub

        Private Sub HandleDispose()
            m_MyObjects = Nothing
        End Sub

        Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal trap As OrbitTrapInstructions)
            ' Captured before UpdateForDisplay resizes the control; ControlSize reports this
            ' value, not the current size.
            m_ControlSize = Me.Size
            m_Container = container
            m_OrbitTrapInstructions = trap
            gbMain.Text = "Orbit Trap"
            Reset()
        End Sub

        Private Sub Reset()
            ' Order matters: freeze, fill the combo box, load ot, resize, unfreeze, and only then
            ' let UpdateEnabled push data and request a label update.
            m_Frozen = True
            ResetItemSelectorCombobox()
            ot.Reset(m_OrbitTrapInstructions)
            UpdateForDisplay()
            m_Frozen = False
            UpdateEnabled()
        End Sub

        Public Sub UpdateForDisplay()
            With ot
                Dim p As Point = .Location
                ' Anchoring is narrowed to Top|Left so that resizing Me does not stretch ot; Me's
                ' height becomes ot's height plus its top offset (ot at Y=20 with height 300 gives
                ' 320), and full anchoring is then restored.
                .Anchor = AnchorStyles.Top Or AnchorStyles.Left
                .CodeView(m_Container.CodeViewActive)
                Dim z As Size = .Size
                z.Height += p.Y
                Me.Size = z
                .Location = p
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            End With
        End Sub

        Private Sub ResetItemSelectorCombobox()
            cboOrbitTrap.Items.Clear()
            cboOrbitTrap.Items.AddRange(m_BuiltInObjects.ToArray)
            cboOrbitTrap.Items.AddRange(m_MyObjects.ToArray)
            ' Gives -1 when the current trap is in neither list; the SelectedIndexChanged this
            ' raises is ignored because both callers freeze first.
            cboOrbitTrap.SelectedIndex = LookupCurrentIndex()
            ResetSyncControls()
        End Sub

        Private Sub ResetSyncControls()
            ResetSyncControls(Synchronized(cboOrbitTrap.SelectedIndex))
        End Sub

        Private Sub ResetSyncControls(ByVal isSynchronized As Boolean)
            If (m_Synchronized <> isSynchronized) Then
                If (isSynchronized) Then
                    lblInSync.Text = "Yes"
                    cmdSynchronize.Enabled = False
                Else
                    lblInSync.Text = "No"
                    ' Synchronize is only offered when the current trap is found in one of the
                    ' lists.
                    cmdSynchronize.Enabled = (LookupCurrentIndex() >= 0)
                End If
                m_Synchronized = isSynchronized
            End If
        End Sub

        Private Function LookupCurrentIndex() As Integer
            Return LookupIndex(m_OrbitTrapInstructions)
        End Function

        ''' <summary>
        ''' Maps a trap to its combo position, with built-ins first; with 3 built-ins, a trap at
        ''' user position 1 gives 4, and a trap in neither list gives -1.
        ''' </summary>
        Private Function LookupIndex(ByVal trap As OrbitTrapInstructions) As Integer
            Dim builtInCount As Integer = m_BuiltInObjects.Count

            Dim i As Integer = m_BuiltInObjects.LookupIndex(trap)
            If (i >= 0) Then
                Return i
            End If

            i = m_MyObjects.LookupIndex(trap)
            If (i >= 0) Then Return builtInCount + i
            Return -1
        End Function

        Private Function LookupOrbitTrap(ByVal index As Integer) As OrbitTrapInstructions
            Dim builtInCount As Integer = m_BuiltInObjects.Count
            ' Inverse of LookupIndex: with 3 built-ins, index 4 returns m_MyObjects.Item(1), and a
            ' negative index returns Nothing.
            If (index < 0) Then Return Nothing
            If (index < builtInCount) Then
                Return m_BuiltInObjects.Item(index)
            End If
            Return m_MyObjects.Item(index - builtInCount)
        End Function

        Private Function Synchronized(ByVal index As Integer) As Boolean
            Dim eq As OrbitTrapInstructions = LookupOrbitTrap(index)
            ' No selection counts as synchronized; otherwise the edited trap is compared with the
            ' selected entry.
            Return (eq Is Nothing OrElse m_OrbitTrapInstructions.Equals(eq, False))
        End Function

        Private Sub CheckInstructions()
            Dim instrEqual As Boolean
            Dim propEqual As Boolean

            ' Pulls the current edits out of ot first, so the comparison reflects what is on
            ' screen.
            UpdateData()

            Dim cboIndex As Integer = cboOrbitTrap.SelectedIndex
            Dim progTitle As String = cboOrbitTrap.Text

            Dim otc As OrbitTrapInstructions
            otc = LookupOrbitTrap(cboIndex)
            If Not (otc Is Nothing) Then
                Dim pi As ProcessingInstructions = m_OrbitTrapInstructions.Instructions

                propEqual = m_OrbitTrapInstructions.BuiltinPropertiesEqual(otc)
                instrEqual = pi.Equals(otc.Instructions, False)

                Dim msg As String
                msg = String.Format("Compare to saved program {0}:", progTitle) + vbCrLf

                If propEqual Then
                    msg += "- Built-in properties match." + vbCrLf
                Else
                    msg += "- Built-in properties do not match." + vbCrLf
                End If

                If instrEqual Then
                    msg += "- Instructions match."
                Else
                    msg += "- Instructions do not match." + vbCrLf

                    If (pi.ProgramPropertiesMatch(otc.Instructions)) Then
                        msg += "- Properties instructions match."
                    Else
                        msg += "- Properties instructions do not match."
                    End If
                End If

                MessageBox.Show(msg)
            Else
                MessageBox.Show("Saved program not found.")
            End If
        End Sub

        Private Sub lblInSync_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblInSync.MouseDown
            ' Only reachable by Shift plus right-click on the in-sync label.
            If (e.Button = MouseButtons.Right AndAlso System.Windows.Forms.Control.ModifierKeys = Keys.Shift) Then
                CheckInstructions()
            End If
        End Sub

        Private Sub UpdateData()
            ot.UpdateData()
        End Sub

        Private Sub UpdateLabel()
            ' Suppresses container requests while the control is updating itself.
            If (m_Frozen = False) Then
                m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.UpdateLabel)
            End If
        End Sub

        Private Sub UpdateChildren()
            If (m_Frozen = False) Then
                m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.UpdateChildLabels)
            End If
        End Sub

        Private Sub UpdateEnabled()
            If (m_Frozen = False) Then
                UpdateData()
                UpdateLabel()
            End If
        End Sub

        ''' <summary>
        ''' Freezing while ot loads the new trap stops ot_Changed from marking it out of sync; sync
        ''' is then set explicitly, and data, label and child labels are refreshed after unfreezing.
        ''' </summary>
        Private Sub UpdateOrbitTrap(ByVal eq As OrbitTrapInstructions)
            If (m_Frozen = False) Then
                m_Frozen = True
                ot.UpdateOrbitTrap(eq)
                ResetSyncControls(True)
                m_Frozen = False
                UpdateEnabled()
                UpdateChildren()
            End If
        End Sub


        Private Sub ResetProperties()
            Me.m_OrbitTrapInstructions.Instructions.ResetProperties()
        End Sub

        Private Function IsMyOrbitTrap(ByVal index As Integer) As Boolean
            Return (index >= m_BuiltInObjects.Count)
        End Function

        Private Sub HandleSave()
            Dim sd As SaveDialog
            Dim index As Integer = cboOrbitTrap.SelectedIndex
            ' An index of -1 also counts as not a user trap, because -1 is below the built-in
            ' count.
            sd = New SaveDialog(m_OrbitTrapInstructions.Title, IsMyOrbitTrap(index))

            If (sd.ShowDialog(Me) = DialogResult.OK) Then
                UpdateData()
                ' Save As gives the trap a new Id when an entry was selected, so the clone added
                ' to the user list does not share an Id with that entry.
                If (sd.SaveAs) Then
                    If (index >= 0) Then
                        ' Replace id of orbit trap data with a new one only if trying to save as orbit trap already being edited.
                        m_OrbitTrapInstructions.Id = System.Guid.NewGuid
                    End If
                    m_OrbitTrapInstructions.Title = sd.Title
                    Dim m As OrbitTrapInstructions = m_OrbitTrapInstructions.Clone(False)
                    m_MyObjects.Add(m)
                    ' Saving raises Saved, and MyObjects_Saved then rebuilds the combo box to
                    ' include the new entry.
                    m_MyObjects.Save()
                    UpdateLabel()
                Else
                    m_OrbitTrapInstructions.Title = sd.Title
                    ' Overwrites the selected entry in place with the edited trap, then saves the
                    ' user list.
                    Dim eq As OrbitTrapInstructions = LookupOrbitTrap(index)
                    eq.Copy(m_OrbitTrapInstructions, False)
                    m_MyObjects.Save()
                End If
            End If

            ' Disposed whether or not the dialog was confirmed.
            sd.Dispose()
        End Sub

        Private Sub Synchronize(ByVal sender As Object, ByVal e As EventArgs) Handles cboOrbitTrap.SelectedIndexChanged, cmdSynchronize.Click
            ' Shared by combo-box selection and the Synchronize button; the sender tells them
            ' apart.
            If (m_Frozen = False) Then
                Dim index As Integer = cboOrbitTrap.SelectedIndex
                If (index >= 0) Then
                    If (sender Is cboOrbitTrap) Then
                        ' Unsaved edits would be lost, so the user is asked first; the default
                        ' button is No.
                        If (m_Synchronized = False) Then
                            Dim msg As String = "This action will result in replacing the current program.  " _
                                + "Any changes to the current program will be lost.  " _
                                + "Do you want to continue?"
                            Dim mbr As DialogResult
                            mbr = MessageBox.Show(msg, "Reset Program", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                            Select Case (mbr)
                                Case DialogResult.Yes
                                    UpdateOrbitTrap(LookupOrbitTrap(index))
                                Case DialogResult.No
                                    ' Restoring the previous selection under freeze keeps this
                                    ' handler from running again.
                                    m_Frozen = True
                                    cboOrbitTrap.SelectedIndex = LookupCurrentIndex()
                                    m_Frozen = False
                                Case Else
                            End Select
                        Else
                            UpdateOrbitTrap(LookupOrbitTrap(index))
                        End If
                    Else
                        ' Shift-clicking Synchronize sets PreserveOptionSettings on the current
                        ' instructions before the saved trap is loaded over them.
                        If (System.Windows.Forms.Control.ModifierKeys = Keys.Shift) Then
                            PreserveOptions()
                        End If
                        UpdateOrbitTrap(LookupOrbitTrap(index))
                    End If
                End If
            End If
        End Sub

        Private Sub PreserveOptions()
            m_OrbitTrapInstructions.Instructions.Properties.PreserveOptionSettings = True
        End Sub

        Private Sub ot_Changed() Handles ot.Changed
            If (m_Frozen = False) Then
                m_Frozen = True
                ' Any edit made in ot marks the trap as out of sync with the selected entry.
                ResetSyncControls(False)
                m_Frozen = False
            End If
        End Sub

        Private Sub ot_ChildrenChanged() Handles ot.ChildrenChanged
            If (m_Frozen = False) Then
                ' Child changes are pulled into the data before the container refreshes child
                ' labels.
                UpdateData()
                UpdateChildren()
            End If
        End Sub

        Private Sub MyObjects_Saved(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_MyObjects.Saved
            ' Runs after any save of the user list; it refreshes ot's id and title and rebuilds
            ' the combo box under freeze.
            m_Frozen = True
            ot.UpdateIdentification(m_OrbitTrapInstructions.Id, m_OrbitTrapInstructions.Title)
            ot.UpdateData()
            ResetItemSelectorCombobox()
            m_Frozen = False
        End Sub

        ' Implementation of IPropertiesEditor
        Private Function Control() As System.Windows.Forms.Control Implements MiveNex.Utilities.IPropertiesEditor.Control
            Control = Me
        End Function

        Private Function ControlSize() As System.Drawing.Size Implements MiveNex.Utilities.IPropertiesEditor.ControlSize
            ' The size captured at Reset, before UpdateForDisplay changed it.
            ControlSize = m_ControlSize
        End Function

        Private Sub IPropertiesEditor_UpdateData() Implements MiveNex.Utilities.IPropertiesEditor.UpdateData
            UpdateData()
        End Sub

        Private Sub HandleCommand(ByVal command As MiveNex.Utilities.IPropertiesEditor.CommandType) Implements MiveNex.Utilities.IPropertiesEditor.HandleCommand
            Select Case (command)
                Case IPropertiesEditor.CommandType.Save
                    HandleSave()
                Case IPropertiesEditor.CommandType.ResetProperties
                    ' After resetting the instruction properties, the data is pulled and child
                    ' labels are refreshed; other commands are ignored.
                    ResetProperties()
                    UpdateData()
                    UpdateChildren()
                Case Else
            End Select
        End Sub

    End Class

End Namespace
