' Provides a properties-editor control for an AlternateValueInfo, where a combo chooses the
' mapping and a nested normalizationEditor handles the value normalizer. Reset fills the controls
' while m_Frozen is set, then UpdateEnabled writes the choice back and asks the container to
' refresh the label. Choosing a different mapping also asks the container to invalidate its
' children.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class AlternateMappingEditor
    Implements IPropertiesEditor

    Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal obj As AlternateValueInfo)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Reset(container, label, obj)
    End Sub

    Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal obj As AlternateValueInfo)
        m_Frozen = True

        ' Recorded before anything else changes, so ControlSize reports the designed size.
        m_ControlSize = Me.Size

        m_Container = container
        m_AlternateValueInfo = obj

        Me.gbMain.Text = label

        Me.cboAlternateType.Items.Clear()
        Me.cboAlternateType.Items.AddRange(AlternateValueInfo.AlternateMapDescriptors())

        ' The combo index and the AlternateMap value are treated as the same number in both
        ' directions, so the descriptor order must follow the enum.
        Me.cboAlternateType.SelectedIndex = m_AlternateValueInfo.Mapping
        Me.normalizationEditor.Reset(m_AlternateValueInfo.ValueNormalizer, False)

        m_Frozen = False

        UpdateEnabled()
    End Sub

    Private Sub UpdateData()
        Dim s As AlternateValueInfo.AlternateMap

        s = Me.cboAlternateType.SelectedIndex

        If (s <> m_AlternateValueInfo.Mapping) Then
            m_AlternateValueInfo.Mapping = s
            ' A new mapping replaces the properties with a clone of that mapping's built-in set,
            ' while reselecting the same mapping keeps existing edits.
            m_AlternateValueInfo.AlternateValueProperties = AlternateValueArray.BuiltInAlternateValueProperties()(s).Clone(True)
        End If

        Me.normalizationEditor.UpdateData()
    End Sub

    Private Sub UpdateLabel()
        If Not m_Frozen Then
            m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.ChangeLabel)
        End If
    End Sub

    Private Sub UpdateChildren()
        If Not m_Frozen Then
            m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.InvalidateChildren)
        End If
    End Sub

    Private Sub UpdateEnabled()
        If Not m_Frozen Then
            ' Data is written first so that the container's label refresh sees the new mapping.
            UpdateData()
            UpdateLabel()

            Dim state As Boolean

            state = (m_AlternateValueInfo.Mapping <> AlternateValueInfo.AlternateMap.None)
            ' The normalizer stays editable only when a mapping other than None is chosen.
            Me.normalizationEditor.Enabled = state
        End If
    End Sub

#Region " Event Handlers "

    Private Sub UpdateType(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboAlternateType.SelectedIndexChanged
        UpdateEnabled()
        ' Runs after UpdateEnabled, so children are invalidated only once the new properties are
        ' in place.
        UpdateChildren()
    End Sub

#End Region

#Region " Implement IPropertiesEditor "

    Private Function ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Function Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    ''' <summary>
    ''' This editor ignores every command.
    ''' </summary>
    Private Sub IPropertiesEditor_HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
    End Sub

#End Region

#Region " Private Instance Variables "

    Private m_Container As IPropertiesEditorContainer
    Private m_AlternateValueInfo As AlternateValueInfo
    Private m_ControlSize As System.Drawing.Size
    ''' <summary>
    ''' Starts True so that events raised during InitializeComponent and Reset are ignored until
    ''' Reset finishes.
    ''' </summary>
    Private m_Frozen As Boolean = True

#End Region

End Class
End Namespace
