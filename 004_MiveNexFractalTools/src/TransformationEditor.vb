' An editor control that lets the user choose a transformation from a combo box, compare the
' edited transformation with a saved one, and load, save or reset it. The combo box lists built-in
' entries first and the user's saved entries after them. An index below the built-in count
' addresses m_BuiltInObjects, and a higher index addresses m_MyObjects offset by that count. The
' m_Frozen flag is raised around every change the code makes itself, so that the event handlers
' and container requests those changes trigger return early.
Imports MiveNex.Geometry
Imports MiveNex.LSystems
Imports MiveNex.FractalTools

Namespace MiveNex.FractalTools
Public Class TransformationEditor
    Implements MiveNex.Utilities.IPropertiesEditor

    'Constructor
    Sub New(ByVal container As MiveNex.Utilities.IPropertiesEditorContainer, ByVal trans As Transformation)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Reset(container, trans)
    End Sub

    'Transformations
    Private WithEvents m_MyObjects As TransformationArray
    Private m_BuiltInObjects As TransformationArray
    Private m_Container As MiveNex.Utilities.IPropertiesEditorContainer
    Private m_Transformation As Transformation
    ''' <summary>
    ''' Cached sync state; ResetSyncControls only touches the label and button when the new value
    ''' differs from this cache.
    ''' </summary>
    Private m_Synchronized As Boolean = False
    Private m_ControlSize As Size
    ''' <summary>
    ''' Starts True so that handlers firing during InitializeComponent and construction are ignored
    ''' until Reset clears it.
    ''' </summary>
    Private m_Frozen As Boolean = True
    Private Sub HandleDispose()
        Me.m_MyObjects = Nothing
    End Sub
    ''' <summary>
    ''' Picks the built-in and user list pair that matches the transformation's type. The size
    ''' captured first is what ControlSize later reports, taken before UpdateForDisplay resizes the
    ''' control.
    ''' </summary>
    Private Sub Reset(ByVal container As MiveNex.Utilities.IPropertiesEditorContainer, ByVal trans As Transformation)
        Me.m_ControlSize = Me.Size
        Me.m_Container = container
        m_Transformation = trans
        Select Case m_Transformation.Type
            Case Transformation.TransformationType.Basic
                m_BuiltInObjects = TransformationArray.BuiltInTransformations
                m_MyObjects = TransformationArray.MyTransformations
                gbMain.Text = "Transformation"
            Case Transformation.TransformationType.Symmetry
                m_BuiltInObjects = TransformationArray.BuiltInSymmetryTransformations
                m_MyObjects = TransformationArray.MySymmetryTransformations
                gbMain.Text = "Symmetry Transformation"
        End Select

        Reset()
    End Sub
    Private Sub Reset()
        ' The combo box and ftrans are filled while frozen, so SelectedIndexChanged and
        ' ftrans.Changed return early. UpdateEnabled runs only after unfreezing, because it
        ' returns while frozen.
        m_Frozen = True
        Me.ResetItemSelectorCombobox()
        ftrans.Reset(m_Transformation)
        Me.UpdateForDisplay()
        m_Frozen = False
        UpdateEnabled()
    End Sub
    ''' <summary>
    ''' Sizes the control to ftrans's width and to its height plus its top offset; for example,
    ''' ftrans at Y=20 with height 300 gives a control height of 320.
    ''' </summary>
    Public Sub UpdateForDisplay()
        Dim loc As Point = ftrans.Location

        ' The anchor is set to top-left only, so that resizing Me does not stretch ftrans; the
        ' full anchoring is restored afterward so later container resizes do stretch it.
        ftrans.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        ftrans.CodeView(m_Container.CodeViewActive)

        Dim size As Size = ftrans.Size
        size.Height += loc.Y

        Me.Size = size
        ftrans.Location = loc
        ftrans.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom
    End Sub
    Private Sub ResetItemSelectorCombobox()
        cboTransformation.Items.Clear()
        ' Built-in items must precede user items to match the combined indexing used by
        ' LookupIndex and LookupTransformation.
        cboTransformation.Items.AddRange(m_BuiltInObjects.ToArray)
        cboTransformation.Items.AddRange(m_MyObjects.ToArray)
        ' Becomes -1 when the current transformation is in neither list.
        cboTransformation.SelectedIndex = LookupCurrentIndex()

        ResetSyncControls()
    End Sub
    Private Sub ResetSyncControls()
        ResetSyncControls(Synchronized(cboTransformation.SelectedIndex))
    End Sub
    Private Sub ResetSyncControls(ByVal synchronized As Boolean)
        If m_Synchronized <> synchronized Then
            If synchronized Then
                lblInSync.Text = "Yes"
                cmdSynchronize.Enabled = False
            Else
                lblInSync.Text = "No"
                ' Synchronizing needs a list entry to copy from, so the button is enabled only
                ' when the current transformation was found.
                cmdSynchronize.Enabled = (Me.LookupCurrentIndex() >= 0)
            End If
            m_Synchronized = synchronized
        End If
    End Sub
    Private Function LookupCurrentIndex() As Integer
        Return LookupIndex(m_Transformation)
    End Function
    ''' <summary>
    ''' Example: with 5 built-ins and a match at user index 2, this returns 7. It returns -1 when
    ''' the transformation is in neither list.
    ''' </summary>
    Private Function LookupIndex(ByVal transform As Transformation) As Integer
        Dim index As Integer = 0
        Dim count As Integer = m_BuiltInObjects.Count
        index = m_BuiltInObjects.LookupIndex(transform)
        If index >= 0 Then Return index
        index = m_MyObjects.LookupIndex(transform)
        If index >= 0 Then Return count + index
        Return -1
    End Function
    ''' <summary>
    ''' Example: index 7 with 5 built-ins returns m_MyObjects(2); any negative index yields Nothing.
    ''' </summary>
    Private Function LookupTransformation(ByVal index As Integer) As Transformation
        Dim count As Integer = m_BuiltInObjects.Count
        If index < 0 Then
            Return Nothing
        ElseIf index < count Then
            Return m_BuiltInObjects(index)
        Else
            Return m_MyObjects(index - count)
        End If
    End Function
    Private Function Synchronized(ByVal index As Integer) As Boolean
        Dim trans As Transformation = LookupTransformation(index)
        ' No selection counts as synchronized, so the sync controls show "Yes" and the button
        ' stays disabled.
        If trans Is Nothing Then Return True
        Return m_Transformation.Equals(trans, False)
    End Function
    ''' <summary>
    ''' A diagnostic report: it flushes editor data first so the comparison sees the latest edits.
    ''' When the instructions differ, it also reports whether their program properties match.
    ''' </summary>
    Private Sub CheckInstructions()
        UpdateData()
        Dim index As Integer = cboTransformation.SelectedIndex
        Dim text As String = cboTransformation.Text
        Dim trans As Transformation = Me.LookupTransformation(index)
        If trans Is Nothing Then
            MessageBox.Show("Saved program not found.")
        Else
            Dim propertiesMatch As Boolean
            Dim instructions As ProcessingInstructions = m_Transformation.Instructions
            propertiesMatch = m_Transformation.BuiltinPropertiesEqual(trans)
            Dim instructionsMatch As Boolean = instructions.Equals(trans.Instructions, False)
            Dim msg As String = String.Format("Compare to saved program {0}:", text) & vbCrLf
            If propertiesMatch Then
                msg &= "- Built-in properties match." & vbCrLf
            Else
                msg &= "- Built-in properties do not match." & vbCrLf
            End If
            If instructionsMatch Then
                msg &= "- Instructions match."
            Else
                msg &= "- Instructions do not match." & vbCrLf
                Dim propertiesInstructionsMatch As Boolean
                propertiesInstructionsMatch = instructions.ProgramPropertiesMatch(trans.Instructions)
                If propertiesInstructionsMatch Then
                    msg &= "- Properties instructions match."
                Else
                    msg &= "- Properties instructions do not match."
                End If
            End If
            MessageBox.Show(msg)
        End If
    End Sub
    Private Sub lblInSync_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblInSync.MouseDown
        ' Equality with Keys.Shift means Shift must be the only modifier held during the
        ' right-click.
        If e.Button = Windows.Forms.MouseButtons.Right And Control.ModifierKeys = Keys.Shift Then
            CheckInstructions()
        End If
    End Sub

    'Data Updates
    Private Sub UpdateData()
        ftrans.UpdateData()
    End Sub
    Private Sub UpdateLabel()
        ' Container service requests are suppressed while frozen, so that programmatic reloads do
        ' not notify the container.
        If m_Frozen Then Return
        m_Container.ServiceRequest(MiveNex.Utilities.IPropertiesEditorContainer.ServiceRequestType.UpdateLabel)
    End Sub
    Private Sub UpdateChildren()
        If m_Frozen Then Return
        m_Container.ServiceRequest(MiveNex.Utilities.IPropertiesEditorContainer.ServiceRequestType.UpdateChildren)
    End Sub
    Private Sub UpdateEnabled()
        If m_Frozen Then Return
        UpdateData()
        UpdateLabel()
    End Sub
    Private Sub UpdateTransformation(ByVal trans As Transformation)
        If m_Frozen Then Return

        'Reset
        m_Frozen = True
        ftrans.UpdateTransformation(trans)
        ResetSyncControls(True)
        m_Frozen = False

        'Update
        UpdateEnabled()
        UpdateChildren()
    End Sub
    Private Sub ResetProperties()
        Me.m_Transformation.Instructions.ResetProperties()
    End Sub

    'Item management
    Private Function IsMyTransformation(ByVal index As Integer) As Boolean
        Return index >= m_BuiltInObjects.Count
    End Function
    Private Sub HandleSave()
        Dim index As Integer = cboTransformation.SelectedIndex
        ' The dialog is told whether the selection is a user entry; an index of -1 or any built-in
        ' index yields False.
        Dim dlg As New MiveNex.Utilities.SaveDialog(m_Transformation.Title, IsMyTransformation(index))
        If dlg.ShowDialog(Me) = DialogResult.OK Then
            UpdateData()
            If dlg.SaveAs Then
                ' A selected entry gets a fresh Id before cloning, so the new saved copy does not
                ' share identity with the entry it came from.
                If (index >= 0) Then
                    m_Transformation.Id = Guid.NewGuid()
                End If
                m_Transformation.Title = dlg.Title
                Dim gen2 As Transformation = m_Transformation.Clone(False)
                m_MyObjects.Add(gen2)
                m_MyObjects.Save()
                UpdateLabel()
            Else
                m_Transformation.Title = dlg.Title
                ' The overwrite path copies the edited transformation into the selected list entry
                ' in place, then persists the user list.
                Dim gen As Transformation = LookupTransformation(index)
                gen.Copy(m_Transformation, False)
                m_MyObjects.Save()
            End If
        End If
        dlg.Dispose()
    End Sub
    ''' <summary>
    ''' This handles both the combo selection and the synchronize button. The combo path asks for
    ''' confirmation only when local edits would be lost.
    ''' </summary>
    Private Sub Synchronize(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSynchronize.Click, cboTransformation.SelectedIndexChanged
        If m_Frozen Then Return
        Dim index As Integer = cboTransformation.SelectedIndex
        If index < 0 Then Return
        If sender Is cboTransformation Then
            If m_Synchronized = False Then
                Select Case MessageBox.Show("This action will result in replacing the current program.  Any changes to the current program will be lost.  Do you want to continue?", _
                   "Reset Program", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                    Case Windows.Forms.DialogResult.Yes
                        UpdateTransformation(LookupTransformation(index))
                    Case Windows.Forms.DialogResult.No
                        ' Declining restores the previous selection while frozen, so this handler
                        ' does not re-enter and prompt again.
                        m_Frozen = True
                        cboTransformation.SelectedIndex = LookupCurrentIndex()
                        m_Frozen = False
                End Select
            Else
                UpdateTransformation(LookupTransformation(index))
            End If
        Else
            ' Shift-clicking the button sets PreserveOptionSettings on the current
            ' transformation's properties before it is replaced.
            If Control.ModifierKeys = Keys.Shift Then
                PreserveOptions()
            End If
            UpdateTransformation(LookupTransformation(index))
        End If
    End Sub
    Private Sub PreserveOptions()
        m_Transformation.Instructions.Properties.PreserveOptionSettings = True
    End Sub

    'Events
    Private Sub ftrans_Changed() Handles ftrans.Changed
        ' Any edit made in ftrans, outside frozen periods, marks the editor as out of sync with
        ' the saved list.
        If m_Frozen Then Return
        m_Frozen = True
        ResetSyncControls(False)
        m_Frozen = False
    End Sub
    Private Sub ftrans_ChildrenChanged() Handles ftrans.ChildrenChanged
        If m_Frozen Then Return
        UpdateData()
        UpdateChildren()
    End Sub
    ''' <summary>
    ''' Handles m_MyObjects.Saved. It rebuilds the combo box while frozen so a newly saved entry
    ''' appears and the selection follows the current transformation without triggering Synchronize.
    ''' </summary>
    Private Sub MyObjects_Saved(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_MyObjects.Saved
        m_Frozen = True
        ftrans.UpdateIdentification(m_Transformation.Id, m_Transformation.Title)
        ftrans.UpdateData()
        ResetItemSelectorCombobox()
        m_Frozen = False
    End Sub

    'IPropertiesEditor
    Function Control() As System.Windows.Forms.Control Implements MiveNex.Utilities.IPropertiesEditor.Control
        Return Me
    End Function
    ''' <summary>
    ''' Returns the size captured in Reset, before UpdateForDisplay fitted the control to ftrans.
    ''' </summary>
    Function ControlSize() As System.Drawing.Size Implements MiveNex.Utilities.IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function
    Private Sub UpdateDataInterface() Implements MiveNex.Utilities.IPropertiesEditor.UpdateData
        UpdateData()
    End Sub
    Private Sub HandleCommand(ByVal command As MiveNex.Utilities.IPropertiesEditor.CommandType) Implements MiveNex.Utilities.IPropertiesEditor.HandleCommand
        Select Case command
            Case MiveNex.Utilities.IPropertiesEditor.CommandType.Save
                Me.HandleSave()
            ' Resets the instruction properties, flushes the editor data and asks the container to
            ' refresh the children; commands other than Save and Reset are ignored.
            Case MiveNex.Utilities.IPropertiesEditor.CommandType.Reset
                Me.ResetProperties()
                UpdateData()
                UpdateChildren()
        End Select
    End Sub
End Class
End Namespace
