' Provides a properties-editor control that binds one text box to the fractal's
' MagnitudeInstructions. Reset sets the group-box caption and loads the text while m_Frozen blocks
' write-backs. It then unfreezes and, through UpdateEnabled, immediately writes the text back to
' the fractal. Through IPropertiesEditor, hosts get the control itself, the size recorded at
' Reset, and UpdateData for committing edits.
Imports MiveNex.Utilities
Imports MiveNex.Geometry

Namespace MiveNex.FractalTools
Public Class MagnitudeExpressionEditor
    Implements IPropertiesEditor

#Region " Constructor "

    Public Sub New(ByVal label As String, ByVal f As Fractal)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Reset(label, f)
    End Sub

#End Region 'Constructor

#Region " Private details "

    Private m_Fractal As Fractal
    Private m_ControlSize As Size
    ''' <summary>
    ''' Starts as True so that nothing is written to the fractal before Reset has finished loading.
    ''' </summary>
    Private m_Frozen As Boolean = True

    Private Sub Reset(ByVal label As String, ByVal f As Fractal)
        'setup
        m_Frozen = True
        ' The size captured at setup is what ControlSize later reports, regardless of any resizing
        ' afterwards.
        m_ControlSize = Size
        m_Fractal = f

        'set the label
        gbMain.Text = label

        'initialize from data
        txtInstructions.Text = m_Fractal.MagnitudeInstructions

        'setup done
        m_Frozen = False
        ' Once unfrozen, this call writes the text box straight back, so the fractal matches the
        ' box from the start.
        UpdateEnabled()
    End Sub

    Private Sub UpdateData()
        m_Fractal.MagnitudeInstructions = txtInstructions.Text
    End Sub

    Private Sub UpdateEnabled()
        If m_Frozen Then Exit Sub
        UpdateData()
    End Sub

#End Region 'Private details

#Region " IPropertiesEditor "

    Private Function IPropertiesEditor_Control() As System.Windows.Forms.Control Implements MiveNex.Utilities.IPropertiesEditor.Control
        Return Me
    End Function
    Private Function IPropertiesEditor_ControlSize() As System.Drawing.Size Implements MiveNex.Utilities.IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function
    Private Sub IPropertiesEditor_UpdateData() Implements MiveNex.Utilities.IPropertiesEditor.UpdateData
        UpdateData()
    End Sub
    ''' <summary>
    ''' Every command is ignored by this editor.
    ''' </summary>
    Private Sub IPropertiesEditor_HandleCommand(ByVal command As MiveNex.Utilities.IPropertiesEditor.CommandType) Implements MiveNex.Utilities.IPropertiesEditor.HandleCommand
    End Sub

#End Region 'IPropertiesEditor

End Class
End Namespace
