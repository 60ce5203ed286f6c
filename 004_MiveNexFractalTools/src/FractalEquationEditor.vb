' Provides the property-page control for editing one fractal equation. The embedded feq control
' does the editing, and the combo box lists the built-in equations first and the user's saved
' equations after them. Reset fills the combo and loads feq while m_Frozen is set, so the event
' handlers ignore the changes the code makes itself. Once it is unfrozen, picking an entry or
' clicking Synchronize replaces the equation with that saved one, and any edit in feq marks it out
' of sync. The container is asked through ServiceRequest to relabel or rebuild child editors. The
' user collection's Saved event rebuilds the combo after a save.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class FractalEquationEditor
    Implements IPropertiesEditor

#Region " Reset objects "

    ''' <summary>
    ''' Declared WithEvents so the shared collection's Saved event reaches MyObjects_Saved; in combo
    ''' indices these entries come after all built-ins.
    ''' </summary>
    Private WithEvents m_MyObjects As FractalEquationArray = FractalEquationArray.MyEquations
    Private m_BuiltInObjects As FractalEquationArray = FractalEquationArray.BuiltInEquations

    Private m_Container As IPropertiesEditorContainer
    Private m_FractalEquation As FractalEquation
    ''' <summary>
    ''' ResetSyncControls only touches the label and button when this value changes, so starting at
    ''' False means a first out-of-sync result leaves them as they already are.
    ''' </summary>
    Private m_Synchronized As Boolean = False
    ''' <summary>
    ''' Captured in Reset before UpdateForDisplay resizes the control, so the container gets the
    ''' designer size from IPropertiesEditor_ControlSize.
    ''' </summary>
    Private m_ControlSize As Size
    Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal ex As FractalEquation)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.Reset(container, ex)
    End Sub

    ''' <summary>
    ''' Setting a WithEvents field to Nothing also detaches the Saved handler.
    ''' </summary>
    Private Sub HandleDispose()
        m_MyObjects = Nothing
    End Sub
#End Region


#Region " Reset methods "

    ''' <summary>
    ''' Starts True so events raised before Reset finishes are ignored; code that changes controls
    ''' itself sets it True and back to False around the change.
    ''' </summary>
    Private m_Frozen As Boolean = True
    Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal ex As FractalEquation)

        m_ControlSize = Me.Size

        m_Container = container
        m_FractalEquation = ex

        gbMain.Text = "Fractal Equation"
        Reset()
    End Sub

    ''' <summary>
    ''' Fills the combo, loads feq and sizes the control while frozen; only after unfreezing does
    ''' UpdateEnabled pull data and ask the container to relabel.
    ''' </summary>
    Private Sub Reset()

        m_Frozen = True

        ResetItemSelectorCombobox()
        feq.Reset(m_FractalEquation)
        UpdateForDisplay()

        m_Frozen = False

        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' feq is anchored top-left only while the code view changes and the control resizes, so
    ''' resizing does not stretch feq; the new height is feq's height plus its top offset, e.g. feq
    ''' at Y 40 and 300 tall gives 340.
    ''' </summary>
    Public Sub UpdateForDisplay()

        Dim ptLoc As Point = feq.Location
        feq.Anchor = (AnchorStyles.Top Or AnchorStyles.Left)


        feq.CodeView(m_Container.CodeViewActive)

        Dim sz As Size = feq.Size
        sz.Height += ptLoc.Y
        Me.Size = sz

        feq.Location = ptLoc
        feq.Anchor = (AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right)
    End Sub

    Private Sub ResetItemSelectorCombobox()

        cboEquation.Items.Clear()
        cboEquation.Items.AddRange(m_BuiltInObjects.ToArray)
        cboEquation.Items.AddRange(m_MyObjects.ToArray)
        ' Gives -1, an empty selection, when the current equation is in neither list; callers hold
        ' m_Frozen, so the resulting SelectedIndexChanged is ignored by Synchronize.
        cboEquation.SelectedIndex = LookupCurrentIndex()

        ResetSyncControls()
    End Sub

    Private Sub ResetSyncControls()
        ResetSyncControls(Synchronized(cboEquation.SelectedIndex))
    End Sub

    ''' <summary>
    ''' When out of sync, the button is enabled only if the current equation is found in either
    ''' list.
    ''' </summary>
    Private Sub ResetSyncControls(ByVal synchronized As Boolean)
        If (m_Synchronized <> synchronized) Then

            If (synchronized) Then
                lblInSync.Text = "Yes"
                cmdSynchronize.Enabled = False
            Else
                lblInSync.Text = "No"
                cmdSynchronize.Enabled = (LookupCurrentIndex() >= 0)
            End If

            m_Synchronized = synchronized
        End If
    End Sub

#End Region

#Region " Lookup and add/remove with combolist "
    Private Function LookupCurrentIndex() As Integer
        Return LookupIndex(m_FractalEquation)
    End Function

    ''' <summary>
    ''' Built-in positions come first, then user positions offset by the built-in count: with 5
    ''' built-ins, a user match at 2 gives 7; -1 if neither list matches.
    ''' </summary>
    Private Function LookupIndex(ByVal equation As FractalEquation) As Integer
        Dim cntBuiltIn As Integer = m_BuiltInObjects.Count
        Dim nBuiltIn As Integer = m_BuiltInObjects.LookupIndex(equation)
        If (nBuiltIn >= 0) Then
            Return nBuiltIn
        End If

        Dim nMyIndex As Integer = m_MyObjects.LookupIndex(equation)
        If (nMyIndex >= 0) Then
            Return (cntBuiltIn + nMyIndex)
        End If

        Return -1
    End Function


    ''' <summary>
    ''' Inverse of LookupIndex: indices from the built-in count upward map into the user list after
    ''' subtracting that count.
    ''' </summary>
    Private Function LookupEquation(ByVal index As Integer) As FractalEquation
        Dim cntBuiltIn As Integer = m_BuiltInObjects.Count
        If (index < 0) Then
            Return Nothing

        ElseIf (index < cntBuiltIn) Then
            Return m_BuiltInObjects(index)

        Else
            Return m_MyObjects(index - cntBuiltIn)
        End If
    End Function

    ''' <summary>
    ''' No selection counts as in sync; otherwise the current equation must equal the selected saved
    ''' one under Equals with False.
    ''' </summary>
    Private Function Synchronized(ByVal index As Integer) As Boolean
        Dim c As FractalEquation = LookupEquation(index)
        If (c Is Nothing) OrElse m_FractalEquation.Equals(c, False) Then
            Return True
        End If
        Return False
    End Function

#End Region

#Region " Instruction checker "

    ''' <summary>
    ''' Pulls the latest edits from feq, then reports whether built-in properties and instructions
    ''' match the selected saved program; the properties part of the instructions is compared only
    ''' when the instructions differ.
    ''' </summary>
    Private Sub CheckInstructions()

        UpdateData()

        Dim nSelectedIndex As Integer = cboEquation.SelectedIndex
        Dim sSelectedIndex As String = cboEquation.Text

        Dim eqCompare As FractalEquation = LookupEquation(nSelectedIndex)
        If (Not (eqCompare Is Nothing)) Then
            Dim pi As ProcessingInstructions = m_FractalEquation.Instructions
            Dim bMatchProperties As Boolean = m_FractalEquation.BuiltinPropertiesEqual(eqCompare)
            Dim bMatchInstructions As Boolean = pi.Equals(eqCompare.Instructions, False)

            Dim sMessage As String = String.Format("Compare to saved program {0}:", sSelectedIndex) & ControlChars.NewLine
            If (bMatchProperties) Then
                sMessage &= "- Built-in properties match." & ControlChars.NewLine
            Else
                sMessage &= "- Built-in properties do not match." & ControlChars.NewLine
            End If

            If (bMatchInstructions) Then
                sMessage &= "- Instructions match."
            Else
                sMessage &= "- Instructions do not match." & ControlChars.NewLine
                Dim bPropertiesMatch As Boolean = pi.ProgramPropertiesMatch(eqCompare.Instructions)
                If (bPropertiesMatch) Then
                    sMessage &= "- Properties instructions match."
                Else
                    sMessage &= "- Properties instructions do not match."
                End If
            End If

            MessageBox.Show(sMessage)

        Else
            MessageBox.Show("Saved program not found.")
        End If
    End Sub

#End Region

#Region " Misc event handlers "
    Private Sub lblInSync_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lblInSync.MouseDown
        ' ModifierKeys must equal Shift alone, so Ctrl+Shift does not trigger the check.
        If (e.Button = MouseButtons.Right) AndAlso (Control.ModifierKeys = Keys.Shift) Then

            Me.CheckInstructions()
        End If
    End Sub
#End Region

#Region " Data control "
    Private Sub UpdateData()
        feq.UpdateData()
    End Sub

    ''' <summary>
    ''' These container requests are skipped while frozen, so resets never call back into the
    ''' container.
    ''' </summary>
    Private Sub UpdateLabel()
        If (Not m_Frozen) Then
            m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.ChangeLabel)
        End If
    End Sub

    Private Sub UpdateChildren()
        If (Not m_Frozen) Then
            m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.UpdateChildEditor)
        End If
    End Sub

    Private Sub UpdateEnabled()
        If (Not m_Frozen) Then
            Me.UpdateData()
            Me.UpdateLabel()
        End If
    End Sub

    ''' <summary>
    ''' Freezes while feq loads the equation so its Changed event does not mark it out of sync,
    ''' forces the in-sync state, then unfreezes and notifies the container; nothing happens if
    ''' already frozen.
    ''' </summary>
    Private Sub UpdateEquation(ByVal eq As FractalEquation)
        If (Not m_Frozen) Then
            m_Frozen = True
            feq.UpdateEquation(eq)

            ResetSyncControls(True)

            m_Frozen = False
            Me.UpdateEnabled()
            Me.UpdateChildren()
        End If
    End Sub

    Private Sub ResetProperties()
        m_FractalEquation.Instructions.ResetProperties()
    End Sub

    ''' <summary>
    ''' -1 gives False; any index at or past the built-in count is a user equation.
    ''' </summary>
    Private Function IsMyEquation(ByVal index As Integer) As Boolean
        Return (index >= m_BuiltInObjects.Count)
    End Function

    ''' <summary>
    ''' The dialog receives the title and whether the selection is a user equation. Save As clones
    ''' into the user list and gives a fresh Id only when a list entry is selected, so the copy does
    ''' not share that entry's Id; a plain save overwrites the selected entry. Either save raises
    ''' Saved, which rebuilds the combo.
    ''' </summary>
    Private Sub HandleSave()

        Dim dlg As SaveDialog
        Dim nEquationIndex As Integer = cboEquation.SelectedIndex

        dlg = New SaveDialog(m_FractalEquation.Title, Me.IsMyEquation(nEquationIndex))
        If (dlg.ShowDialog(Me) = DialogResult.OK) Then

            Me.UpdateData()
            If (dlg.SaveAs) Then
                If (nEquationIndex >= 0) Then
                    m_FractalEquation.Id = Guid.NewGuid
                End If

                m_FractalEquation.Title = dlg.Title
                Dim eq As FractalEquation = m_FractalEquation.Clone(False)

                m_MyObjects.Add(eq)
                m_MyObjects.Save()

                Me.UpdateLabel()

            Else
                m_FractalEquation.Title = dlg.Title
                Dim eq As FractalEquation = LookupEquation(nEquationIndex)
                eq.Copy(m_FractalEquation, False)

                m_MyObjects.Save()
            End If
        End If
        dlg.Dispose()
    End Sub
#End Region

#Region " Event handlers "
    ''' <summary>
    ''' Handles both the combo and the button. From the combo, an out-of-sync equation is replaced
    ''' only after a Yes/No prompt that defaults to No; from the button, Shift first sets
    ''' PreserveOptionSettings before the replacement.
    ''' </summary>
    Private Sub Synchronize(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSynchronize.Click, cboEquation.SelectedIndexChanged
        If (Not m_Frozen) Then
            Dim index As Integer = cboEquation.SelectedIndex
            If (index >= 0) Then

                If (sender Is cboEquation) Then
                    '
                    ' Reset program only if program is not in sync.
                    '
                    If (Not (m_Synchronized)) Then
                        Dim dr As DialogResult
                        dr = MessageBox.Show("This action will result in replacing the current program.  Any changes to the current program will be lost.  Do you want to continue?", "Reset Program", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                        Select Case (dr)
                            Case DialogResult.Yes
                                UpdateEquation(LookupEquation(index))

                            Case DialogResult.No
                                m_Frozen = True
                                ' The old selection is restored while frozen so this handler does
                                ' not run again for it.
                                cboEquation.SelectedIndex = LookupCurrentIndex()
                                m_Frozen = False
                        End Select
                    Else
                        UpdateEquation(LookupEquation(index))
                    End If
                Else
                    If (Control.ModifierKeys = Keys.Shift) Then
                        Me.PreserveOptions()
                    End If
                    UpdateEquation(LookupEquation(index))
                End If
            End If
        End If
    End Sub

    Private Sub PreserveOptions()
        m_FractalEquation.Instructions.Properties.PreserveOptionSettings = True
    End Sub

    ''' <summary>
    ''' Any edit in feq marks the equation out of sync, which enables the button when the equation
    ''' appears in the lists.
    ''' </summary>
    Private Sub feq_Changed() Handles feq.Changed
        If (Not m_Frozen) Then
            m_Frozen = True
            ResetSyncControls(False)
            m_Frozen = False
        End If
    End Sub

    Private Sub feq_ChildrenChanged() Handles feq.ChildrenChanged
        If (Not m_Frozen) Then
            UpdateData()
            UpdateChildren()
        End If
    End Sub

    ''' <summary>
    ''' Runs even when frozen; pushes the possibly new Id and Title into feq, then rebuilds the
    ''' combo, which also recomputes the sync state.
    ''' </summary>
    Private Sub MyObjects_Saved(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_MyObjects.Saved
        m_Frozen = True
        feq.UpdateIdentification(m_FractalEquation.Id, m_FractalEquation.Title)
        feq.UpdateData()
        ResetItemSelectorCombobox()
        m_Frozen = False
    End Sub

#End Region

#Region " IPropertiesEditor interface "
    Private Function IPropertiesEditor_Control() As System.Windows.Forms.Control Implements Utilities.IPropertiesEditor.Control
        Return Me
    End Function

    Private Function IPropertiesEditor_ControlSize() As System.Drawing.Size Implements Utilities.IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements Utilities.IPropertiesEditor.UpdateData
        Me.UpdateData()
    End Sub

    ''' <summary>
    ''' Save goes to HandleSave; Reset clears the instruction properties, then pulls data and
    ''' rebuilds child editors; other commands are ignored.
    ''' </summary>
    Private Sub IPropertiesEditor_HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
        Select Case (command)
            Case IPropertiesEditor.CommandType.Save
                Me.HandleSave()

            Case IPropertiesEditor.CommandType.Reset
                Me.ResetProperties()
                Me.UpdateData()
                Me.UpdateChildren()
        End Select
    End Sub
#End Region
End Class
End Namespace
