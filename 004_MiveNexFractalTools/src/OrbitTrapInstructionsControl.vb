' A Windows Forms user control for editing an OrbitTrapInstructions object: two check boxes for
' the transformation-array and force-execution flags, and a rich text box for the instruction
' text. Reset loads an object into the controls, and UpdateData writes the control state back. The
' m_Frozen flag is raised during loading so the change handlers stay silent and do not raise
' Changed or ChildrenChanged. The IObjectControl members let a host load, save, compare and resize
' the editor without knowing its concrete type.
Imports MiveNex.Utilities
Imports MiveNex

Namespace MiveNex.FractalTools
Public Class OrbitTrapInstructionsControl
    Implements IObjectControl

    Delegate Sub ChangedEventHandler()
    Public Event Changed As ChangedEventHandler

    Delegate Sub ChildrenChangedEventHandler()
    Public Event ChildrenChanged As ChildrenChangedEventHandler

#Region " Constructors "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Reset(New OrbitTrapInstructions)
    End Sub

    Public Sub New(ByVal trap As OrbitTrapInstructions)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Reset(trap)
    End Sub

#End Region

#Region " Fonts "
    Private Sub DisposeFonts()
        Try
            Dim thisfont As Font = Me.Font
            Me.Font = Nothing
            thisfont.Dispose()

        Catch ex As Exception


        End Try
    End Sub
#End Region

#Region " Reset "
    ''' <summary>
    ''' While m_Frozen is set, the change handlers return early. The current control size and the
    ''' instruction group's layout are saved here as the full layout that CodeView restores. Passing
    ''' False to UpdateEnabled keeps the values just loaded from being written straight back.
    ''' </summary>
    Public Sub Reset(ByVal trap As OrbitTrapInstructions)

        m_Frozen = True
        m_OrbitTrapInstructions = trap

        m_Id = m_OrbitTrapInstructions.Id
        m_Title = m_OrbitTrapInstructions.Title
        m_ControlSize = Me.Size
        m_CodeSize = gbInstructions.Size
        m_CodeLocation = gbInstructions.Location

        chkTransformationArrayActive.Checked = m_OrbitTrapInstructions.Instructions.TransformationArrayActive
        chkForceExecution.Checked = m_OrbitTrapInstructions.Instructions.ForceExecution

        txtInstructions.Text = m_OrbitTrapInstructions.Instructions.Instructions

        m_Frozen = False
        UpdateEnabled(False)

    End Sub


#End Region

#Region " Properties "
    ''' <summary>
    ''' The group box's anchor is reduced to Left and Top before resizing, so shrinking the control
    ''' does not also stretch it. Afterward all four anchors are restored so it follows later
    ''' resizes. For example, with a saved size of 400x300, code view gives a control and group box
    ''' of 400x48 at the origin.
    ''' </summary>
    Public Sub CodeView(ByVal enabled As Boolean)

        gbMain.Visible = Not enabled

        gbInstructions.Anchor = AnchorStyles.Left Or AnchorStyles.Top

        If enabled Then

            Dim newsize As Size = m_ControlSize
            newsize.Height = 48
            Me.Size = newsize
            gbInstructions.Location = New Point(0, 0)
            gbInstructions.Size = newsize

        Else

            Me.Size = m_ControlSize
            gbInstructions.Location = m_CodeLocation
            gbInstructions.Size = m_CodeSize

        End If

        gbInstructions.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right

    End Sub
#End Region

#Region " Update "

    Private m_OrbitTrapInstructions As OrbitTrapInstructions
    ''' <summary>
    ''' Starts True so events raised while InitializeComponent sets up the controls are ignored
    ''' until the first Reset finishes.
    ''' </summary>
    Private m_Frozen As Boolean = True

    Private m_Id As Guid
    Private m_Title As String
    Private m_ControlSize As Size
    Private m_CodeSize As Size
    Private m_CodeLocation As Point

    ''' <summary>
    ''' Only stores the values; they reach the bound object on the next UpdateData.
    ''' </summary>
    Public Sub UpdateIdentification(ByVal id As Guid, ByVal title As String)
        m_Id = id
        m_Title = title
    End Sub

    Public Sub UpdateData()
        UpdateData(m_OrbitTrapInstructions)
    End Sub

    ''' <summary>
    ''' Writes into whatever object is passed, not only the bound one. ExtObjectMatch uses this to
    ''' build a snapshot of the editor state.
    ''' </summary>
    Public Sub UpdateData(ByVal obj As OrbitTrapInstructions)
        obj.Id = m_Id
        obj.Title = m_Title
        obj.Instructions.ResetTransformationArrayActive(chkTransformationArrayActive.Checked)
        obj.Instructions.ForceExecution = chkForceExecution.Checked
        obj.Instructions.Reset(txtInstructions.Text)
    End Sub

    ''' <summary>
    ''' Writes back to the bound object only when not frozen and refreshData is True.
    ''' </summary>
    Private Sub UpdateEnabled(Optional ByVal refreshData As Boolean = True)

        If Not m_Frozen Then

            If refreshData Then
                UpdateData()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Ignored while frozen, so a call made during loading is dropped. The values come from obj,
    ''' but the bound object stays the same. UpdateEnabled(True) then copies those values into the
    ''' bound object.
    ''' </summary>
    Public Sub UpdateOrbitTrap(ByVal obj As OrbitTrapInstructions)
        If Not m_Frozen Then

            m_Frozen = True

            m_Id = obj.Id
            m_Title = obj.Title
            chkTransformationArrayActive.Checked = obj.Instructions.TransformationArrayActive
            chkForceExecution.Checked = obj.Instructions.ForceExecution

            txtInstructions.Text = obj.Instructions.Instructions

            m_Frozen = False
            UpdateEnabled(True)

        End If
    End Sub

#End Region

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        txtInstructions.Refresh()
    End Sub

#Region " Handle Change "
    Private Sub HandleChange()
        If m_Frozen Then
            Return
        End If
        RaiseEvent Changed()
    End Sub

    Private Sub HandleChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkForceExecution.CheckedChanged, txtInstructions.TextChanged
        HandleChange()
    End Sub

    Private Sub HandleChildrenChange()
        If m_Frozen Then
            Return
        End If
        RaiseEvent ChildrenChanged()
    End Sub

    ''' <summary>
    ''' The transformation-array box raises ChildrenChanged first, then the ordinary Changed event.
    ''' </summary>
    Private Sub HandleChildrenChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTransformationArrayActive.CheckedChanged
        HandleChildrenChange()
        HandleChange()
    End Sub
#End Region

#Region "Interface Implementations"

    Private Function ExtControl() As System.Windows.Forms.Control Implements IObjectControl.Control
        Return Me
    End Function

    Private Function ExtControlSize() As System.Drawing.Size Implements IObjectControl.ControlSize
        Return m_ControlSize
    End Function

    ''' <summary>
    ''' In read-only mode the check-box group is disabled and the text becomes read-only. Nothing in
    ''' Reset turns them back on.
    ''' </summary>
    Private Sub ExtReset(ByVal obj As Object, ByVal isReadOnly As Boolean) Implements IObjectControl.Reset

        Reset(DirectCast(obj, OrbitTrapInstructions))
        If isReadOnly Then
            gbMain.Enabled = False
            txtInstructions.ReadOnly = True
        End If

    End Sub

    Private Sub ExtUpdateData() Implements IObjectControl.UpdateData
        UpdateData()
    End Sub

    Private Function ExtObjectId() As System.Guid Implements IObjectControl.ObjectId
        Return m_Id
    End Function

    Private Function ExtInstructions() As Utilities.RichTextBoxEx Implements IObjectControl.Instructions
        Return txtInstructions
    End Function

    Private Property ExtTitle() As String Implements IObjectControl.Title
        Get
            Return m_Title
        End Get
        Set(ByVal value As String)
            ' Unlike UpdateIdentification, this pushes the title into the bound object right away.
            m_Title = value
            m_OrbitTrapInstructions.Title = m_Title
        End Set
    End Property

    ''' <summary>
    ''' Returns True only for the same instance that is bound, and only if it equals a fresh object
    ''' filled from the current control state. In other words, it reports that the bound object
    ''' already reflects the editor. Any other object returns False.
    ''' </summary>
    Private Function ExtObjectMatch(ByVal obj As Object) As Boolean Implements IObjectControl.ObjectMatch

        Dim trap As OrbitTrapInstructions = DirectCast(obj, OrbitTrapInstructions)

        If trap Is m_OrbitTrapInstructions Then

            Dim new_trap As OrbitTrapInstructions = New OrbitTrapInstructions
            UpdateData(new_trap)
            Return trap.Equals(new_trap, False)

        End If

        Return False

    End Function

    Private Sub ExtCodeView(ByVal enabled As Boolean) Implements IObjectControl.CodeView
        CodeView(enabled)
    End Sub

#End Region

End Class
End Namespace
