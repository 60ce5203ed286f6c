' Provides an editor panel for one OrbitTrapMasterController. A combo box lists the built-in
' controllers followed by the user's saved ones, a label shows whether the current controller
' still matches the selected entry, and a child editor named controller displays and edits the
' current one. While m_Frozen is set, handlers raised by programmatic updates do nothing. Choosing
' an entry or pressing Synchronize loads that entry through UpdateController, and edits in the
' child mark the editor out of sync. Saving adds a clone to the user list or copies into the
' selected entry, and the list's Saved event rebuilds the combo.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class OrbitTrapMasterControllerEditor
    Implements IPropertiesEditor

    Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal controller As OrbitTrapMasterController)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        Reset(container, controller)
    End Sub

#Region "Local Class Variables"

    ''' <summary>
    ''' Declared WithEvents so saving the user list reaches MyObjects_Saved. In the combined combo
    ''' index, its entries come after all built-in entries.
    ''' </summary>
    Private WithEvents m_MyObjects As OrbitTrapMasterControllerArray = OrbitTrapMasterControllerArray.MyControllers()
    Private m_BuiltInObjects As OrbitTrapMasterControllerArray = OrbitTrapMasterControllerArray.BuiltInControllers()
    Private m_Container As IPropertiesEditorContainer
    Private m_OrbitTrapMasterController As OrbitTrapMasterController
    ''' <summary>
    ''' Holds the last state shown, so ResetSyncControls changes the label and button only when the
    ''' state changes.
    ''' </summary>
    Private m_Synchronized As Boolean = False
    Private m_ControlSize As System.Drawing.Size

    '********* When the form is set up and being updated, then don't trigger events
    Private m_Frozen As Boolean = True

#End Region

    Private Sub HandleDispose()
        ' Clearing a WithEvents field also unhooks its Saved handler from this editor.
        m_MyObjects = Nothing
    End Sub

    Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal ex As OrbitTrapMasterController)

        ' Captured before UpdateForDisplay resizes the editor, and returned unchanged by
        ' ControlSize.
        m_ControlSize = Me.Size
        m_Container = container
        m_OrbitTrapMasterController = ex

        gbMain.Text = "Orbit Trap Master Controller"
        Reset()

    End Sub

    Private Sub Reset()

        ' Setting SelectedIndex inside ResetItemSelectorCombobox raises SelectedIndexChanged, and
        ' the freeze keeps Synchronize from prompting or reloading then.
        m_Frozen = True

        ResetItemSelectorCombobox()
        controller.Reset(m_OrbitTrapMasterController)
        UpdateForDisplay()

        m_Frozen = False

        ' Runs after unfreezing, because UpdateEnabled does nothing while frozen.
        UpdateEnabled()

    End Sub

    ''' <summary>
    ''' Toggling code view changes the child's size, so the editor is resized to the child's height
    ''' plus its top offset. For example, a child at Y=30 with height 200 gives an editor height of
    ''' 230. The child is anchored top-left during the resize so it is not stretched, then anchored
    ''' on all four sides again.
    ''' </summary>
    Public Sub UpdateForDisplay()

        'now check to see if code show is active
        Dim locTop As System.Drawing.Point = controller.Location

        controller.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        controller.CodeView(m_Container.CodeViewActive())
        Dim sz As System.Drawing.Size = controller.Size
        sz.Height += locTop.Y
        Me.Size = sz
        controller.Location = locTop

        controller.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
    End Sub

    Private Sub ResetItemSelectorCombobox()
        cboController.Items.Clear()
        ' Built-ins are added first so combo positions match LookupIndex and LookupController.
        cboController.Items.AddRange(m_BuiltInObjects.ToArray())
        cboController.Items.AddRange(m_MyObjects.ToArray())

        ' This is -1 when the current controller is in neither list, which leaves nothing
        ' selected.
        cboController.SelectedIndex = LookupCurrentIndex()

        ResetSyncControls()
    End Sub

    Private Sub ResetSyncControls()
        ' With no selection (-1), Synchronized returns True.
        ResetSyncControls(Synchronized(cboController.SelectedIndex))
    End Sub

    Private Sub ResetSyncControls(ByVal synchronized As Boolean)
        If m_Synchronized <> synchronized Then
            If synchronized Then
                lblInSync.Text = "Yes"
                cmdSynchronize.Enabled = False
            Else
                lblInSync.Text = "No"
                ' Synchronize is enabled only when the current controller is found in one of the
                ' lists.
                cmdSynchronize.Enabled = (LookupCurrentIndex() >= 0)
            End If
            m_Synchronized = synchronized
        End If
    End Sub

    Private Function LookupCurrentIndex() As Integer
        Return LookupIndex(m_OrbitTrapMasterController)
    End Function

    ''' <summary>
    ''' Maps a controller to its combo position. With 5 built-ins, user entry 2 maps to 7.
    ''' </summary>
    Private Function LookupIndex(ByVal equation As OrbitTrapMasterController) As Integer

        Dim builtInCount As Integer = m_BuiltInObjects.Count
        Dim builtInIndex As Integer = m_BuiltInObjects.LookupIndex(equation)
        If builtInIndex >= 0 Then Return builtInIndex

        Dim myIndex As Integer = m_MyObjects.LookupIndex(equation)
        If myIndex >= 0 Then Return builtInCount + myIndex

        Return -1

    End Function

    ''' <summary>
    ''' This is the inverse of LookupIndex. With 5 built-ins, index 7 returns user entry 2, and a
    ''' negative index returns Nothing.
    ''' </summary>
    Private Function LookupController(ByVal index As Integer) As OrbitTrapMasterController

        Dim builtInCount As Integer = m_BuiltInObjects.Count
        If index < 0 Then
            Return Nothing
        ElseIf index < builtInCount Then
            Return m_BuiltInObjects(index)
        Else
            Return m_MyObjects(index - builtInCount)
        End If

    End Function


    Private Function Synchronized(ByVal index As Integer) As Boolean

        Dim oController As OrbitTrapMasterController = LookupController(index)
        ' No selection counts as in sync. Otherwise the current controller is compared with the
        ' selected entry using Equals(…, False).
        Return (oController Is Nothing OrElse m_OrbitTrapMasterController.Equals(oController, False))

    End Function

    ''' <summary>
    ''' Flushes the child's edits and then reports which parts differ from the selected saved entry.
    ''' The narrower properties-instructions check runs only when the full instructions differ.
    ''' </summary>
    Private Sub CheckInstructions()

        UpdateData()

        Dim index As Integer = cboController.SelectedIndex
        Dim name As String = cboController.Text
        Dim myController As OrbitTrapMasterController = LookupController(index)
        If myController IsNot Nothing Then
            Dim builtInMatch As Boolean
            Dim myInstructions As ProcessingInstructions = m_OrbitTrapMasterController.Instructions
            builtInMatch = m_OrbitTrapMasterController.BuiltinPropertiesEqual(myController)
            Dim instructionsMatch As Boolean = myInstructions.Equals(myController.Instructions, False)

            Dim msg As String = String.Format("Compare to saved program {0}:", name) & vbNewLine
            If builtInMatch Then
                msg &= "- Built-in properties match." & vbNewLine
            Else
                msg &= "- Built-in properties do not match." & vbNewLine
            End If
            If instructionsMatch Then
                msg &= "- Instructions match."
            Else
                msg &= "- Instructions do not match." & vbNewLine
                Dim propsMatch As Boolean = myInstructions.ProgramPropertiesMatch(myController.Instructions)
                If propsMatch Then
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

        ' Triggered only by a Shift+right-click on the sync label.
        If e.Button = MouseButtons.Right AndAlso (Control.ModifierKeys = Keys.Shift) Then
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


    ''' <summary>
    ''' Loads eq into the child while frozen, so the child's Changed event cannot mark it out of
    ''' sync. It then marks the editor in sync, flushes data and notifies the container.
    ''' </summary>
    Private Sub UpdateController(ByVal eq As OrbitTrapMasterController)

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

        m_OrbitTrapMasterController.Instructions.ResetProperties()

    End Sub

    Private Function IsMyController(ByVal index As Integer) As Boolean
        ' A selection of -1 gives False, so it counts as not a user entry.
        Return (index >= m_BuiltInObjects.Count)
    End Function

    Private Sub HandleSave()
        Dim nIndex As Integer = cboController.SelectedIndex

        Dim frm As New SaveDialog(m_OrbitTrapMasterController.Title, IsMyController(nIndex))
        If frm.ShowDialog(Me) = DialogResult.OK Then
            'Need to store all the data.
            UpdateData()
            If frm.SaveAs Then
                'save as 
                If nIndex >= 0 Then
                    ' A Save As taken from a listed entry gets a new Guid so the new copy does not
                    ' share an Id with the existing one. With no selection, the current Id is
                    ' kept.
                    m_OrbitTrapMasterController.Id = System.Guid.NewGuid()
                End If

                m_OrbitTrapMasterController.Title = frm.Title

                ' A clone is stored so later edits to the current controller do not alter the
                ' saved entry.
                Dim controller As OrbitTrapMasterController = m_OrbitTrapMasterController.Clone(False)

                m_MyObjects.Add(controller)
                ' Save raises Saved, which MyObjects_Saved handles by rebuilding the combo box.
                m_MyObjects.Save()

                'Note: this causes a refreshList which alters the selection.

                UpdateLabel()
            Else
                'replace
                m_OrbitTrapMasterController.Title = frm.Title
                Dim controller As OrbitTrapMasterController = LookupController(nIndex)
                ' In replace mode the current state is copied into the object at the selected
                ' position, and then the user list is saved.
                controller.Copy(m_OrbitTrapMasterController, False)

                m_MyObjects.Save()

            End If
        End If

        ' The dialog is disposed whether or not it was accepted.
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' One handler serves both the button and the combo box, and sender tells which one fired.
    ''' </summary>
    Private Sub Synchronize(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSynchronize.Click, cboController.SelectedIndexChanged

        If Not m_Frozen Then
            Dim index As Integer = cboController.SelectedIndex
            If index >= 0 Then
                'We need to check what event was fired.  If the control held down the shift key
                'then the change event will cause the options to be preserved.

                If sender Is cboController Then
                    'This is the change event

                    'Need to make sure the user wants to change.
                    If (m_Synchronized = False) Then
                        ' The prompt appears only when there are unsynchronized edits, and No is
                        ' the default button.
                        Select Case MessageBox.Show("This action will result in replacing the current program.  Any changes to the current program will be lost.  Do you want to continue?", _
                            "Reset Program", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                            Case DialogResult.Yes
                                UpdateController(LookupController(index))
                            Case DialogResult.No
                                ' Frozen so that restoring the previous selection does not
                                ' re-enter this handler.
                                m_Frozen = True
                                cboController.SelectedIndex = LookupCurrentIndex()
                                m_Frozen = False
                        End Select

                    Else
                        UpdateController(LookupController(index))
                    End If

                Else
                    'This is the click event

                    If Control.ModifierKeys = Keys.Shift Then
                        ' With Shift held, PreserveOptionSettings is set on the current
                        ' instructions before the selected entry is loaded.
                        PreserveOptions()
                    End If

                    UpdateController(LookupController(index))
                End If

            End If
        End If

    End Sub

    Private Sub PreserveOptions()
        m_OrbitTrapMasterController.Instructions.Properties.PreserveOptionSettings = True
    End Sub

    ''' <summary>
    ''' Any edit in the child marks the editor out of sync. The freeze covers the label and button
    ''' update.
    ''' </summary>
    Private Sub controller_Changed() Handles controller.Changed
        'This is raised when user makes a change or unlinks.
        If Not m_Frozen Then
            m_Frozen = True
            ResetSyncControls(False)
            m_Frozen = False
        End If
    End Sub

    Private Sub controller_ChildrenChanged() Handles controller.ChildrenChanged
        'This is raised when children of the control have changed.  All it does right now is update the data here.
        If Not m_Frozen Then
            UpdateData()
            UpdateChildren()
        End If
    End Sub

    ''' <summary>
    ''' After the user list is saved, the child receives the Id and Title that HandleSave may have
    ''' changed. The combo box is then rebuilt so the new entry appears and the selection follows
    ''' the current controller.
    ''' </summary>
    Private Sub MyObjects_Saved(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_MyObjects.Saved
        ' Frozen because rebuilding the combo box raises SelectedIndexChanged.
        m_Frozen = True
        controller.UpdateIdentification(m_OrbitTrapMasterController.Id, m_OrbitTrapMasterController.Title)
        'Also run update data to make sure everything information is up to date.
        controller.UpdateData()

        ResetItemSelectorCombobox()

        m_Frozen = False
    End Sub

    '*************************************************************
    '*************************************************************
    '*************************************************************
    'IPropertiesEditor implementation

#Region "IPropertiesEditor implementation"

    ''' <summary>
    ''' The editor is itself the control that hosts it.
    ''' </summary>
    Private Function ControlImpl() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function ControlSizeImpl() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub UpdateDataImpl() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub HandleCommandImpl(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand

        Select Case command
            Case IPropertiesEditor.CommandType.Save
                HandleSave()
            ' Reset clears the instruction properties of the current controller, flushes the
            ' child's data and asks the container to refresh its children.
            Case IPropertiesEditor.CommandType.Reset
                ResetProperties()
                UpdateData()
                UpdateChildren()
        End Select

    End Sub

#End Region

End Class
End Namespace
