' A Windows Forms user control that edits a Transformation's instruction text and its two flags,
' and exposes them through IObjectControl. Reset and UpdateTransformation load values into the
' checkboxes and text box while m_Frozen is set, which keeps the change handlers quiet. UpdateData
' copies the cached id and title plus the current control values back into a Transformation. User
' edits raise Changed, and toggling the array-active box raises ChildrenChanged as well. CodeView
' collapses the control to a strip showing only the instructions group, and later restores the
' sizes captured by Reset.
Imports MiveNex.Utilities.DrawingMethods
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class TransformationControl
    Inherits System.Windows.Forms.UserControl
    Implements IObjectControl

#Region "Events"
    Public Event ChildrenChanged()
    Public Event Changed()
    ''' <summary>
    ''' Starts True so that handlers fired while InitializeComponent builds the controls return
    ''' early, before any transformation is loaded.
    ''' </summary>
    Private m_Frozen As Boolean = True
#End Region

#Region "Sub New"
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Reset(New Transformation(Transformation.TransformationType.Basic))
    End Sub
    Sub New(ByVal trans As Transformation)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Reset(trans)
    End Sub
#End Region

#Region "Initialize Variables"
    Private m_Transformation As Transformation
    Private m_Id As Guid
    Private m_Title As String
    Private m_ControlSize As Size
    Private m_CodeSize As Size
    Private m_CodeLocation As Point
#End Region

#Region "Sub DisposeFonts"
    ''' <summary>
    ''' Detaches the current font before disposing it, and swallows any exception the swap or
    ''' dispose throws.
    ''' </summary>
    Private Sub DisposeFonts()
        Try
            Dim f As Font = Me.Font
            Me.Font = Nothing
            f.Dispose()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Sub Reset"
    Public Overloads Sub Reset _
    ( _
        ByVal trans As Transformation _
    )
        ' Freezing makes the CheckedChanged and TextChanged handlers below return early while the
        ' fields are filled from code.
        m_Frozen = True

        m_Transformation = trans
        m_Id = m_Transformation.Id
        m_Title = m_Transformation.Title

        ' These are the sizes CodeView(False) restores. If Reset runs while code view is on, the
        ' collapsed 48-pixel height is what gets captured.
        m_ControlSize = Me.Size
        m_CodeSize = gbInstructions.Size
        m_CodeLocation = gbInstructions.Location

        chkTransformationArrayActive.Checked = m_Transformation.Instructions.TransformationArrayActive
        chkForceExecution.Checked = m_Transformation.Instructions.ForceExecution

        txtInstructions.Text = m_Transformation.Instructions.Instructions

        m_Frozen = False
        ' With refreshData False and m_Frozen already cleared, this call does nothing, so the
        ' transformation just loaded is not written back.
        UpdateEnabled(False)
    End Sub
#End Region

#Region "Sub CodeView"
    Public Sub CodeView _
    ( _
        ByVal enabled As Boolean _
    )
        gbMain.Visible = Not enabled

        ' Plain Top/Left anchoring while Me.Size changes keeps the group box from stretching
        ' against its old bounds. Full anchoring is restored at the end so it tracks later
        ' resizes.
        gbInstructions.Anchor = AnchorStyles.Top Or AnchorStyles.Left

        If enabled Then
            Dim s As Size = m_ControlSize
            ' For example, a 400x300 control becomes 400x48, and gbInstructions moves to 0,0 and
            ' fills that strip.
            s.Height = 48

            Me.Size = s
            gbInstructions.Location = New Point(0, 0)
            gbInstructions.Size = s

        Else
            Me.Size = m_ControlSize
            gbInstructions.Location = m_CodeLocation
            gbInstructions.Size = m_CodeSize

        End If

        gbInstructions.Anchor = AnchorStyles.Left Or _
                                AnchorStyles.Right Or _
                                AnchorStyles.Top Or _
                                AnchorStyles.Bottom
    End Sub
#End Region

#Region "Sub UpdateIDentification"
    ''' <summary>
    ''' Only the cached values change here; they reach a transformation on the next UpdateData.
    ''' </summary>
    Public Sub UpdateIdentification _
    ( _
        ByVal id As Guid, _
        ByVal title As String _
    )
        m_Id = id
        m_Title = title
    End Sub
#End Region

#Region "Sub UpdateData"
    Public Overloads Sub UpdateData()
        UpdateData(m_Transformation)
    End Sub

    ''' <summary>
    ''' Id and title come from the cached fields, not from any edit box, so UpdateIdentification or
    ''' the Title setter is the only way to change them.
    ''' </summary>
    Public Overloads Sub UpdateData _
    ( _
        ByVal obj As Transformation _
    )
        obj.Id = m_Id
        obj.Title = m_Title

        obj.Instructions.ResetTransformationArrayActive(chkTransformationArrayActive.Checked)
        obj.Instructions.ForceExecution = chkForceExecution.Checked
        obj.Instructions.Reset(txtInstructions.Text)
    End Sub
#End Region

#Region "Sub UpdateEnabled"
    Private Sub UpdateEnabled _
    ( _
        Optional ByVal refreshData As Boolean = True _
    )
        If m_Frozen Then Return
        If refreshData Then UpdateData()
    End Sub
#End Region

#Region "Sub Update..."
    Public Sub UpdateTransformation _
    ( _
        ByVal obj As Transformation _
    )
        ' A call made while frozen, such as one arriving during Reset, is ignored.
        If m_Frozen Then Return
        m_Frozen = True

        m_Id = obj.Id
        m_Title = obj.Title

        chkTransformationArrayActive.Checked = obj.Instructions.TransformationArrayActive
        chkForceExecution.Checked = obj.Instructions.ForceExecution

        txtInstructions.Text = obj.Instructions.Instructions

        m_Frozen = False
        ' Writes the values just loaded from obj back into the transformation held since Reset.
        UpdateEnabled(True)
    End Sub
#End Region

#Region "Sub OnResize"
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        txtInstructions.Refresh()
    End Sub
#End Region

#Region "Sub Handle..."
    Private Overloads Sub HandleChange()
        If m_Frozen Then Return
        RaiseEvent Changed()
    End Sub
    Private Overloads Sub HandleChange _
    ( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
    ) _
    Handles txtInstructions.TextChanged, _
            chkForceExecution.CheckedChanged
        HandleChange()
    End Sub


    Private Sub HandleChildrenChange()
        If m_Frozen Then Return
        RaiseEvent ChildrenChanged()
    End Sub
    ''' <summary>
    ''' The array-active box raises ChildrenChanged first and then Changed, so listeners of both see
    ''' the child change first.
    ''' </summary>
    Private Sub HandleChildrenChanged _
    ( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs _
    ) _
    Handles chkTransformationArrayActive.CheckedChanged
        HandleChildrenChange()
        HandleChange()
    End Sub
#End Region

#Region "IObjectControl Implementation"
    Private Function Control() As System.Windows.Forms.Control _
        Implements IObjectControl.Control
        Return Me
    End Function

    Private Function ControlSize() As System.Drawing.Size _
        Implements IObjectControl.ControlSize
        Return m_ControlSize
    End Function


    Private Overloads Sub Reset _
    ( _
        ByVal obj As Object, _
        ByVal isReadOnly As Boolean _
    ) _
    Implements IObjectControl.Reset
        ' DirectCast throws if obj is not a Transformation. Read-only mode disables the flag group
        ' and locks the text, and nothing here turns them back on.
        Reset(DirectCast(obj, Transformation))
        If isReadOnly Then
            gbMain.Enabled = False
            txtInstructions.ReadOnly = True
        End If
    End Sub

    Private Sub IObjectControl_UpdateData() _
    Implements IObjectControl.UpdateData
        UpdateData()
    End Sub

    Private Function ObjectID() As System.Guid _
        Implements IObjectControl.ObjectId
        Return m_Id
    End Function

    Private Function Instructions() As RichTextBoxEx _
    Implements IObjectControl.Instructions
        Return txtInstructions
    End Function


    Private Property Title() As String Implements IObjectControl.Title
        Get
            Return m_Title
        End Get
        Set(ByVal value As String)
            ' Unlike UpdateIdentification, this pushes the title into the held transformation at
            ' once.
            m_Title = value
            m_Transformation.Title = m_Title
        End Set
    End Property

    ''' <summary>
    ''' Returns True only for the very instance this control holds. It builds a blank Transformation
    ''' of the same type, fills it from the current control values, and compares it with Equals
    ''' passing False.
    ''' </summary>
    Private Function ObjectMatch(ByVal obj As Object) As Boolean _
        Implements IObjectControl.ObjectMatch
        Dim trans As Transformation = DirectCast(obj, Transformation)

        If trans Is m_Transformation Then
            Dim test_trans As New Transformation(trans.Type)

            UpdateData(test_trans)
            Return trans.Equals( _
                test_trans, _
                False _
            )
        End If

        Return False
    End Function

    Private Sub IObjectControl_CodeView( _
        ByVal enabled As Boolean _
    ) _
    Implements IObjectControl.CodeView

        CodeView(enabled)
    End Sub

#End Region
End Class
End Namespace
