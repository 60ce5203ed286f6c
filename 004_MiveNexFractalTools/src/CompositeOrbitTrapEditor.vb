' A properties-editor control for a composite orbit trap. It only records the trap and the
' control's designed size. Its UpdateData and HandleCommand do nothing, so the composite's
' contents are edited through the child nodes rather than here.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class CompositeOrbitTrapEditor
	Implements IPropertiesEditor

	Private m_CompositeOrbitTrap As CompositeOrbitTrap
	Private m_ControlSize As System.Drawing.Size
	''' <summary>
	''' m_Frozen is True until Reset has stored the trap and size.
	''' </summary>
	Private m_Frozen As Boolean = True

	Public Sub New(ByVal ot As CompositeOrbitTrap)
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		Reset(ot)
	End Sub

	Private Sub Reset(ByVal ot As CompositeOrbitTrap)
		m_Frozen = True
		' Read after InitializeComponent, so ControlSize reports the designed size rather than any
		' later resized size.
		m_ControlSize = Me.Size
		m_CompositeOrbitTrap = ot
		m_Frozen = False
	End Sub

	Private Sub UpdateData()
	End Sub

#Region "IPropertiesEditor Implementation"
	Private Function IPropertiesEditorControl() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
		Return Me
	End Function

	Private Function IPropertiesEditorControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
		Return m_ControlSize
	End Function

	Private Sub IPropertiesEditorUpdateData() Implements IPropertiesEditor.UpdateData
		UpdateData()
	End Sub

	Private Sub IPropertiesEditorHandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
	End Sub
#End Region
End Class
End Namespace
