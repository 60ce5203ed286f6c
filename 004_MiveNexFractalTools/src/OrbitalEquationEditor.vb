' Edits one OrbitalEquation inside a properties-editor container. The feq control edits the
' equation itself. A combo box lists the built-in equations followed by the user's saved ones, and
' a label shows whether the current equation still matches the selected entry. Choosing an entry
' or pressing Synchronize replaces the equation through UpdateEquation, asking first when it is
' out of sync. m_Frozen is set around every programmatic change, so the handlers ignore the events
' those changes raise and send no container requests. Saving goes through the MyEquations list,
' whose Saved event rebuilds the combo box.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class OrbitalEquationEditor
  Inherits System.Windows.Forms.UserControl
  Implements IPropertiesEditor

  ''' <summary>
  ''' Declared WithEvents so MyObjects_Saved can refresh the editor whenever this list raises Saved.
  ''' </summary>
  Private WithEvents m_MyObjects As OrbitalEquationArray = OrbitalEquationArray.MyEquations
  Private m_BuiltInObjects As OrbitalEquationArray = OrbitalEquationArray.BuiltInEquations

  Private m_Container As IPropertiesEditorContainer
  Private m_OrbitalEquation As OrbitalEquation
  ''' <summary>
  ''' Caches the sync state last shown on the label and button. Because it starts False, a first
  ''' ResetSyncControls(False) changes nothing.
  ''' </summary>
  Private m_Synchronized As Boolean = False
  ''' <summary>
  ''' Size of the control as captured in Reset, before UpdateForDisplay resizes it; ControlSize
  ''' reports this value.
  ''' </summary>
  Private m_ControlSize As Size
  ''' <summary>
  ''' Starts True so events raised while the designer controls are built are ignored until Reset has
  ''' finished.
  ''' </summary>
  Private m_Frozen As Boolean = True

#Region " Windows Form Designer generated code "

  Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal ex As OrbitalEquation)
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call
    Reset(container, ex)

  End Sub

#End Region

#Region " Destruction "

  Private Sub HandleDispose()
    m_MyObjects = Nothing
  End Sub

#End Region

#Region " Reset "

  ''' <summary>
  ''' The size must be taken before the inner Reset runs, because UpdateForDisplay changes Size.
  ''' </summary>
  Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal ex As OrbitalEquation)
    m_ControlSize = Size
    m_Container = container
    m_OrbitalEquation = ex
    gbMain.Text = "Orbital Equation"
    Reset()
  End Sub

  ''' <summary>
  ''' Rebuilds the combo box and feq while frozen, then calls UpdateEnabled only after unfreezing so
  ''' that the data push and the label request actually happen.
  ''' </summary>
  Private Sub Reset()
    m_Frozen = True
    ResetItemSelectorCombobox()
    feq.Reset(m_OrbitalEquation)
    UpdateForDisplay()
    m_Frozen = False
    UpdateEnabled()
  End Sub

  ''' <summary>
  ''' While feq switches view it is anchored only at Left and Top, so resizing this control cannot
  ''' stretch it. The control is then given feq's width and a height equal to feq's height plus its
  ''' top offset; for example, feq at Y=40 with height 300 gives height 340. feq is then anchored on
  ''' all sides so later resizes by the container stretch it.
  ''' </summary>
  Public Sub UpdateForDisplay()
    Dim pt As Point = feq.Location
    feq.Anchor = AnchorStyles.Left Or AnchorStyles.Top
    feq.CodeView(m_Container.CodeViewActive)
    Dim sz As Size = feq.Size
    sz.Height += pt.Y
    Size = sz
    feq.Location = pt
    feq.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right
  End Sub

#End Region

#Region " Synchronization"

  Private Sub ResetItemSelectorCombobox()
    cboEquation.Items.Clear()
    cboEquation.Items.AddRange(m_BuiltInObjects.ToArray)
    cboEquation.Items.AddRange(m_MyObjects.ToArray)
    ' Gets -1, meaning no selection, when the current equation is in neither list.
    cboEquation.SelectedIndex = LookupCurrentIndex()
    ResetSyncControls()
  End Sub
  Private Sub ResetSyncControls()
    ResetSyncControls(Synchronized(cboEquation.SelectedIndex))
  End Sub

  ''' <summary>
  ''' Touches the label and button only when the state changes. Out of sync, Synchronize is enabled
  ''' only if the current equation is itself in one of the lists.
  ''' </summary>
  Private Sub ResetSyncControls(ByVal inSync As Boolean)
    If m_Synchronized <> inSync Then
      If inSync Then
        lblInSync.Text = "Yes"
        cmdSynchronize.Enabled = False
      Else
        lblInSync.Text = "No"
        cmdSynchronize.Enabled = LookupCurrentIndex() >= 0
      End If
      m_Synchronized = inSync
    End If
  End Sub

  Private Function LookupCurrentIndex() As Integer
    Return LookupIndex(m_OrbitalEquation)
  End Function

  ''' <summary>
  ''' Maps an equation to its combo index: built-ins take 0 to Count-1, and the user's entries
  ''' follow, offset by the built-in count. With 5 built-ins, the user's entry 2 gives 7. If the
  ''' equation is in neither list, the result is -1.
  ''' </summary>
  Private Function LookupIndex(ByVal equation As OrbitalEquation) As Integer
    Dim baseIndex As Integer = m_BuiltInObjects.Count()
    Dim myIndex As Integer = m_BuiltInObjects.LookupIndex(equation)
    If myIndex >= 0 Then Return myIndex
    Dim builtInIndex As Integer = m_MyObjects.LookupIndex(equation)
    If builtInIndex >= 0 Then Return baseIndex + builtInIndex
    Return -1
  End Function

  ''' <summary>
  ''' Inverse of LookupIndex: with 5 built-ins, index 7 gives m_MyObjects(2), and any negative index
  ''' gives Nothing.
  ''' </summary>
  Private Function LookupEquation(ByVal index As Integer) As OrbitalEquation
    Dim baseIndex As Integer = m_BuiltInObjects.Count()
    If index < 0 Then Return Nothing
    If index < baseIndex Then Return m_BuiltInObjects(index)
    Return m_MyObjects(index - baseIndex)
  End Function

  ''' <summary>
  ''' Having no selected entry counts as synchronized, so out of sync means a selected entry that
  ''' differs from the current equation.
  ''' </summary>
  Private Function Synchronized(ByVal index As Integer) As Boolean
    Dim equation As OrbitalEquation = LookupEquation(index)
    Return (equation Is Nothing OrElse m_OrbitalEquation.Equals(equation, False))
  End Function

  ''' <summary>
  ''' Diagnostic that first pushes pending edits from feq, then reports in a message box how the
  ''' current equation differs from the selected entry. The program-properties comparison is made
  ''' only when the instructions differ.
  ''' </summary>
  Private Sub CheckInstructions()
    UpdateData()
    Dim index As Integer = cboEquation.SelectedIndex
    Dim equationName As String = cboEquation.Text
    Dim target As OrbitalEquation = LookupEquation(index)
    If Not target Is Nothing Then
      Dim propertiesMatch As Boolean = m_OrbitalEquation.BuiltinPropertiesEqual(target)
      Dim curInstr As ProcessingInstructions = m_OrbitalEquation.Instructions
      Dim instrMatch As Boolean = curInstr.Equals(target.Instructions, False)
      Dim msg As String = String.Format("Compare to saved program {0}:", equationName) & ControlChars.NewLine
      If propertiesMatch Then
        msg &= "- Built-in properties match." & ControlChars.NewLine
      Else
        msg &= "- Built-in properties do not match." & ControlChars.NewLine
      End If
      If instrMatch Then
        msg &= "- Instructions match."
      Else
        msg &= "- Instructions do not match." & ControlChars.NewLine
        Dim propsMatch As Boolean = curInstr.ProgramPropertiesMatch(target.Instructions)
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

#End Region

#Region " Event Handlers "

  Private Sub lblInSync_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblInSync.MouseDown
    ' The equality test with Keys.Shift requires Shift alone, with no Ctrl or Alt held.
    If e.Button = MouseButtons.Right AndAlso ModifierKeys = Keys.Shift Then
      CheckInstructions()
    End If
  End Sub

#End Region

#Region " Update "

  Private Sub UpdateData()
    feq.UpdateData()
  End Sub

  Private Sub UpdateLabel()
    If Not m_Frozen Then
      m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.UpdateNodeLabel)
    End If
  End Sub

  Private Sub UpdateChildren()
    If Not m_Frozen Then
      m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.UpdateNodeChildren)
    End If
  End Sub

  Private Sub UpdateEnabled()
    If Not m_Frozen Then
      UpdateData()
      UpdateLabel()
    End If
  End Sub

#End Region

#Region " Reset Program "

  ''' <summary>
  ''' Freezing keeps feq.Changed from flagging the new equation as out of sync. After unfreezing,
  ''' the data, the node label and the child nodes are all refreshed.
  ''' </summary>
  Private Sub UpdateEquation(ByVal eq As OrbitalEquation)
    If Not m_Frozen Then
      m_Frozen = True
      feq.UpdateEquation(eq)
      ResetSyncControls(True)
      m_Frozen = False
      UpdateEnabled()
      UpdateChildren()
    End If
  End Sub

  Private Sub ResetProperties()
    m_OrbitalEquation.Instructions.ResetProperties()
  End Sub

#End Region

#Region " Load & Save "

  ''' <summary>
  ''' Combined indexes at or past the built-in count belong to the user's list; -1 gives False.
  ''' </summary>
  Private Function IsMyEquation(ByVal index As Integer) As Boolean
    Return index >= m_BuiltInObjects.Count
  End Function

#Region " Save "

  ''' <summary>
  ''' Save As stores a copy in the user's list. A plain save writes the current equation over the
  ''' selected entry. Both paths then save the list to disk.
  ''' </summary>
  Private Sub HandleSave()
    Dim index As Integer = cboEquation.SelectedIndex
    Dim sd As New SaveDialog(m_OrbitalEquation.Title, IsMyEquation(index))
    If sd.ShowDialog(Me) = DialogResult.OK Then
      UpdateData()
      If sd.SaveAs Then
        ' An equation taken from a list entry gets a fresh Id, so the stored copy does not share
        ' the Id of that entry.
        If index >= 0 Then
          m_OrbitalEquation.Id = System.Guid.NewGuid
        End If
        m_OrbitalEquation.Title = sd.Title
        ' The clone is taken after the Id and Title are set, so the stored entry carries both.
        Dim copy As OrbitalEquation = m_OrbitalEquation.Clone(False)
        m_MyObjects.Add(copy)
        m_MyObjects.Save()
        UpdateLabel()
      Else
        m_OrbitalEquation.Title = sd.Title
        Dim target As OrbitalEquation = LookupEquation(index)
        target.Copy(m_OrbitalEquation, False)
        m_MyObjects.Save()
      End If
    End If
    sd.Dispose()
  End Sub

#End Region

#End Region

#Region " Synchronization "

  ''' <summary>
  ''' Handles both the combo change and the button click. Choosing from the combo while out of sync
  ''' asks for confirmation, and No restores the previous selection. Shift-clicking the button sets
  ''' PreserveOptionSettings before the equation is replaced.
  ''' </summary>
  Private Sub Synchronize(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboEquation.SelectedIndexChanged, cmdSynchronize.Click
    If Not m_Frozen Then
      Dim index As Integer = cboEquation.SelectedIndex
      If index >= 0 Then
        If sender Is cboEquation Then
          If Not m_Synchronized Then
            Dim result As DialogResult
            result = MessageBox.Show("This action will result in replacing the current program.  " & _
                                     "Any changes to the current program will be lost.  Do you want to continue?", _
                                     "Reset Program", _
                                     MessageBoxButtons.YesNo, _
                                     MessageBoxIcon.Warning, _
                                     MessageBoxDefaultButton.Button2)
            Select Case result
              Case DialogResult.Yes
                UpdateEquation(LookupEquation(index))
              Case DialogResult.No
                ' Frozen so that restoring the selection does not run this handler again.
                m_Frozen = True
                cboEquation.SelectedIndex = LookupCurrentIndex()
                m_Frozen = False
            End Select
          Else
            UpdateEquation(LookupEquation(index))
          End If
        Else
          If ModifierKeys = Keys.Shift Then
            PreserveOptions()
          End If
          UpdateEquation(LookupEquation(index))
        End If
      End If
    End If
  End Sub

  Private Sub PreserveOptions()
    m_OrbitalEquation.Instructions.Properties.PreserveOptionSettings = True
  End Sub

#End Region

#Region " FractalEquationControl Events "

  ''' <summary>
  ''' Any edit in feq marks the equation as out of sync. The freeze is held while the label and
  ''' button are updated.
  ''' </summary>
  Private Sub feq_Changed() Handles feq.Changed
    If Not m_Frozen Then
      m_Frozen = True
      ResetSyncControls(False)
      m_Frozen = False
    End If
  End Sub

  Private Sub feq_ChildrenChanged() Handles feq.ChildrenChanged
    If Not m_Frozen Then
      UpdateData()
      UpdateChildren()
    End If
  End Sub

#End Region

#Region " IPropertiesEditor Implementation "

  Private Function Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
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
      Case IPropertiesEditor.CommandType.Save
        HandleSave()
      Case IPropertiesEditor.CommandType.ResetProperties
        ResetProperties()
        UpdateData()
        UpdateChildren()
    End Select
  End Sub

  ''' <summary>
  ''' After a save, feq shows the current Id and Title, and the combo box is rebuilt so the current
  ''' equation's index is found again. This is done while frozen so the selection change does not
  ''' trigger Synchronize.
  ''' </summary>
  Private Sub MyObjects_Saved(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_MyObjects.Saved
    m_Frozen = True
    feq.UpdateIdentification(m_OrbitalEquation.Id, m_OrbitalEquation.Title)
    feq.UpdateData()
    ResetItemSelectorCombobox()
    m_Frozen = False
  End Sub
#End Region

End Class
End Namespace
