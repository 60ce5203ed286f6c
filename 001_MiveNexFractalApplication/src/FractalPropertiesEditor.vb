' A properties window for one fractal: a tree lists the fractal's editor nodes, and selecting a
' node builds that node's editor control and places it in the right-hand panel. Any edits in the
' outgoing editor are committed to the fractal before the editor is released. The toolbar sends
' commands to the current editor or runs preview, reset and help actions. Editors call back
' through ServiceRequest to rebuild the current subtree or relabel it. The form's client size is
' kept in GlobalState between sessions.
Imports MiveNex.Utilities
Imports MiveNex.FractalTools

Public Class FractalPropertiesEditor
  Implements IPropertiesEditorContainer

  '*********************************************************************
  ' Local declarations

  Private m_Fractal As Fractal
  ''' <summary>
  ''' The editor, its owning node, its control and the control's creation-time size are set together
  ''' in UpdateCurrentEditor and cleared together in ReleaseCurrentEditor.
  ''' </summary>
  Private m_CurrentEditor As IPropertiesEditor
  Private m_CurrentNode As TreeNode
  Private m_CurrentEditorNode As IPropertiesEditorNode
  Private m_CurrentEditorControl As Control
  Private m_CurrentEditorSize As Size
  ''' <summary>
  ''' When False, closing only hides the form so it can be shown again. The owner sets it before a
  ''' real close.
  ''' </summary>
  Private m_OwnerClosing As Boolean

  Public Sub New(ByVal f As Fractal)
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()
    Initialize()
    Reset(f)
  End Sub

  '*********************************************************************
  ' Resizing Events

  Protected Overrides Sub OnResize(ByVal e As EventArgs)
    tvw.Focus() 'put focus here so textbox moves off screen
    MyBase.OnResize(e)
  End Sub

  '*********************************************************************
  ' Closing Events

  <System.ComponentModel.Browsable(False)> Public Property OwnerClosing() As Boolean
    Get
      Return m_OwnerClosing
    End Get
    Set(ByVal Value As Boolean)
      m_OwnerClosing = Value
    End Set
  End Property

  Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
    ' Saved on every close attempt, hidden or real, so that Initialize restores the same size the
    ' next time the form is built.
    GlobalState.PropertiesEditorClientWidth = Me.ClientSize.Width
    GlobalState.PropertiesEditorClientHeight = Me.ClientSize.Height

    If m_OwnerClosing Then
      MyBase.OnClosing(e)
    Else
      Me.Hide()
      e.Cancel = True
    End If
  End Sub

  '*********************************************************************
  ' Initialization

  Private Sub Initialize()
    Me.ClientSize = New Size(GlobalState.PropertiesEditorClientWidth, GlobalState.PropertiesEditorClientHeight)
  End Sub

  ''' <summary>
  ''' Pushes the current editor's values into the fractal. Passing False skips CheckModified. With
  ''' no editor loaded it does nothing.
  ''' </summary>
  Public Sub UpdateData(Optional ByVal checkModified As Boolean = True)
    If m_CurrentEditor IsNot Nothing Then
      m_CurrentEditor.UpdateData()
      If checkModified Then
        m_Fractal.CheckModified()
      End If
    End If
  End Sub

  Public Sub Reset(ByVal f As Fractal)
    'Resets the PropertiesEditor to show the editors of the given fractal.

    Dim ed() As IPropertiesEditorNode
    Dim i As Integer

    m_Fractal = f
    ' Releases the old editor through its own node before the tree that holds those nodes is
    ' cleared.
    ReleaseCurrentEditor()
    tvw.Nodes.Clear()
    tvw.BeginUpdate()

    ed = m_Fractal.Editors()
    For i = 0 To ed.GetUpperBound(0)
      AddRoot(ed(i))
    Next i

    tvw.EndUpdate()

    ' Selecting the first root raises AfterSelect, which creates that root's editor.
    tvw.SelectedNode = tvw.Nodes(0)
  End Sub

  Private Sub AddRoot(ByVal ed As IPropertiesEditorNode)
    Dim nodeRoot As TreeNode

    nodeRoot = tvw.Nodes.Add(ed.Label())
    nodeRoot.Tag = ed
    ResetChildren(nodeRoot)
  End Sub

  ''' <summary>
  ''' Rebuilds the subtree under the selected node, for example after an editor has changed its
  ''' structure, and leaves that node expanded.
  ''' </summary>
  Private Sub ResetChildren()
    tvw.BeginUpdate()
    ResetChildren(m_CurrentNode)
    m_CurrentNode.Expand()
    tvw.EndUpdate()
  End Sub

  ''' <summary>
  ''' Recursively replaces a node's children with fresh TreeNodes built from its editor node's
  ''' Children. A Nothing array makes the node a leaf.
  ''' </summary>
  Private Sub ResetChildren(ByVal nodeRoot As TreeNode)
    Dim nodeChild As TreeNode
    Dim ed As IPropertiesEditorNode
    Dim children() As IPropertiesEditorNode
    Dim i As Integer

    ed = CType(nodeRoot.Tag, IPropertiesEditorNode)
    children = ed.Children()
    nodeRoot.Nodes.Clear()

    If children IsNot Nothing Then
      For i = 0 To children.GetUpperBound(0)
        nodeChild = nodeRoot.Nodes.Add(children(i).Label())
        nodeChild.Tag = children(i)
        ResetChildren(nodeChild)
      Next i
    End If
  End Sub


  '*********************************************************************
  ' Current Editor Functions

  Public Sub ReleaseCurrentEditor()
    panel.Controls.Clear()

    If m_CurrentEditorNode IsNot Nothing Then
      m_CurrentEditorNode.ReleaseEditor(m_CurrentEditor)
    End If

    m_CurrentEditorNode = Nothing
    m_CurrentEditor = Nothing
    m_CurrentEditorControl = Nothing
  End Sub

  Private Sub UpdateCurrentEditor(ByVal node As IPropertiesEditorNode)
    ' Commits the outgoing editor's edits before it is released. Otherwise they would be lost.
    UpdateData(True)
    ReleaseCurrentEditor()
    m_CurrentEditorNode = node
    ' The editor receives this form as its container, so it can query CodeViewActive and send
    ' ServiceRequest calls.
    m_CurrentEditor = m_CurrentEditorNode.CreateEditor(Me)
    m_CurrentEditorControl = m_CurrentEditor.Control()
    m_CurrentEditorSize = m_CurrentEditorControl.Size

    If m_CurrentEditorNode.IsInstructionsEditor() Then
      tbSave.Enabled = True
      tbCodeView.Enabled = True
      tbRefreshPropertyPages.Enabled = True
      tbPreviewFractal.Enabled = True
      tbOpenDocumentation.Enabled = True
      ' In code view, scrolling is left to the program window, which keeps its original size.
      panel.AutoScroll = Not tbCodeView.Pushed
    Else
      tbSave.Enabled = False
      tbCodeView.Enabled = False
      tbRefreshPropertyPages.Enabled = False
      tbPreviewFractal.Enabled = True
      tbOpenDocumentation.Enabled = True
      panel.AutoScroll = True
    End If

    m_CurrentEditorControl.Location = New Point(0, 0)
    panel.Controls.Add(m_CurrentEditorControl)
    ResizeEditor()
  End Sub

  Private Sub ResizeEditor()
    If m_CurrentEditorControl IsNot Nothing Then
      ' An 8-pixel margin is used. Example: with a 400x300 panel and ControlSize 350x500, the
      ' height stays 500 because it exceeds 292, and the width grows to 392.
      Dim pHeight As Int32 = panel.ClientSize.Height - 8
      Dim editorSize As Size
      Dim pWidth As Int32 = panel.ClientSize.Width - 8

      If m_CurrentEditorNode.IsInstructionsEditor() AndAlso tbCodeView.Pushed Then
        'in this case, we need to preserve the program window's original size
        editorSize = m_CurrentEditorSize
      Else
        'otherwise, give the editor a chance to resize
        editorSize = m_CurrentEditor.ControlSize()
      End If

      'try to fill visible area:
      If pHeight > editorSize.Height Then editorSize.Height = pHeight
      If pWidth > editorSize.Width Then editorSize.Width = pWidth

      m_CurrentEditorControl.Size = editorSize
    End If
  End Sub

  ''' <summary>
  ''' The stack holds the node and all its ancestors, so popping yields the root first, then each
  ''' node down to the given one.
  ''' </summary>
  Private Function ParentStack(ByVal node As TreeNode) As Stack
    Dim s As New Stack
    Do Until node Is Nothing
      s.Push(node)
      node = node.Parent
    Loop
    Return s
  End Function

  '*********************************************************************
  ' Toolbar support functions

  Private Sub SaveProgram()
    m_CurrentEditor.HandleCommand(IPropertiesEditor.CommandType.SaveProgram)
  End Sub

  Private Sub RefreshPropertyPages()
    m_CurrentEditor.HandleCommand(IPropertiesEditor.CommandType.Refresh)
  End Sub


  Private Sub ResetWorkingProperties()

    ' Button2 makes No the default answer, so pressing Enter leaves the properties unchanged.
    Dim result As New DialogResult

    result = MessageBox.Show("This action will reset the fractal properties to those " & _
        "used when the fractal was last displayed in the Fractal Window. Any changes you " & _
        "have made since you last displayed the fractal will be lost. Do you " & _
        "want to continue?", Application.ProductName, MessageBoxButtons.YesNo, _
        MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

    Select Case result
      Case DialogResult.Yes
        m_Fractal.ResetWorkingProperties()
      Case DialogResult.No
        'Do nothing...the user does not want to reset the properties.
    End Select
  End Sub


  '*********************************************************************
  ' All control button clicks get handled here

  Private Sub tbToolbar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbToolbar.ButtonClick
    Dim clicked As Boolean = True

    If clicked = (e.Button Is tbSave) Then
      SaveProgram()
    ElseIf clicked = (e.Button Is tbCodeView) Then
      ' Recreates the editor for the same node, so it is rebuilt according to the new
      ' CodeViewActive state and gets the matching size and scrolling.
      UpdateCurrentEditor(m_CurrentEditorNode)
    ElseIf clicked = (e.Button Is tbRefreshPropertyPages) Then
      RefreshPropertyPages()
    ElseIf clicked = (e.Button Is tbPreviewFractal) Then
      UpdateData(True)
      ' The preview window receives the result of Clone, not the fractal being edited.
      StartUp.PreviewWindow.ShowFractal(m_Fractal.Clone())
    ElseIf clicked = (e.Button Is tbResetProperties) Then
      ResetWorkingProperties()
    ElseIf clicked = (e.Button Is tbOpenDocumentation) Then
      CommonTools.OpenDocumentation(m_CurrentEditorNode.HelpPath())
    End If
  End Sub

  '*********************************************************************
  ' All click events dealing with the treeview get handled here

  Private Sub tvw_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvw.AfterSelect
    Dim node As IPropertiesEditorNode

    node = CType(e.Node.Tag, IPropertiesEditorNode)
    UpdateCurrentEditor(node)

    'Collapse all nodes which do not contain both the current node and the node containing the new selection
    If m_CurrentNode IsNot Nothing Then
      Dim stack1 As Stack = ParentStack(m_CurrentNode)
      Dim stack2 As Stack = ParentStack(e.Node)
      Dim node1 As TreeNode = CType(stack1.Pop(), TreeNode)
      Dim node2 As TreeNode = CType(stack2.Pop(), TreeNode)

      Do Until node1 IsNot node2
        If stack1.Count = 0 Then
          node1 = Nothing
          Exit Do
        ElseIf stack2.Count = 0 Then
          Exit Do
        Else
          node1 = CType(stack1.Pop(), TreeNode)
          node2 = CType(stack2.Pop(), TreeNode)
        End If
      Loop

      If node1 IsNot Nothing Then
        node1.Collapse()
      End If
    End If

    m_CurrentNode = e.Node
    m_CurrentNode.Expand()
  End Sub

  '*********************************************************************
  ' Panel functions

  Private Sub panel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles panel.Resize
    ResizeEditor()
  End Sub

  '*********************************************************************
  ' IPropertiesEditorContainer Functions

  Public Function CodeViewActive() As Boolean Implements IPropertiesEditorContainer.CodeViewActive
    ' Editors read this to decide whether to show program code or property pages.
    Return tbCodeView.Pushed
  End Function

  ''' <summary>
  ''' Called by the current editor. Both requests act on the selected tree node.
  ''' </summary>
  Public Sub ServiceRequest(ByVal type As IPropertiesEditorContainer.ServiceRequestType) Implements IPropertiesEditorContainer.ServiceRequest
    Select Case type
      Case IPropertiesEditorContainer.ServiceRequestType.ResetChildren
        ResetChildren()

      Case IPropertiesEditorContainer.ServiceRequestType.UpdateLabel
        Dim ed As IPropertiesEditorNode = CType(m_CurrentNode.Tag, IPropertiesEditorNode)
        m_CurrentNode.Text = ed.Label()
    End Select
  End Sub

End Class
