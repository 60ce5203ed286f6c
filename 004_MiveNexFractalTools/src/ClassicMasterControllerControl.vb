' Edits a ClassicMasterController through two checkboxes and an instructions text box. Reset
' stores the controller, its id and title, and the current layout sizes, then loads the controls
' while m_Frozen keeps their change events quiet. Later user edits raise Changed, and the
' transformation-array checkbox also raises ChildrenChanged. UpdateData writes the control values
' back into a controller. CodeView shrinks the control to its instructions box and restores it
' using the sizes Reset stored, so Reset must run first; both constructors do this.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
'Control to wrap Classic Master Controller.
Public Class ClassicMasterControllerControl : Inherits System.Windows.Forms.UserControl : Implements IObjectControl

    'Constructor.
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Reset values to defaults, set to defaults.
        Reset(New ClassicMasterController)

    End Sub
    'Constructor with Equation.
    Public Sub New(ByVal eq As ClassicMasterController)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Reset values to defaults, set to defaults.
        Reset(eq)

    End Sub
    ''' <summary>
    ''' Font is cleared before the old font is disposed, so the control never holds a disposed font.
    ''' Any exception is swallowed, including the one thrown when Font is already Nothing.
    ''' </summary>
    Private Sub DisposeFonts()

        Try
            Dim tmpFont As System.Drawing.Font = Font
            Font = Nothing
            tmpFont.Dispose()
        Catch ex As System.Exception
        End Try

    End Sub
    Public Event ChildrenChanged()
    Public Event Changed()
    Private m_IterationController As ClassicMasterController

    'Control manipulation.
    Private m_Frozen As Boolean = True
    Private m_Id As System.Guid
    Private m_Title As String
    ''' <summary>
    ''' These three layout values are captured in Reset and are what CodeView(False) puts back.
    ''' </summary>
    Private m_ControlSize As System.Drawing.Size
    Private m_CodeSize As System.Drawing.Size
    Private m_CodeLocation As System.Drawing.Point


    ''' <summary>
    ''' m_Frozen stays True while the controls are loaded, so their CheckedChanged and TextChanged
    ''' handlers raise no events. The final UpdateEnabled(False) then skips writing back the values
    ''' it just read.
    ''' </summary>
    Public Sub Reset(ByVal obj As ClassicMasterController)

        'Don't let control changes fire events.
        m_Frozen = True

        m_IterationController = obj
        m_Id = obj.Id
        m_Title = obj.Title
        m_ControlSize = Me.Size
        m_CodeSize = gbInstructions.Size
        m_CodeLocation = gbInstructions.Location

        'Load controls.
        chkTransformationArrayActive.Checked = obj.Instructions.TransformationArrayActive
        chkForceExecution.Checked = obj.Instructions.ForceExecution
        txtInstructions.Text = obj.Instructions.Instructions

        'Let control changes fire events.
        m_Frozen = False

        'Force an update.
        UpdateEnabled(False)
    End Sub
    ''' <summary>
    ''' For example, if m_ControlSize is 400x300, code view makes both the control and
    ''' gbInstructions 400x48, with the group box at 0,0.
    ''' </summary>
    Public Sub CodeView(ByVal enabled As Boolean)
        gbMain.Visible = Not enabled

        gbInstructions.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top

        If enabled Then
            Dim tmpHeight As System.Drawing.Size = m_ControlSize
            tmpHeight.Height = 48

            Me.Size = tmpHeight

            gbInstructions.Location = New System.Drawing.Point(0, 0)
            gbInstructions.Size = tmpHeight

        Else
            Me.Size = m_ControlSize

            gbInstructions.Location = m_CodeLocation
            gbInstructions.Size = m_CodeSize
        End If

        gbInstructions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)

    End Sub
    Public Sub UpdateIdentification(ByVal id As Guid, ByVal title As String)
        m_Id = id
        m_Title = title
    End Sub
    Public Sub UpdateData()
        UpdateData(m_IterationController)
    End Sub
    ''' <summary>
    ''' The id and title come from the stored fields, not from obj. Any controller can be filled,
    ''' which ObjectMatch relies on.
    ''' </summary>
    Public Sub UpdateData(ByVal obj As ClassicMasterController)

        obj.Id = m_Id
        obj.Title = m_Title

        obj.Instructions.ResetTransformationArrayActive(chkTransformationArrayActive.Checked)
        obj.Instructions.ForceExecution = chkForceExecution.Checked
        obj.Instructions.Reset(txtInstructions.Text)
    End Sub
    ''' <summary>
    ''' This does nothing while frozen. With refreshData False it also skips the write-back.
    ''' </summary>
    Private Sub UpdateEnabled(Optional ByVal refreshData As Boolean = True)
        If Not m_Frozen Then

            'Update Equation.
            If refreshData Then UpdateData()
        End If
    End Sub
    ''' <summary>
    ''' This is ignored while the control is frozen. Because it ends with UpdateEnabled(True), the
    ''' loaded values are written into the held controller, not into obj.
    ''' </summary>
    Public Sub UpdateController(ByVal obj As ClassicMasterController)
        If Not m_Frozen Then

            'Don't let control changes fire events.
            m_Frozen = True

            m_Id = obj.Id
            m_Title = obj.Title

            'Load controls.
            chkTransformationArrayActive.Checked = obj.Instructions.TransformationArrayActive
            chkForceExecution.Checked = obj.Instructions.ForceExecution
            txtInstructions.Text = obj.Instructions.Instructions

            'Let control changes fire events.
            m_Frozen = False

            'Force an update.
            UpdateEnabled(True)

        End If
    End Sub
    Protected Overloads Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        ' The rich text box is redrawn after each resize so its content follows the new layout.
        txtInstructions.Refresh()
    End Sub
    Private Overloads Sub HandleChange()
        If Not m_Frozen Then
            RaiseEvent Changed()
        End If
    End Sub
    Private Overloads Sub HandleChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkForceExecution.CheckedChanged, txtInstructions.TextChanged
        HandleChange()
    End Sub
    Private Overloads Sub HandleChildrenChange()
        If Not m_Frozen Then
            RaiseEvent ChildrenChanged()
        End If
    End Sub
    ''' <summary>
    ''' The transformation-array checkbox raises ChildrenChanged first and then Changed. Both are
    ''' suppressed while frozen.
    ''' </summary>
    Private Overloads Sub HandleChildrenChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTransformationArrayActive.CheckedChanged
        HandleChildrenChange()
        HandleChange()
    End Sub
    Private Function IObjectControl_Control() As System.Windows.Forms.Control Implements IObjectControl.Control
        Return Me
    End Function
    Private Function IObjectControl_ControlSize() As System.Drawing.Size Implements IObjectControl.ControlSize
        Return m_ControlSize
    End Function
    Private Sub IObjectControl_Reset(ByVal obj As Object, ByVal isReadOnly As Boolean) Implements IObjectControl.Reset

        ' A non-ClassicMasterController argument makes DirectCast throw InvalidCastException.
        ' Read-only mode disables the main group box and locks the text instead of hiding them.
        Reset(DirectCast(obj, ClassicMasterController))
        gbMain.Enabled = Not isReadOnly
        txtInstructions.ReadOnly = isReadOnly

    End Sub
    Private Sub IObjectControl_UpdateData() Implements IObjectControl.UpdateData
        UpdateData()
    End Sub
    Private Function IObjectControl_ObjectId() As System.Guid Implements IObjectControl.ObjectId
        Return m_Id
    End Function
    Private Function IObjectControl_Instructions() As Utilities.RichTextBoxEx Implements IObjectControl.Instructions
        Return txtInstructions
    End Function
    Private Property Title() As String Implements IObjectControl.Title
        Get
            Return m_Title
        End Get
        Set(ByVal title As String)
            m_Title = title
            ' Unlike UpdateIdentification, setting the title here also pushes it straight into the
            ' held controller, without waiting for UpdateData.
            m_IterationController.Title = m_Title
        End Set
    End Property
    ''' <summary>
    ''' This returns False for any other instance without comparing values. For the held instance, a
    ''' fresh controller is filled from the current control values and compared with con, so the
    ''' result is True only when nothing has been edited since the controller was last synced.
    ''' </summary>
    Private Function IObjectControl_ObjectMatch(ByVal obj As Object) As Boolean Implements IObjectControl.ObjectMatch

        Dim con As ClassicMasterController

        'Get the controller.
        con = DirectCast(obj, ClassicMasterController)

        'Check if the instance matches.
        If con Is m_IterationController Then

            'Get the controller.
            Dim con2 As New ClassicMasterController
            UpdateData(con2)

            'Check if the values match.
            Return con.Equals(con2, False)
        End If

        Return False

    End Function
    Private Sub IObjectControl_CodeView(ByVal enabled As Boolean) Implements IObjectControl.CodeView
        CodeView(enabled)
    End Sub
End Class
End Namespace
