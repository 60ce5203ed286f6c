' A Windows Forms control that edits one OrbitTrapMasterController. Two check boxes and a rich
' text box mirror its Instructions, and its Id and Title are kept in fields. Reset and
' UpdateController copy a controller into the widgets while m_Frozen is set, so the change events
' that this fires raise nothing. UpdateData copies the widgets back out. User edits raise Changed;
' toggling the transformation-array box raises ChildrenChanged first. The IObjectControl region
' exposes these operations through that interface.
Imports MiveNex.Utilities
Namespace MiveNex.FractalTools
Partial Public Class OrbitTrapMasterControllerControl
    Implements IObjectControl

    ''' <summary>
    ''' Binding a new controller here means m_OrbitTrapMasterController is set as soon as
    ''' construction ends.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Reset(New OrbitTrapMasterController)

    End Sub

    Public Sub New(ByVal eq As OrbitTrapMasterController)
        InitializeComponent()
        Reset(eq)
    End Sub

    ''' <summary>
    ''' The control's Font is cleared before the old font is disposed, so the control no longer
    ''' refers to a disposed font; any exception is swallowed.
    ''' </summary>
    Private Sub DisposeFonts()
        Try
            Dim f As Font = Me.Font
            Me.Font = Nothing : f.Dispose()
        Catch ex As Exception
            'ignore
        End Try
    End Sub

    Public Event ChildrenChanged()
    Public Event Changed()

    Private m_OrbitTrapMasterController As OrbitTrapMasterController
    ''' <summary>
    ''' Starts True so that widget events fired while the form is built raise neither Changed nor
    ''' ChildrenChanged.
    ''' </summary>
    Private m_Frozen As Boolean = True

    Private m_Id As Guid
    Private m_Title As String
    ''' <summary>
    ''' These three sizes are recorded in Reset and are what CodeView(False) restores.
    ''' </summary>
    Private m_ControlSize As Size
    Private m_CodeSize As Size
    Private m_CodeLocation As Point

    Public Sub Reset(ByVal obj As OrbitTrapMasterController)
        m_Frozen = True
        m_OrbitTrapMasterController = obj
        m_Id = m_OrbitTrapMasterController.Id
        m_Title = m_OrbitTrapMasterController.Title
        ' Taken from the current layout. If code view is on when Reset runs, the 48-pixel height
        ' is what CodeView(False) later restores.
        m_ControlSize = Me.Size
        m_CodeSize = gbInstructions.Size
        m_CodeLocation = gbInstructions.Location
        chkTransformationArrayActive.Checked = m_OrbitTrapMasterController.Instructions.TransformationArrayActive
        chkForceExecution.Checked = m_OrbitTrapMasterController.Instructions.ForceExecution
        txtInstructions.Text = m_OrbitTrapMasterController.Instructions.Instructions
        m_Frozen = False
        ' With refreshData False this only checks m_Frozen, so loading never writes back into the
        ' controller.
        UpdateEnabled(False)
    End Sub

    ''' <summary>
    ''' When enabled, gbMain is hidden and the control shrinks to 48 pixels high at its recorded
    ''' width, for example 400x300 becomes 400x48, with the instructions box filling it from the
    ''' origin. The anchor is held at Top|Left while sizes change, then restored to all four edges.
    ''' </summary>
    Public Sub CodeView(ByVal enabled As Boolean)
        gbMain.Visible = Not enabled
        gbInstructions.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        If enabled Then
            Dim sz As Size = m_ControlSize : sz.Height = 48
            Me.Size = sz
            gbInstructions.Location = New Point(0, 0)
            gbInstructions.Size = sz
        Else
            Me.Size = m_ControlSize
            gbInstructions.Location = m_CodeLocation
            gbInstructions.Size = m_CodeSize
        End If
        gbInstructions.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
    End Sub

    Public Sub UpdateIdentification(ByVal id As Guid, ByVal title As String)
        m_Id = id
        m_Title = title
    End Sub

    Public Sub UpdateData()
        UpdateData(m_OrbitTrapMasterController)
    End Sub

    ''' <summary>
    ''' Writes Id, Title, both flags and the text into obj. ObjectMatch uses this with a scratch
    ''' controller, so the bound one is left untouched.
    ''' </summary>
    Public Sub UpdateData(ByVal obj As OrbitTrapMasterController)
        obj.Id = m_Id
        obj.Title = m_Title
        obj.Instructions.ResetTransformationArrayActive(chkTransformationArrayActive.Checked)
        obj.Instructions.ForceExecution = chkForceExecution.Checked
        obj.Instructions.Reset(txtInstructions.Text)
    End Sub

    Private Sub UpdateEnabled(Optional ByVal refreshData As Boolean = True)
        If m_Frozen Then Return
        If refreshData Then UpdateData()
    End Sub

    ''' <summary>
    ''' Does nothing while frozen. Afterwards UpdateEnabled() writes the widgets into the bound
    ''' controller, not into obj.
    ''' </summary>
    Public Sub UpdateController(ByVal obj As OrbitTrapMasterController)
        If m_Frozen Then Return
        m_Frozen = True
        m_Id = obj.Id
        m_Title = obj.Title
        chkTransformationArrayActive.Checked = obj.Instructions.TransformationArrayActive
        chkForceExecution.Checked = obj.Instructions.ForceExecution
        txtInstructions.Text = obj.Instructions.Instructions
        m_Frozen = False
        UpdateEnabled()
    End Sub

    Private Sub HandleChange()
        If Not m_Frozen Then RaiseEvent Changed()
    End Sub

    Private Sub HandleChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInstructions.TextChanged, chkForceExecution.CheckedChanged
        HandleChange()
    End Sub

    Private Sub HandleChildrenChange()
        If Not m_Frozen Then RaiseEvent ChildrenChanged()
    End Sub

    Private Sub HandleChildrenChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTransformationArrayActive.CheckedChanged
        HandleChildrenChange()
        HandleChange()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        txtInstructions.Refresh()
    End Sub

#Region " IObjectControl "

    Private Function GetControl() As System.Windows.Forms.Control Implements IObjectControl.Control
        Return Me
    End Function

    Private Function GetControlSize() As System.Drawing.Size Implements IObjectControl.ControlSize
        Return m_ControlSize
    End Function

    ''' <summary>
    ''' Read-only mode disables gbMain and locks the text. Reset does not touch these settings, so a
    ''' later Reset leaves them locked.
    ''' </summary>
    Private Sub Reset(ByVal obj As Object, ByVal isReadOnly As Boolean) Implements IObjectControl.Reset
        Reset(CType(obj, OrbitTrapMasterController))
        If isReadOnly Then
            gbMain.Enabled = False
            txtInstructions.ReadOnly = True
        End If
    End Sub

    Private Sub UpdateData_IObjectControl() Implements IObjectControl.UpdateData
        UpdateData()
    End Sub

    Private Function GetObjectId() As System.Guid Implements IObjectControl.ObjectId
        Return m_Id
    End Function

    Private Function GetInstructions() As MiveNex.Utilities.RichTextBoxEx Implements IObjectControl.Instructions
        Return txtInstructions
    End Function

    Private Property IObjectControl_Title() As String Implements IObjectControl.Title
        Get
            Return m_Title
        End Get
        Set(ByVal value As String)
            m_Title = value
            ' Unlike the other fields, the title is pushed into the bound controller at once
            ' rather than waiting for UpdateData.
            m_OrbitTrapMasterController.Title = m_Title
        End Set
    End Property

    ''' <summary>
    ''' Only the bound instance can match; any other object, or Nothing, gives False. The widgets
    ''' are copied into a fresh controller and compared with Equals(..., False), so True means the
    ''' widgets still agree with the bound controller.
    ''' </summary>
    Private Function ObjectMatch(ByVal obj As Object) As Boolean Implements IObjectControl.ObjectMatch
        Dim controller As OrbitTrapMasterController = CType(obj, OrbitTrapMasterController)
        If controller Is m_OrbitTrapMasterController Then
            Dim otherController As New OrbitTrapMasterController
            UpdateData(otherController)
            Return controller.Equals(otherController, False)
        Else
            Return False
        End If
    End Function

    Private Sub CodeView_IObjectControl(ByVal enabled As Boolean) Implements IObjectControl.CodeView
        Me.CodeView(enabled)
    End Sub

#End Region

End Class
End Namespace
