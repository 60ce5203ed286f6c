' Edits a FractalEquation through a WinForms user control. Reset loads the equation's values into
' the combo box, check boxes, value boxes and instruction text, and UpdateData writes them back to
' an equation. The m_Frozen flag blocks the Changed and ChildrenChanged events and the
' enabled-state refresh while fields are filled from code. CodeView switches between the full
' layout and a compact view holding only the instructions group, using sizes captured in Reset, so
' Reset must come first. The IObjectControl members forward to these methods so a host can drive
' the control generically.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class FractalEquationControl
    Inherits System.Windows.Forms.UserControl
    Implements IObjectControl

    '****************************************************************************************************************************
    'Class fields and properties
    '****************************************************************************************************************************
    Private m_FractalEquation As FractalEquation
    ''' <summary>
    ''' Starts True so control events fired before the first Reset raise nothing; Reset and
    ''' UpdateEquation set it again while they fill the controls.
    ''' </summary>
    Private m_Frozen As Boolean = True

    Private m_Id As Guid
    Private m_Title As String

    ''' <summary>
    ''' These three layout values are captured in Reset and restored by CodeView(False); calling
    ''' CodeView before Reset would apply the default empty Size and Point.
    ''' </summary>
    Private m_ControlSize As Size
    Private m_CodeSize As Size
    Private m_CodeLocation As Point

    Public Event ChildrenChanged()
    Public Event Changed()
    '****************************************************************************************************************************
    'Class Methods
    '****************************************************************************************************************************
    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Detaches the font from the control before disposing it, and ignores any exception from
    ''' either step.
    ''' </summary>
    Private Sub DisposeFonts()
        Try
            Dim f As Font = Me.Font
            Me.Font = Nothing
            f.Dispose()
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Freezes the control, keeps the given equation, copies its identity and captures the current
    ''' layout before filling every input from the equation.
    ''' </summary>
    Public Sub Reset(ByVal obj As FractalEquation)
        m_Frozen = True
        m_FractalEquation = obj
        m_Id = m_FractalEquation.Id
        m_Title = m_FractalEquation.Title
        m_ControlSize = Size
        m_CodeSize = gbInstructions.Size
        m_CodeLocation = gbInstructions.Location
        cboType.Items.Clear()
        cboType.Items.AddRange(FractalEquation.EquationTypeDescriptors)
        ' The combo index is the enum's integer value, so an equation whose Type is 2 selects the
        ' third descriptor; UpdateData applies the reverse cast.
        cboType.SelectedIndex = CInt(m_FractalEquation.Type)
        chkIsJulia.Checked = m_FractalEquation.IsJulia
        txtJuliaC.Value = m_FractalEquation.JuliaC
        txtInitialZ.Value = m_FractalEquation.InitialZ
        txtMaxPower.Value = m_FractalEquation.MaxPower
        txtPowerFactor.Value = m_FractalEquation.PowerFactor
        chkTransformationArrayActive.Checked = m_FractalEquation.Instructions.TransformationArrayActive
        chkForceExecution.Checked = m_FractalEquation.Instructions.ForceExecution
        txtInstructions.Text = m_FractalEquation.Instructions.Instructions
        ' Unfreezing must come first because UpdateEnabled does nothing while frozen; refreshData
        ' is False because the controls were just filled from the equation.
        m_Frozen = False
        UpdateEnabled(False)
    End Sub
    Public Sub CodeView(ByVal enabled As Boolean)
        gbMain.Visible = Not enabled
        ' Anchoring only Top and Left while the control is resized keeps the group box from
        ' stretching along with it; full anchoring is restored at the end.
        gbInstructions.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        If enabled Then
            ' Code view keeps the stored width with a height of 48 and puts the instructions group
            ' at the origin with that same size.
            Dim codeSize As Size = m_ControlSize
            codeSize.Height = 48
            Me.Size = codeSize
            gbInstructions.Location = New Point(0, 0)
            gbInstructions.Size = codeSize
        Else
            Me.Size = m_ControlSize
            gbInstructions.Location = m_CodeLocation
            gbInstructions.Size = m_CodeSize
        End If
        gbInstructions.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
    End Sub
    ''' <summary>
    ''' Changes only the stored id and title; they reach an equation at the next UpdateData.
    ''' </summary>
    Public Sub UpdateIdentification(ByVal id As Guid, ByVal title As String)
        m_Id = id
        m_Title = title
    End Sub
    Public Sub UpdateData()
        UpdateData(m_FractalEquation)
    End Sub
    ''' <summary>
    ''' Id and Title come from the stored fields rather than from any input, so UpdateIdentification
    ''' values win over the loaded equation's.
    ''' </summary>
    Public Sub UpdateData(ByVal obj As FractalEquation)
        obj.Id = m_Id
        obj.Title = m_Title
        obj.Type = CType(cboType.SelectedIndex, FractalEquation.EquationType)
        obj.IsJulia = chkIsJulia.Checked
        obj.JuliaC = txtJuliaC.Value
        obj.InitialZ = txtInitialZ.Value
        obj.MaxPower = txtMaxPower.Value
        obj.PowerFactor = txtPowerFactor.Value
        obj.Instructions.ResetTransformationArrayActive(chkTransformationArrayActive.Checked)
        obj.Instructions.ForceExecution = chkForceExecution.Checked
        obj.Instructions.Reset(txtInstructions.Text)
    End Sub
    ''' <summary>
    ''' Enabled states follow the held equation's IsJulia, not the check box, so with refreshData
    ''' False the equation must already match the controls.
    ''' </summary>
    Private Sub UpdateEnabled(Optional ByVal refreshData As Boolean = True)
        If Not m_Frozen Then
            If refreshData Then UpdateData()
            txtJuliaC.Enabled = m_FractalEquation.IsJulia
            txtInitialZ.Enabled = Not m_FractalEquation.IsJulia
            lblJuliaC.Enabled = m_FractalEquation.IsJulia
            lblInitialZ.Enabled = Not m_FractalEquation.IsJulia
        End If
    End Sub
    ''' <summary>
    ''' Loads another equation's values into the inputs but keeps m_FractalEquation; it is ignored
    ''' while frozen, including before the first Reset.
    ''' </summary>
    Public Sub UpdateEquation(ByVal obj As FractalEquation)
        If Not m_Frozen Then
            m_Frozen = True
            m_Id = obj.Id
            m_Title = obj.Title
            cboType.SelectedIndex = CInt(obj.Type)
            chkIsJulia.Checked = obj.IsJulia
            txtJuliaC.Value = obj.JuliaC.Clone
            txtInitialZ.Value = obj.InitialZ.Clone
            txtMaxPower.Value = obj.MaxPower
            txtPowerFactor.Value = obj.PowerFactor
            chkTransformationArrayActive.Checked = obj.Instructions.TransformationArrayActive
            chkForceExecution.Checked = obj.Instructions.ForceExecution
            txtInstructions.Text = obj.Instructions.Instructions
            m_Frozen = False
            ' Passing True writes the newly shown values into the held equation, so after this
            ' call it carries obj's data.
            UpdateEnabled(True)
        End If
    End Sub
    '****************************************************************************************************************************
    'Overiding Control methods
    '****************************************************************************************************************************
    Protected Overrides Sub onResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        txtInstructions.Refresh()
    End Sub
    '****************************************************************************************************************************
    'Event handlers
    '****************************************************************************************************************************
    Private Sub HandleChange()
        ' Raises Changed only when not frozen, so fills made by Reset and UpdateEquation raise no
        ' events.
        If Not m_Frozen Then
            RaiseEvent changed()
        End If
    End Sub
    Private Sub chkIsJulia_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIsJulia.CheckedChanged
        ' Uses the check box directly because the held equation is not updated by this handler.
        txtJuliaC.Enabled = chkIsJulia.Checked
        txtInitialZ.Enabled = Not chkIsJulia.Checked
        lblJuliaC.Enabled = chkIsJulia.Checked
        lblInitialZ.Enabled = Not chkIsJulia.Checked
        HandleChange()
    End Sub
    Private Sub HandleChange(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtJuliaC.TextChanged, txtInitialZ.TextChanged, txtPowerFactor.TextChanged, _
        txtMaxPower.TextChanged, cboType.SelectedIndexChanged, txtInstructions.TextChanged, _
        chkForceExecution.CheckedChanged
        HandleChange()
    End Sub
    Private Sub HandleChildrenChange()
        If Not m_Frozen Then
            RaiseEvent ChildrenChanged()
        End If
    End Sub
    ''' <summary>
    ''' A change of the transformation array flag raises ChildrenChanged first, then Changed.
    ''' </summary>
    Private Sub HandleChildrenChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chkTransformationArrayActive.CheckedChanged
        HandleChildrenChange()
        HandleChange()
    End Sub
    '****************************************************************************************************************************
    'IObjectControl functions
    '****************************************************************************************************************************
    Private Function IObjectControl_Control() As System.Windows.Forms.Control Implements IObjectControl.Control
        Return Me
    End Function
    Private Function IObjectControl_ControlSize() As System.Drawing.Size Implements IObjectControl.ControlSize
        Return m_ControlSize
    End Function
    ''' <summary>
    ''' In read-only mode only the main group and the instruction text are locked; the other inputs
    ''' stay as Reset left them.
    ''' </summary>
    Private Sub IObjectControl_Reset(ByVal obj As Object, ByVal isReadOnly As Boolean) Implements IObjectControl.Reset
        Reset(CType(obj, FractalEquation))
        If isReadOnly Then
            gbMain.Enabled = False
            txtInstructions.ReadOnly = True
        End If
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
    Private Property IObjectControl_Title() As String Implements IObjectControl.Title
        Get
            Return m_Title
        End Get
        Set(ByVal value As String)
            m_Title = value
            ' Unlike UpdateIdentification, setting the title also writes it into the held equation
            ' at once.
            m_FractalEquation.Title = m_Title
        End Set
    End Property
    ''' <summary>
    ''' Returns True only when obj is the same instance as the held equation and a fresh equation
    ''' filled from the current inputs equals it.
    ''' </summary>
    Private Function IObjectControl_ObjectMatch(ByVal obj As Object) As Boolean Implements IObjectControl.ObjectMatch
        Dim fe As FractalEquation = CType(obj, FractalEquation)
        If fe Is m_FractalEquation Then
            Dim tfe As New FractalEquation
            UpdateData(tfe)
            Return fe.Equals(tfe, False)
        End If
        Return False
    End Function
    Private Sub IObjectControl_CodeView(ByVal enabled As Boolean) Implements IObjectControl.CodeView
        CodeView(enabled)
    End Sub

End Class
End Namespace
