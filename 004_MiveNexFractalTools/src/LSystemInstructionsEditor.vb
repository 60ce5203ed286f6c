' Edits the title and instruction text of one L-system in a properties panel, where the user can
' type instructions or pick a preset from an L-system array. Reset fills the controls while
' m_Frozen blocks write-back. It then unfreezes and pushes the current values into the L-system.
' After that, choosing a combo entry copies its title and text into the editor and on into the
' edited L-system, and each write-back asks the container to refresh its label.
Imports MiveNex.Utilities
Imports MiveNex.LSystemTools

Namespace MiveNex.FractalTools

Partial Public Class LSystemInstructionsEditor
    Implements IPropertiesEditor

#Region " Interface Data "

    Private m_Container As IPropertiesEditorContainer
    Private m_LSystemArray As LSystemArray
    Private m_LSystem As LSystem
    Private m_ControlSize As Size
    ''' <summary>
    ''' Starts True so that events raised while controls are being filled neither overwrite the text
    ''' box nor write into the L-system; setting the combo index raises SelectedIndexChanged, for
    ''' example.
    ''' </summary>
    Private m_Frozen As Boolean = True

#End Region

#Region " Construction "

    Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal lsys As LSystem, ByVal lsysArray As LSystemArray)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Reset(container, label, lsys, lsysArray)
    End Sub

#End Region

#Region " Load/Save "

    ''' <summary>
    ''' Can be called again on an existing instance to rebind it; ControlSize later reports the size
    ''' captured here.
    ''' </summary>
    Public Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal lsys As LSystem, ByVal lsysArray As LSystemArray)
        Me.m_Frozen = True

        Me.m_ControlSize = Me.Size
        Me.m_Container = container
        Me.m_LSystem = lsys
        Me.m_LSystemArray = lsysArray
        Me.m_Title = Me.m_LSystem.Title
        Me.gbMain.Text = label

        Me.cboLSystems.Items.Clear()
        Me.cboLSystems.Items.AddRange(Me.m_LSystemArray.ToArray())
        ' This raises the selection handler, but m_Frozen is still True so it does nothing, and
        ' the text box is then filled from the edited L-system rather than from the array entry.
        Me.cboLSystems.SelectedIndex = Me.m_LSystemArray.LookupLSystemIndex(Me.m_LSystem)

        Me.txtInstructions.Text = Me.m_LSystem.Instructions

        Me.m_Frozen = False

        Me.UpdateEnabled()
    End Sub

    Private Sub UpdateData()
        Me.m_LSystem.Title = Me.m_Title
        Me.m_LSystem.Instructions = Me.Instructions()
        Me.UpdateLabel()
    End Sub

    ''' <summary>
    ''' CRLF is collapsed to LF first so the second pass cannot double it: "a CRLF b LF c" becomes
    ''' "a LF b LF c", then "a CRLF b CRLF c".
    ''' </summary>
    Private Function Instructions() As String
        ' Every line break in the text box is stored as CRLF.
        Instructions = CommonTools.StringReplace(CommonTools.StringReplace(Me.txtInstructions.Text, vbCrLf, vbLf), vbLf, vbCrLf)
    End Function

#End Region

#Region " Update "

    Private Sub UpdateLabel()
        If Not Me.m_Frozen Then Me.m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.ChangeLabel)
    End Sub

    Private Sub UpdateEnabled()
        If Not Me.m_Frozen Then
            Me.UpdateData()
        End If
    End Sub

#End Region

#Region " L-system Selection "

    Private Sub UpdateLSystem(ByVal lsys As LSystem)
        If Not Me.m_Frozen Then
            Me.m_Title = lsys.Title
            Me.txtInstructions.Text = lsys.Instructions
            Me.UpdateEnabled()
        End If
    End Sub

    Private Sub cboLSystems_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLSystems.SelectedIndexChanged
        Dim i As Integer = Me.cboLSystems.SelectedIndex

        If i >= 0 Then
            Me.UpdateLSystem(Me.m_LSystemArray.Item(i))
        End If
    End Sub

#End Region

#Region " IPropertiesEditor Partial Implementation "

    Private Function Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Control = Me
    End Function

    Private Function ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        ControlSize = Me.m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        Me.UpdateData()
    End Sub

    Private Sub HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
    End Sub

    ''' <summary>
    ''' The title is held apart from the controls; it comes from Reset or from the chosen preset and
    ''' is written back in UpdateData.
    ''' </summary>
    Private m_Title As String

#End Region

End Class

End Namespace
