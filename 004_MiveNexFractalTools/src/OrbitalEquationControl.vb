Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

''' <summary>
''' Editor for one OrbitalEquation. While m_Frozen is True, control events do not raise Changed or
''' ChildrenChanged and nothing is written back.
''' </summary>
Public Class OrbitalEquationControl
    Implements IObjectControl

    ' --------------- OrbitalEquationControl Events

    Public Event ChildrenChanged()
    Public Event Changed()

    ' ------------------------- data
    Private m_OrbitalEquation As OrbitalEquation
    ''' <summary>
    ''' Starts frozen so that events fired while the controls are first set up reach no host.
    ''' </summary>
    Private m_Frozen As Boolean = True
    Private m_Id As Guid
    Private m_Title As String
    Private m_ControlSize As Size
    Private m_CodeSize As Size
    Private m_CodeLocation As Point

    ' ------------------------- constructors
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Reset(New OrbitalEquation)
    End Sub
    Public Sub New(ByVal eq As OrbitalEquation)
        MyBase.New()
        InitializeComponent()
        Reset(eq)
    End Sub

    Private Sub DisposeFonts()
        Try
            Dim f As Font = Me.Font
            ' The font is cleared before it is disposed so the control holds no disposed font. Any
            ' error is swallowed so Dispose still runs to the end.
            Me.Font = Nothing
            f.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ' ------------------------- methods
    Public Sub Reset(ByVal obj As OrbitalEquation)
        ' Freeze so that setting the check boxes and text below does not report a change.
        m_Frozen = True

        ' save
        m_OrbitalEquation = obj
        m_Id = m_OrbitalEquation.Id
        m_Title = m_OrbitalEquation.Title
        ' These sizes are what CodeView restores. Calling Reset while code view is on would
        ' capture the shrunken layout.
        m_ControlSize = Me.Size
        m_CodeSize = Me.gbInstructions.Size
        m_CodeLocation = Me.gbInstructions.Location

        ' zinitmin
        Me.txtZInitMin.Value = m_OrbitalEquation.ZInitMin

        ' singleattractor
        Me.chkSingleAttractor.Checked = m_OrbitalEquation.SingleAttractor

        Me.chkTransformationArrayActive.Checked = m_OrbitalEquation.Instructions.TransformationArrayActive

        Me.chkForceExecution.Checked = m_OrbitalEquation.Instructions.ForceExecution

        Me.txtInstructions.Text = m_OrbitalEquation.Instructions.Instructions

        m_Frozen = False
        ' Passing False unfreezes without writing the controls back into the equation.
        UpdateEnabled(False)

    End Sub

    Public Sub CodeView(ByVal enabled As Boolean)
        Me.gbMain.Visible = Not enabled
        ' Anchoring to top-left during the resize keeps the control's size change from also moving
        ' or stretching the group box. Full anchoring is restored at the end.
        Me.gbInstructions.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        If (enabled) Then
            ' resize control to display only code
            Dim viewSize As Size = m_ControlSize
            ' Code view keeps the full width but only 48 pixels of height.
            viewSize.Height = 48
            Me.Size = viewSize
            Me.gbInstructions.Location = New Point(0, 0)
            Me.gbInstructions.Size = viewSize
        Else
            Me.Size = m_ControlSize
            Me.gbInstructions.Location = m_CodeLocation
            Me.gbInstructions.Size = m_CodeSize
        End If
        Me.gbInstructions.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
    End Sub

    Public Sub UpdateIdentification(ByVal id As Guid, ByVal title As String)
        m_Id = id
        m_Title = title
    End Sub
    Public Sub UpdateData()
        UpdateData(m_OrbitalEquation)
    End Sub
    Public Sub UpdateData(ByVal obj As OrbitalEquation)

        ' Id and title come from the stored fields, not from any control, so UpdateIdentification
        ' must run first to change them.
        obj.Id = m_Id
        obj.Title = m_Title
        obj.ZInitMin = Me.txtZInitMin.Value()
        obj.SingleAttractor = Me.chkSingleAttractor.Checked
        obj.Instructions.ResetTransformationArrayActive(Me.chkTransformationArrayActive.Checked)
        obj.Instructions.ForceExecution = Me.chkForceExecution.Checked
        obj.Instructions.Reset(Me.txtInstructions.Text)

    End Sub

    Private Sub UpdateEnabled(Optional ByVal refreshData As Boolean = True)

        If (Not m_Frozen) Then
            If (refreshData) Then
                UpdateData()
            End If
        End If

    End Sub

    Public Sub UpdateEquation(ByVal obj As OrbitalEquation)

        ' Ignored while frozen, so a call made during Reset or another update does nothing.
        If Not m_Frozen Then
            m_Frozen = True

            m_Id = obj.Id
            m_Title = obj.Title
            Me.txtZInitMin.Value = obj.ZInitMin.Clone
            Me.chkSingleAttractor.Checked = obj.SingleAttractor
            Me.chkTransformationArrayActive.Checked = obj.Instructions.TransformationArrayActive
            Me.chkForceExecution.Checked = obj.Instructions.ForceExecution
            Me.txtInstructions.Text = obj.Instructions.Instructions

            m_Frozen = False
            ' The shown values are written back, so the edited equation takes obj's data,
            ' including its id and title.
            UpdateEnabled(True)

        End If


    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Me.txtInstructions.Refresh()
    End Sub

    Private Sub HandleChange()
        If (Not m_Frozen) Then
            RaiseEvent Changed()
        End If
    End Sub
    ''' <summary>
    ''' The transformation check box is handled separately because it also raises ChildrenChanged.
    ''' </summary>
    Private Sub HandleChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkForceExecution.CheckedChanged, txtInstructions.TextChanged, txtZInitMin.TextChanged, chkSingleAttractor.CheckedChanged
        Me.HandleChange()
    End Sub

    Private Sub HandleChildrenChange()
        If (Not m_Frozen) Then
            RaiseEvent ChildrenChanged()
        End If
    End Sub
    Private Sub HandleChildrenChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTransformationArrayActive.CheckedChanged
        Me.HandleChildrenChange()
        Me.HandleChange()
    End Sub

    ' --------------- IObjectControl implementations
    Private Function ioc_Control() As System.Windows.Forms.Control Implements IObjectControl.Control
        Return Me
    End Function

    Private Function ioc_ControlSize() As System.Drawing.Size Implements IObjectControl.ControlSize
        Return m_ControlSize
    End Function

    Private Sub ioc_Reset(ByVal obj As Object, ByVal isReadOnly As Boolean) Implements IObjectControl.Reset
        Reset(CType(obj, OrbitalEquation))
        If (isReadOnly) Then
            Me.gbMain.Enabled = False
            Me.txtInstructions.ReadOnly = True
        Else
            Me.gbMain.Enabled = True
            Me.txtInstructions.ReadOnly = False
        End If
    End Sub

    Private Sub ioc_UpdateData() Implements IObjectControl.UpdateData
        UpdateData()
    End Sub

    Private Function ioc_ObjectId() As System.Guid Implements IObjectControl.ObjectId
        Return m_Id
    End Function

    Private Function ioc_Instructions() As Utilities.RichTextBoxEx Implements IObjectControl.Instructions
        Return Me.txtInstructions
    End Function

    Private Property ioc_Title() As String Implements IObjectControl.Title
        Get
            Return m_Title
        End Get
        Set(ByVal Value As String)
            m_Title = Value
            ' The new title goes straight into the equation without waiting for UpdateData.
            m_OrbitalEquation.Title = m_Title
        End Set
    End Property

    Private Function ioc_ObjectMatch(ByVal obj As Object) As Boolean Implements IObjectControl.ObjectMatch
        Dim eq As OrbitalEquation = CType(obj, OrbitalEquation)
        If (eq Is m_OrbitalEquation) Then
            ' we assume the current object has not been modified because it is this same object
            ' so we must create a new equation based on what this control has and compare
            ' to the object. this of course, will match this control to all objects (thats this
            ' same object) but the trick is to match the controls in the same order, so
            ' all objects get matched, then the repeat calls for the second match will
            ' return false, and the second control will have a chance to match an object
            ' near the end of the list

            ' note this assumes there is only one workspace active. we primarily need to check
            ' for matches that have current data in other workspaces, and we do not need to 
            ' try to match two controls in two different workspaces in case the data
            ' has changed in both

            Dim copy As New OrbitalEquation
            UpdateData(copy)
            Return eq.Equals(copy, False)
        End If
        Return False
    End Function

    Private Sub ioc_CodeView(ByVal enabled As Boolean) Implements IObjectControl.CodeView
        CodeView(enabled)
    End Sub

End Class

End Namespace
