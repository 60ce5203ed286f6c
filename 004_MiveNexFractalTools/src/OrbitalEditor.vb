' Editor panel for a fractal's orbit settings: a source-point choice plus minimum count, maximum
' count and orbit buffer size. Reset loads the fields from the fractal and its Orbital while
' frozen, then unfreezes. UpdateData copies the fields back, called through the interface or by
' UpdateEnabled once unfrozen.
Namespace MiveNex.FractalTools
Public Class OrbitalEditor
	Inherits System.Windows.Forms.UserControl
	Implements Utilities.IPropertiesEditor

	Public Sub New(ByVal container As Utilities.IPropertiesEditorContainer, ByVal label As String, ByVal f As Fractal)
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		Reset(container, label, f)
	End Sub

	Private m_Container As Utilities.IPropertiesEditorContainer
	Private m_Fractal As Fractal
	Private m_Orbital As Orbital
	Private m_ControlSize As Size

	''' <summary>
	''' While True, UpdateEnabled skips writing, so filling the controls in Reset does not push
	''' half-loaded values into the fractal.
	''' </summary>
	Private m_Frozen As Boolean = True
	Private Sub Reset(ByVal container As Utilities.IPropertiesEditorContainer, ByVal label As String, ByVal f As Fractal)
		m_Frozen = True

		' Captures the size right after InitializeComponent; ControlSize reports this value later.
		m_ControlSize = Size

		m_Container = container
		m_Fractal = f
		m_Orbital = m_Fractal.Orbital
        gbMain.Text = label

		cboSourcePoint.Items.Clear()
		cboSourcePoint.Items.AddRange(Orbital.PointTypeDescriptors())
		' The list index is the PointType value, and UpdateData casts it straight back.
		cboSourcePoint.SelectedIndex = m_Orbital.SourcePoint

		txtMinCount.Value = m_Fractal.MinCount
		txtMaxCount.Value = m_Fractal.MaxCount
		txtOrbitBufferSize.Value = m_Fractal.OrbitBufferSize

		m_Frozen = False
		UpdateEnabled()
    End Sub

	Private Sub UpdateData()
		m_Orbital.SourcePoint = CType(cboSourcePoint.SelectedIndex, Orbital.PointType)
		' Decimal values outside the Short range make CType throw OverflowException.
		m_Fractal.MinCount = CType(txtMinCount.Value, Short)
		m_Fractal.MaxCount = CType(txtMaxCount.Value, Short)
		m_Fractal.OrbitBufferSize = CType(txtOrbitBufferSize.Value, Short)
    End Sub

	Private Sub UpdateEnabled()
		If Not m_Frozen Then
			UpdateData()
		End If
    End Sub


    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As System.EventArgs)
        UpdateEnabled()
    End Sub

    Private Function Control() As System.Windows.Forms.Control Implements Utilities.IPropertiesEditor.Control
        Return Me
    End Function

    Private Function ControlSize() As System.Drawing.Size Implements Utilities.IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements Utilities.IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub HandleCommand(ByVal command As Utilities.IPropertiesEditor.CommandType) Implements Utilities.IPropertiesEditor.HandleCommand
    End Sub
End Class
End Namespace
