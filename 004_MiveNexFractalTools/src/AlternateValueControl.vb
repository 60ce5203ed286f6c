' A Windows Forms control that edits one AlternateValue through two check boxes and an
' instructions text box, and exposes that editing through IObjectControl. Reset binds an object,
' copies its values into the controls and records the full-size layout. UpdateData copies the
' control state back into an object. The m_Frozen flag keeps programmatic updates from raising
' Changed or ChildrenChanged. Reset must run before CodeView, parameterless UpdateData or the
' Title setter, since they rely on the layout and object it stores.
#Region " Imports "

Imports MiveNex.Utilities

#End Region

Namespace MiveNex.FractalTools
    Public Class AlternateValueControl
        Inherits System.Windows.Forms.UserControl
        Implements IObjectControl


        Public Sub New()
            InitializeComponent()
        End Sub

        Private Sub DisposeFonts()
            Try
                Dim f As Font = Me.Font
                Me.Font = Nothing
                f.Dispose()
            Catch ex As Exception
            End Try
        End Sub


        Public Event Changed()
        ''' <summary>
        ''' Events are only raised while the control is not frozen, so user edits notify listeners
        ''' but loading values does not.
        ''' </summary>
        Private Sub HandleChange()
            If m_Frozen Then Exit Sub
            RaiseEvent Changed()
        End Sub
        Private Sub HandleChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInstructions.TextChanged, chkForceExecution.CheckedChanged
            HandleChange()
        End Sub

        Public Event ChildrenChanged()
        Private Sub HandleChildrenChange()
            If m_Frozen Then Exit Sub
            RaiseEvent ChildrenChanged()
        End Sub
        ''' <summary>
        ''' ChildrenChanged is raised before Changed, so the transformation-array box fires both
        ''' events in that order.
        ''' </summary>
        Private Sub HandleChildrenChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTransformationArrayActive.CheckedChanged
            HandleChildrenChange()
            HandleChange()
        End Sub


        Public Sub Reset(ByVal ex As AlternateValue)

            ' The flag stays set while the controls are filled, so their TextChanged and
            ' CheckedChanged handlers raise nothing.
            m_Frozen = True

            m_AlternateValue = ex
            m_Id = m_AlternateValue.Id
            m_Title = m_AlternateValue.Title

            ' This size and layout become the normal layout that CodeView(False) restores and
            ' ControlSize reports.
            m_ControlSize = Me.Size
            m_CodeSize = Me.gbInstructions.Size
            m_CodeLocation = Me.gbInstructions.Location

            Me.chkTransformationArrayActive.Checked = m_AlternateValue.Instructions.TransformationArrayActive
            Me.chkForceExecution.Checked = m_AlternateValue.Instructions.ForceExecution
            Me.txtInstructions.Text = m_AlternateValue.Instructions.Instructions

            m_Frozen = False

            ' False unfreezes without writing the just-loaded values back into the object.
            UpdateEnabled(False)

        End Sub

        ''' <summary>
        ''' Code view hides the main group and shrinks the control to a 48-pixel strip filled by the
        ''' instructions group, so a 400x300 control becomes 400x48 with the group at the origin.
        ''' </summary>
        Public Sub CodeView(ByVal enabled As Boolean)
            Me.gbMain.Visible = Not enabled
            ' Top|Left anchoring holds while the sizes change, and the four-sided anchoring is set
            ' again afterwards.
            Me.gbInstructions.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            If enabled Then
                Dim z As Size = m_ControlSize
                z.Height = 48
                Me.Size = z
                Me.gbInstructions.Location = New Point(0, 0)
                Me.gbInstructions.Size = z
            Else
                Me.Size = m_ControlSize
                Me.gbInstructions.Location = m_CodeLocation
                Me.gbInstructions.Size = m_CodeSize
            End If
            Me.gbInstructions.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or _
                                       AnchorStyles.Left Or AnchorStyles.Right
        End Sub

        Public Sub UpdateIdentification(ByVal id As Guid, ByVal title As String)
            m_Id = id
            m_Title = title
        End Sub

        Public Sub UpdateData()
            UpdateData(m_AlternateValue)
        End Sub
        ''' <summary>
        ''' Writes the stored id and title and the current check box and text state into obj,
        ''' whether or not obj is the bound object.
        ''' </summary>
        Public Sub UpdateData(ByVal obj As AlternateValue)
            obj.Id = m_Id
            obj.Title = m_Title
            obj.Instructions.ResetTransformationArrayActive(Me.chkTransformationArrayActive.Checked)
            obj.Instructions.ForceExecution = Me.chkForceExecution.Checked
            obj.Instructions.Reset(Me.txtInstructions.Text)
        End Sub

        ''' <summary>
        ''' Nothing is written back while frozen or when refreshData is False.
        ''' </summary>
        Private Sub UpdateEnabled(Optional ByVal refreshData As Boolean = True)
            If m_Frozen Then Exit Sub
            If refreshData Then UpdateData()
        End Sub

        ''' <summary>
        ''' Returns immediately before the first Reset, because m_Frozen starts True. It loads obj's
        ''' values but keeps the bound object, and UpdateEnabled then writes those values into that
        ''' bound object.
        ''' </summary>
        Public Sub UpdateAlternateValue(ByVal obj As AlternateValue)
            If m_Frozen Then Exit Sub
            m_Frozen = True
            Me.m_Id = obj.Id
            Me.m_Title = obj.Title
            Me.chkTransformationArrayActive.Checked = obj.Instructions.TransformationArrayActive
            Me.chkForceExecution.Checked = obj.Instructions.ForceExecution
            Me.txtInstructions.Text = obj.Instructions.Instructions
            m_Frozen = False
            UpdateEnabled()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
            MyBase.OnResize(e)
            Me.txtInstructions.Refresh()
        End Sub

        Private m_AlternateValue As AlternateValue
        ''' <summary>
        ''' Starting frozen keeps events from firing before Reset has bound an object.
        ''' </summary>
        Private m_Frozen As Boolean = True
        Private m_Id As Guid
        Private m_Title As String
        Private m_ControlSize As Size
        Private m_CodeSize As Size
        Private m_CodeLocation As Point


#Region " Implementation of Interface Members "

        Private Function IObjectControl_Control() As Control Implements IObjectControl.Control
            Return Me
        End Function

        Private Function IObjectControl_ControlSize() As Size Implements IObjectControl.ControlSize
            Return m_ControlSize
        End Function

        Private Sub IObjectControl_Reset(ByVal obj2 As Object, ByVal isReadOnly As Boolean) Implements IObjectControl.Reset
            Reset(CType(obj2, AlternateValue))
            ' Read-only mode disables the main group and locks the text box; a later Reset does
            ' not undo it.
            If isReadOnly Then
                Me.gbMain.Enabled = False
                Me.txtInstructions.ReadOnly = True
            End If
        End Sub

        Private Sub IObjectControl_UpdateData() Implements IObjectControl.UpdateData
            UpdateData()
        End Sub

        Private Function IObjectControl_ObjectId() As Guid Implements IObjectControl.ObjectId
            Return m_Id
        End Function

        Private Function IObjectControl_Instructions() As RichTextBoxEx Implements IObjectControl.Instructions
            Return Me.txtInstructions
        End Function
        Private Property IObjectControl_Title() As String Implements IObjectControl.Title
            Get
                Return m_Title
            End Get
            Set(ByVal Value As String)
                m_Title = Value
                ' The setter also renames the bound object, so it needs a prior Reset.
                m_AlternateValue.Title = m_Title
            End Set
        End Property

        ''' <summary>
        ''' Returns True only when obj is the bound instance itself and equals a scratch
        ''' AlternateValue filled from the control's current state, so unsaved edits make it False.
        ''' </summary>
        Private Function IObjectControl_ObjectMatch(ByVal obj As Object) As Boolean Implements IObjectControl.ObjectMatch
            Dim myObj As AlternateValue = CType(obj, AlternateValue)
            If myObj Is m_AlternateValue Then
                Dim z As New AlternateValue
                UpdateData(z)
                Return myObj.Equals(z, False)
            End If
            Return False
        End Function

        Private Sub IObjectControl_CodeView(ByVal enabled As Boolean) Implements IObjectControl.CodeView
            CodeView(enabled)
        End Sub

#End Region

    End Class
End Namespace
