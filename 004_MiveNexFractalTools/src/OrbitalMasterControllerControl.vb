' Provides a Windows Forms editor for one OrbitalMasterController. Reset copies the controller's
' Id, Title and instruction settings into the two check boxes and the text box. User edits raise
' Changed, and the transformation-array check box also raises ChildrenChanged. UpdateData writes
' the on-screen state back into a controller. m_Frozen is True while fields are set from code, so
' those assignments neither raise events nor write back. The IObjectControl members let a host
' drive the control generically, including a collapsed code-only view.
Namespace MiveNex.FractalTools
Partial Public Class OrbitalMasterControllerControl : Implements IObjectControl
  ''' <summary>
  ''' Font is detached before it is disposed, and any exception during the swap is ignored.
  ''' </summary>
  Private Sub DisposeFonts()
    Try
      'free font resources
      Dim myFont As System.Drawing.Font = Font
      Font = Nothing
      myFont.Dispose()
    Catch ex As System.Exception
    End Try
  End Sub
  Private m_OrbitalMasterController As OrbitalMasterController
  ''' <summary>
  ''' Starts True so handlers fired during InitializeComponent raise nothing until Reset clears it.
  ''' </summary>
  Private m_Frozen As Boolean = True
  Private m_Id As System.Guid
  Private m_Title As String
  ''' <summary>
  ''' Captured by Reset and restored by CodeView(False).
  ''' </summary>
  Private m_ControlSize As System.Drawing.Size, m_CodeSize As System.Drawing.Size, m_CodeLocation As System.Drawing.Point

#Region "Events"
  Public Event ChildrenChanged()
  Public Event Changed()
#End Region
#Region "New"
  Public Sub New()
    MyBase.New()
    InitializeComponent()
    Reset(New OrbitalMasterController())
  End Sub
  Public Sub New(ByVal eq As OrbitalMasterController)
    MyBase.New()
    InitializeComponent()
    Reset(eq)
  End Sub
#End Region

#Region "Methods"
#Region "Public"
  ''' <summary>
  ''' The layout is saved here. If CodeView(True) ran before a Reset, the saved sizes would be the
  ''' collapsed ones. UpdateEnabled(False) avoids writing the freshly loaded values straight back.
  ''' </summary>
  Public Sub Reset(ByVal obj As OrbitalMasterController)
    m_Frozen = True
    m_OrbitalMasterController = obj
    m_Id = m_OrbitalMasterController.Id
    m_Title = m_OrbitalMasterController.Title
    m_ControlSize = Size
    m_CodeSize = gbInstructions.Size
    m_CodeLocation = gbInstructions.Location
    chkTransformationArrayActive.Checked = m_OrbitalMasterController.Instructions.TransformationArrayActive
    chkForceExecution.Checked = m_OrbitalMasterController.Instructions.ForceExecution
    txtInstructions.Text = m_OrbitalMasterController.Instructions.Instructions
    m_Frozen = False
    UpdateEnabled(False)
  End Sub
  Public Sub CodeView(ByVal enabled As Boolean)
    gbMain.Visible = Not enabled
    ' Anchoring only Top and Left while resizing keeps the group box from stretching before it is
    ' repositioned. The full anchor is restored afterwards.
    gbInstructions.Anchor = CType(AnchorStyles.Top Or AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
    If enabled Then
      Dim newSize As System.Drawing.Size = m_ControlSize
      ' For example, a saved size of 400x300 collapses to 400x48, with the instructions box
      ' filling it from the origin.
      newSize.Height = 48
      Me.Size = newSize
      gbInstructions.Location = New System.Drawing.Point(0, 0)
      gbInstructions.Size = newSize
    Else
      Size = m_ControlSize
      gbInstructions.Location = m_CodeLocation
      gbInstructions.Size = m_CodeSize
    End If
    gbInstructions.Anchor = CType(AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
  End Sub
  Public Sub UpdateIdentification(ByVal id As System.Guid, ByVal title As String)
    m_Id = id
    m_Title = title
  End Sub
  Public Sub UpdateData()
    UpdateData(m_OrbitalMasterController)
  End Sub
  ''' <summary>
  ''' Id and Title come from the fields, not from the edited controller, so values set by
  ''' UpdateIdentification take effect here.
  ''' </summary>
  Public Sub UpdateData(ByVal obj As OrbitalMasterController)
    obj.Id = m_Id
    obj.Title = m_Title
    obj.Instructions.ResetTransformationArrayActive(chkTransformationArrayActive.Checked)
    obj.Instructions.ForceExecution = chkForceExecution.Checked
    obj.Instructions.Reset(txtInstructions.Text)
  End Sub
  Private Sub UpdateEnabled(Optional ByVal refreshData As Boolean = True)
    If Not m_Frozen Then
      If refreshData Then UpdateData()
    End If
  End Sub
  ''' <summary>
  ''' Ignored entirely while frozen. After refreshing the fields, UpdateEnabled writes them into
  ''' m_OrbitalMasterController, not into obj.
  ''' </summary>
  Public Sub UpdateController(ByVal obj As OrbitalMasterController)
    If Not m_Frozen Then
      m_Frozen = True
      m_Id = obj.Id
      m_Title = obj.Title
      chkTransformationArrayActive.Checked = obj.Instructions.TransformationArrayActive
      chkForceExecution.Checked = obj.Instructions.ForceExecution
      txtInstructions.Text = obj.Instructions.Instructions
      m_Frozen = False
      UpdateEnabled()
    End If
  End Sub

#End Region
#Region "Overrides"
  Protected Overloads Overrides Sub OnResize(ByVal e As System.EventArgs)
    MyBase.OnResize(e)
    txtInstructions.Refresh()
  End Sub
#End Region
#End Region
#Region "Handlers"
  Private Sub HandleChange()
    If Not m_Frozen Then
      RaiseEvent Changed()
    End If
  End Sub
  Private Sub HandleChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    txtInstructions.TextChanged, chkForceExecution.CheckedChanged
    HandleChange()
  End Sub
  Private Sub HandleChildrenChange()
    If Not m_Frozen Then
      RaiseEvent ChildrenChanged()
    End If
  End Sub
  ''' <summary>
  ''' Raises ChildrenChanged first, then Changed.
  ''' </summary>
  Private Sub HandleChildrenChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    chkTransformationArrayActive.CheckedChanged
    HandleChildrenChange()
    HandleChange()
  End Sub
#End Region
#Region "IObjectControl"
  Private Function ControlIOC() As System.Windows.Forms.Control Implements IObjectControl.Control
    Return Me
  End Function
  Private Function ControlSize() As System.Drawing.Size Implements IObjectControl.ControlSize
    Return m_ControlSize
  End Function
  ''' <summary>
  ''' Read-only mode disables gbMain and locks the text. A later call with isReadOnly False does not
  ''' undo this.
  ''' </summary>
  Private Sub Reset(ByVal obj As Object, ByVal isReadOnly As Boolean) Implements IObjectControl.Reset
    Reset(CType(obj, OrbitalMasterController))
    If isReadOnly Then
      gbMain.Enabled = False
      txtInstructions.ReadOnly = True
    End If
  End Sub
  Private Sub UpdateDataIOC() Implements IObjectControl.UpdateData
    UpdateData()
  End Sub
  Private Function ObjectId() As System.Guid Implements IObjectControl.ObjectId
    Return m_Id
  End Function
  Private Function Instructions() As Utilities.RichTextBoxEx Implements IObjectControl.Instructions
    Return txtInstructions
  End Function
  Private Property Title() As String Implements IObjectControl.Title
    Get
      Return m_Title
    End Get
    Set(ByVal value As String)
      m_Title = value
      m_OrbitalMasterController.Title = m_Title
    End Set
  End Property
  ''' <summary>
  ''' True only when obj is the very instance being edited and a new controller filled from the
  ''' on-screen values compares equal to it under Equals(..., False).
  ''' </summary>
  Private Function ObjectMatch(ByVal obj As Object) As Boolean Implements IObjectControl.ObjectMatch
    Dim tmp As OrbitalMasterController = CType(obj, OrbitalMasterController)
    If tmp Is m_OrbitalMasterController Then
      Dim newController As New OrbitalMasterController : UpdateData(newController)
      Return tmp.Equals(newController, False)
    End If
    Return False
  End Function
  Private Sub IObjectControl_CodeView(ByVal enabled As Boolean) Implements IObjectControl.CodeView
    CodeView(enabled)
  End Sub
#End Region
End Class
End Namespace
