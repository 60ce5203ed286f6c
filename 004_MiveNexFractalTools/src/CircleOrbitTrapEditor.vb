' Shows a CircleOrbitTrap's center, radius and line width in three input fields so they can be
' edited, and writes the field values back into the same trap when the editor container calls
' UpdateData. The constructor builds the designer controls first and then calls Reset, because
' Reset fills those controls. HandleCommand ignores every command.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

Public Class CircleOrbitTrapEditor
    Implements IPropertiesEditor

    Public Sub New(ByVal label As String, ByVal ot As CircleOrbitTrap)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Reset(label, ot)


    End Sub

    Private m_CircleOrbitTrap As CircleOrbitTrap
    Private m_ControlSize As System.Drawing.Size
    Private m_Frozen As Boolean = True

    Private Sub Reset( _
            ByVal label As String, _
            ByVal ot As CircleOrbitTrap)

        m_Frozen = True

        ' The size is read once, right after InitializeComponent, so ControlSize reports the
        ' designer size and not any later resize.
        m_ControlSize = Me.Size
        m_CircleOrbitTrap = ot
        txtCenter.Value = m_CircleOrbitTrap.Center
        txtRadius.Value = m_CircleOrbitTrap.Radius
        txtLineWidth.Value = m_CircleOrbitTrap.LineWidth


        m_Frozen = False

    End Sub

    ' ******************************  IPropertiesEditor  ******************************

    Private Sub UpdateData() Implements IPropertiesEditor.UpdateData

        ' Nothing reaches the trap until UpdateData is called, and these are the same three
        ' properties that Reset read.
        m_CircleOrbitTrap.Center = txtCenter.Value
        m_CircleOrbitTrap.Radius = txtRadius.Value
        m_CircleOrbitTrap.LineWidth = txtLineWidth.Value

    End Sub

    Private Function ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Function ObjectControl() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Sub HandleCommand( _
        ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
    End Sub

End Class

End Namespace
