' Edits an AlternateValue inside a properties-editor container, letting the user pick a saved
' program from a combo box that lists the built-in entries followed by the user's own entries, and
' showing whether the edited value still matches the selected entry. The editing itself is
' delegated to the child fdv, whose Changed and ChildrenChanged events either clear the sync
' indicator or forward updates to the container through ServiceRequest. The m_Frozen flag is
' raised around programmatic changes so that the event handlers they trigger do nothing. Saving
' writes to the user list, and that list's Saved event rebuilds the combo box.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Partial Public Class AlternateValueEditor
    Inherits System.Windows.Forms.UserControl
    Implements MiveNex.Utilities.IPropertiesEditor

    ''' <summary>
    ''' InitializeComponent must run before Reset, because Reset fills gbMain, fdv and the combo
    ''' box, which the designer creates.
    ''' </summary>
    Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal ex As AlternateValue)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Reset(container, ex)
    End Sub

#Region "Data Objects"
    ''' <summary>
    ''' Declared WithEvents so the list's Saved event reaches MyObjects_Saved. Both lists are loaded
    ''' by field initializers, which run before the constructor body.
    ''' </summary>
    Private WithEvents m_MyObjects As AlternateValueArray = AlternateValueArray.MyAlternateValues()
    Private m_BuiltInObjects As AlternateValueArray = AlternateValueArray.BuiltInAlternateValues()

    ''' <summary>
    ''' Setting a WithEvents field to Nothing also detaches its Saved handler.
    ''' </summary>
    Private Sub HandleDispose()
        m_MyObjects = Nothing
    End Sub
#End Region

#Region "Program Logic"
    Private m_Container As MiveNex.Utilities.IPropertiesEditorContainer
    Private m_AlternateValue As AlternateValue

    ''' <summary>
    ''' Cached sync state. ResetSyncControls only touches the label and the button when a new state
    ''' differs from this value.
    ''' </summary>
    Private m_Synchronized As Boolean = False
    ''' <summary>
    ''' Captured once in Reset and reported to the container through ControlSize.
    ''' </summary>
    Private m_ControlSize As Size  'Desired window size

    ''' <summary>
    ''' Starts True so that events raised while the designer builds the controls are ignored until
    ''' Reset finishes.
    ''' </summary>
    Private m_Frozen As Boolean = True

    ''' <summary>
    ''' The size is read before UpdateForDisplay resizes the control, so the container gets the size
    ''' it originally gave.
    ''' </summary>
    Private Sub Reset(ByVal container As MiveNex.Utilities.IPropertiesEditorContainer, ByVal data As AlternateValue)
        'Use whatever size the container gives us
        m_ControlSize = Me.Size

        'Data
        m_Container = container
        m_AlternateValue = data
        gbMain.Text = "Alternate Value"

        Reset()
    End Sub

    Private Sub Reset()
        ' The combo box and fdv are reloaded while frozen, so the SelectedIndexChanged and Changed
        ' handlers they trigger skip their logic. UpdateEnabled comes after unfreezing because it
        ' does nothing while frozen.
        m_Frozen = True     'Block event handlers 

        ResetItemSelectorCombobox()
        fdv.Reset(m_AlternateValue)
        UpdateForDisplay()

        m_Frozen = False

        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' The control's height becomes fdv's height plus fdv's top offset, and its width becomes fdv's
    ''' width; for example, fdv at Y=40 with a height of 300 gives a control height of 340.
    ''' </summary>
    Public Sub UpdateForDisplay()
        Dim pos As System.Drawing.Point

        'Let the child expand to cover any code
        pos = fdv.Location
        ' Anchoring only top-left keeps fdv from being stretched while this control is resized to
        ' fit it.
        fdv.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        fdv.CodeView(m_Container.CodeViewActive())
        Dim sz As Size = fdv.Size
        sz.Height += pos.Y
        Me.Size = sz
        fdv.Location = pos
        ' Restores anchoring on all sides so later container resizes stretch fdv again.
        fdv.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
    End Sub

    Private Sub ResetItemSelectorCombobox()
        cboAlternateValue.Items.Clear()
        ' Built-ins must come first: LookupIndex, LookupAlternateValue and IsMyAlternateValue all
        ' assume that combined order.
        cboAlternateValue.Items.AddRange(m_BuiltInObjects.ToArray())
        cboAlternateValue.Items.AddRange(m_MyObjects.ToArray())
        ' A value found in neither list yields -1, which clears the selection.
        cboAlternateValue.SelectedIndex = LookupCurrentIndex()
        ResetSyncControls()
    End Sub

    Private Sub ResetSyncControls()
        ResetSyncControls(Synchronized(cboAlternateValue.SelectedIndex))
    End Sub

    Private Sub ResetSyncControls(ByVal synchronized As Boolean)
        If m_Synchronized <> synchronized Then
            If synchronized Then
                lblInSync.Text = "Yes"
                cmdSynchronize.Enabled = False
            Else
                lblInSync.Text = "No"
                ' When out of sync, the button is enabled only if the current value exists in one
                ' of the lists.
                cmdSynchronize.Enabled = LookupCurrentIndex() >= 0
            End If
            m_Synchronized = synchronized
        End If
    End Sub

    Private Function LookupCurrentIndex() As Integer
        Return LookupIndex(m_AlternateValue)
    End Function

    ''' <summary>
    ''' Returns a combined combo index; with 5 built-ins and a match at user index 2, the result is
    ''' 7.
    ''' </summary>
    Private Function LookupIndex(ByVal value As AlternateValue) As Integer
        Dim sz1 As Integer = m_BuiltInObjects.Count
        Dim index As Integer

        index = m_BuiltInObjects.LookupIndex(value)
        If index >= 0 Then
            Return index
        End If

        index = m_MyObjects.LookupIndex(value)
        If index >= 0 Then
            Return sz1 + index
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Inverse of LookupIndex; with 5 built-ins, index 7 maps to user item 2, and any negative
    ''' index gives Nothing.
    ''' </summary>
    Private Function LookupAlternateValue(ByVal index As Integer) As AlternateValue
        Dim sz1 As Integer = m_BuiltInObjects.Count

        If index < 0 Then
            Return Nothing
        ElseIf index < sz1 Then
            Return m_BuiltInObjects.Item(index)
        Else
            Return m_MyObjects.Item(index - sz1)
        End If
    End Function

    Private Function Synchronized(ByVal index As Integer) As Boolean
        Dim en As AlternateValue

        en = LookupAlternateValue(index)

        ' No selection counts as synchronized, so the indicator reads Yes when there is nothing to
        ' compare against.
        Return en Is Nothing OrElse m_AlternateValue.Equals(en, False)
    End Function

    ''' <summary>
    ''' Runs UpdateData first so the comparison uses the latest edits held by fdv.
    ''' </summary>
    Private Sub CheckInstructions()
        UpdateData()

        Dim index As Integer = cboAlternateValue.SelectedIndex
        Dim title As String = cboAlternateValue.Text
        Dim en As AlternateValue = LookupAlternateValue(index)

        If en IsNot Nothing Then
            Dim propsMatch As Boolean = m_AlternateValue.BuiltinPropertiesEqual(en)
            Dim instructionsMatch As Boolean = m_AlternateValue.Instructions.Equals(en.Instructions, False)
            Dim msg As String = String.Format("Compare to saved program {0}:", title) & vbNewLine
            If propsMatch Then
                msg &= "- Built-in properties match." & vbNewLine
            Else
                msg &= "- Built-in properties do not match." & vbNewLine
            End If
            If instructionsMatch Then
                msg &= "- Instructions match."
            Else
                msg &= "- Instructions do not match." & vbNewLine
                ' Program properties are compared only when the instructions as a whole differ.
                Dim propProgMatch As Boolean = m_AlternateValue.Instructions.ProgramPropertiesMatch(en.Instructions)
                If propProgMatch Then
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
        'Debugging shortcut
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso ModifierKeys = Keys.Shift Then
            ' Reached only on a right-click with exactly Shift held, since ModifierKeys must equal
            ' Keys.Shift.
            CheckInstructions()
        End If
    End Sub

    Private Sub UpdateData()
        fdv.UpdateData()
    End Sub

    Private Sub UpdateLabel()
        If Not m_Frozen Then
            ' Container notifications are suppressed while frozen, so internal reloads don't reach
            ' the container.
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
    ''' Does nothing while frozen. Loading the new value under the freeze keeps fdv's Changed event
    ''' from marking it unsynchronized, then the container is told about the label and the children.
    ''' </summary>
    Private Sub UpdateAlternateValue(ByVal data As AlternateValue)
        If Not m_Frozen Then
            m_Frozen = True

            fdv.UpdateAlternateValue(data)
            ResetSyncControls(True)

            m_Frozen = False

            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    Private Sub ResetProperties()
        m_AlternateValue.Instructions.ResetProperties()
    End Sub

    ''' <summary>
    ''' A -1 selection gives False, because Count is never negative.
    ''' </summary>
    Private Function IsMyAlternateValue(ByVal index As Integer) As Boolean
        'Assumes m_BuiltInObjects and m_MyObjects are arranged in that order in our combobox
        Return index >= m_BuiltInObjects.Count
    End Function

    Private Sub HandleSave()
        Dim index As Integer = cboAlternateValue.SelectedIndex
        Dim dlg As SaveDialog = New SaveDialog(m_AlternateValue.Title, IsMyAlternateValue(index))
        If dlg.ShowDialog(Me) = DialogResult.OK Then
            UpdateData()
            If dlg.SaveAs Then
                If index >= 0 Then
                    ' Save As from a selected entry gets a new Guid so the copy does not share its
                    ' Id with the original; an unselected value keeps its Id.
                    m_AlternateValue.Id = Guid.NewGuid()
                End If
                m_AlternateValue.Title = dlg.Title
                ' A clone is stored rather than the edited object, so further editing does not
                ' alter the saved list entry.
                Dim ex1 As AlternateValue = m_AlternateValue.Clone(False)
                m_MyObjects.Add(ex1)
                m_MyObjects.Save()

                UpdateLabel()
                'Use the MyObjects_Saved event handler to handle any list updates
            Else
                m_AlternateValue.Title = dlg.Title
                Dim ex1 As AlternateValue = LookupAlternateValue(index)
                ' Overwrites the selected list entry in place with the current value.
                ex1.Copy(m_AlternateValue, False)
                m_MyObjects.Save()

                'Use the MyObjects_Saved event handler to handle any list updates
            End If
        End If
        ' The dialog is disposed whether or not the user clicked OK.
        dlg.Dispose()
    End Sub

    ''' <summary>
    ''' Reached from a Shift-click on the sync button, before the value is replaced from the list.
    ''' </summary>
    Private Sub PreserveOptions()
        'Set option to preserve some options during synchronization
        m_AlternateValue.Instructions.Properties.PreserveOptionSettings = True
    End Sub

    ''' <summary>
    ''' Shared by combo selection and the sync button, and ignored while frozen, so programmatic
    ''' selection changes do not reload the value.
    ''' </summary>
    Private Sub Synchronize(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboAlternateValue.SelectedIndexChanged, cmdSynchronize.Click
        If Not m_Frozen Then
            Dim index As Integer = cboAlternateValue.SelectedIndex
            If index >= 0 Then
                If sender Is cboAlternateValue Then
                    If Not m_Synchronized Then
                        ' Confirmation is asked only when the current value has unsynchronized
                        ' edits.
                        Select Case MessageBox.Show("This action will result in replacing the current program.  Any changes to the current program will be lost.  Do you want to continue?", "Reset Program", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                            Case DialogResult.Yes
                                UpdateAlternateValue(LookupAlternateValue(index))
                            Case DialogResult.No
                                ' Selecting back the previous entry under the freeze keeps this
                                ' handler from running again.
                                m_Frozen = True     'Block event handlers 
                                cboAlternateValue.SelectedIndex = LookupCurrentIndex()
                                m_Frozen = False
                        End Select
                    Else
                        UpdateAlternateValue(LookupAlternateValue(index))
                    End If
                Else
                    If ModifierKeys = Keys.Shift Then
                        PreserveOptions()
                    End If
                    UpdateAlternateValue(LookupAlternateValue(index))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any edit in fdv marks the value out of sync with the selected entry.
    ''' </summary>
    Private Sub fdv_Changed() Handles fdv.Changed
        'Something changed - no longer synchronized with repository or other object
        If Not m_Frozen Then
            m_Frozen = True
            ResetSyncControls(False)
            m_Frozen = False
        End If
    End Sub

    Private Sub fdv_ChildrenChanged() Handles fdv.ChildrenChanged
        If Not m_Frozen Then
            'Collect data
            'Update controls and alternate values
            UpdateData()
            ' The data is collected from fdv before the container is asked to refresh the child
            ' editors.
            UpdateChildren()
        End If
    End Sub

    ''' <summary>
    ''' Runs regardless of m_Frozen and forces the freeze itself, because it can be raised by
    ''' another editor sharing the list.
    ''' </summary>
    Private Sub MyObjects_Saved(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_MyObjects.Saved
        m_Frozen = True     'Block event handlers

        'This happens whenever the source data is saved (in case we're sharing data with another editor) and also when we save it here
        fdv.UpdateIdentification(m_AlternateValue.Id, m_AlternateValue.Title)
        fdv.UpdateData()
        ' The rebuild makes a newly saved entry appear and be selected through LookupCurrentIndex,
        ' then recomputes the sync state.
        ResetItemSelectorCombobox()

        m_Frozen = False
    End Sub
#End Region

#Region "IPropertiesEditor Implementation"
    Private Function IPE_Control() As System.Windows.Forms.Control Implements MiveNex.Utilities.IPropertiesEditor.Control
        Return Me
    End Function

    ''' <summary>
    ''' Reports the size captured in Reset, not the size set later by UpdateForDisplay.
    ''' </summary>
    Private Function IPE_ControlSize() As System.Drawing.Size Implements MiveNex.Utilities.IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub IPE_UpdateData() Implements MiveNex.Utilities.IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub IPE_HandleCommand(ByVal command As MiveNex.Utilities.IPropertiesEditor.CommandType) Implements MiveNex.Utilities.IPropertiesEditor.HandleCommand
        Select Case command
            Case IPropertiesEditor.CommandType.Save
                HandleSave()
            ' Restore resets the instruction properties, runs UpdateData, then asks the container
            ' to update the children; other commands are ignored.
            Case IPropertiesEditor.CommandType.Restore
                ResetProperties()
                UpdateData()
                UpdateChildren()
        End Select
    End Sub

#End Region

End Class
End Namespace
