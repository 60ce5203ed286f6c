Option Strict On
Option Explicit On 

Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

Partial Public Class PenroseKiteOrbitTrapEditor
	Implements IPropertiesEditor

	''' <summary>
	''' Reset must run after InitializeComponent because it writes into the designer-created
	''' controls.
	''' </summary>
	Public Sub New( _
		label As String, _
		ot As PenroseKiteOrbitTrap)

		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		Me.Reset(label, ot)

	End Sub

#Region "Member Variables"

	Private m_PenroseKiteOrbitTrap As PenroseKiteOrbitTrap
	Private m_ControlSize As System.Drawing.Size
	''' <summary>
	''' True while Reset copies trap values into the controls.
	''' </summary>
	Private m_Frozen As Boolean = True

#End Region

#Region "Private Methods"

    ''' -------------------------------------------------------------------------------------------
    ''' <summary> Initialize this editor </summary>
    ''' -------------------------------------------------------------------------------------------
    Private Sub Reset( _
	   label As String, _
	   ot As PenroseKiteOrbitTrap)

        m_Frozen = True
        ' Captured on each Reset and handed back by ControlSize as the recommended size.
        m_ControlSize = Me.Size
        m_PenroseKiteOrbitTrap = ot

        ' Set the control texts
        gbMain.Text = label

        ' Initialize the position panel 
        txtCenter.Value = m_PenroseKiteOrbitTrap.Center
        ' Scale and Angle pass through Single here. A Double such as 0.1 therefore comes back from
        ' UpdateData as 0.100000001490116.
        txtRadius.Value = CSng(m_PenroseKiteOrbitTrap.Scale)
        txtAngle.Value = CSng(m_PenroseKiteOrbitTrap.Angle)
		txtDepth.Value = CSng(m_PenroseKiteOrbitTrap.Depth)
        chkAlternateAngle.Checked = m_PenroseKiteOrbitTrap.AlternateAngle
		txtLineWidth.Value = CSng(m_PenroseKiteOrbitTrap.LineWidth)

        m_Frozen = False
    End Sub

    ''' -------------------------------------------------------------------------------------------
    ''' <summary> Copy data from this editor to the fractal object </summary>
    ''' -------------------------------------------------------------------------------------------
	Private Sub UpdateData()

		' Every field is written back, including ones not edited, so Single-narrowed values
		' replace the trap's originals on each update.
		m_PenroseKiteOrbitTrap.Center = txtCenter.Value
		m_PenroseKiteOrbitTrap.Scale = CDbl(txtRadius.Value)
		m_PenroseKiteOrbitTrap.Angle = CDbl(txtAngle.Value)
		' txtDepth is set up for integers from 1 to 5, which keeps Solidify's starting level at 0
		' to 4.
		m_PenroseKiteOrbitTrap.Depth = CInt(txtDepth.Value)
		m_PenroseKiteOrbitTrap.AlternateAngle = chkAlternateAngle.Checked
		m_PenroseKiteOrbitTrap.LineWidth = CDbl(txtLineWidth.Value)

	End Sub

#End Region

#Region "Methods implementing IPropertiesEditor"

    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Return this object
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------
	Private Function Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
		' The node's ReleaseEditor disposes the control returned here.
		Return Me
	End Function

	''' -------------------------------------------------------------------------------------------
	''' <summary>
	''' Return the recommended size for this control
	''' </summary>
	''' -------------------------------------------------------------------------------------------
	Private Function ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
		Return m_ControlSize
	End Function

    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Apply changes to the underlying object
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------
	Private Sub UpdateFractal() Implements IPropertiesEditor.UpdateData
		UpdateData()
	End Sub

	''' -------------------------------------------------------------------------------------------
	''' <summary> Handle a command sent to this editor </summary>
	''' -------------------------------------------------------------------------------------------
	Private Sub HandleCommand(command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
	End Sub

#End Region

End Class
End Namespace
