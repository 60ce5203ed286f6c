''' <summary>
''' Tracks a current record index against a total count and keeps the navigation, add and delete
''' buttons consistent with it. Each button handler computes a target index and passes it to
''' UpdateCurrentRecord, which stores it, refreshes the text box and total label, and re-derives
''' each button's enabled state.
''' </summary>
Public Class RecordSelector
	Inherits System.Windows.Forms.UserControl

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	' Current record data.
	Dim m_Current As Integer
	Dim m_Total As Integer

	Public ReadOnly Property CurrentRecord() As Integer
		Get
			Return m_Current
		End Get
	End Property

	Public Sub UpdateCurrentRecord(ByVal record As Integer)
		' Display the record.

		m_Current = record

		' A negative index means no record is selected, so the box is cleared and disabled, and
		' Delete is disabled below.
		If m_Current < 0 Then
			txtRecordNumber.Text = ""
			txtRecordNumber.Enabled = False
		Else
			txtRecordNumber.Text = m_Current.ToString
			txtRecordNumber.Enabled = True
		End If

		cmdDelete.Enabled = (m_Current >= 0)

		cmdMoveFirst.Enabled = (m_Current > 0)
		cmdMovePrev.Enabled = (m_Current > 0)
		cmdMoveNext.Enabled = (m_Current < m_Total)
		' With m_Total 5 and index 4, Next and Add stay enabled (4 < 5) while Last turns off (4 <
		' 4 is false).
		cmdMoveLast.Enabled = (m_Current < m_Total - 1)

		cmdAdd.Enabled = (m_Current < m_Total)

		lblTotal.Text = m_Total.ToString()
	End Sub

	Private Sub DeleteCurrentRecord()
	End Sub

	Private Sub AddRecord()
	End Sub

	Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
		DeleteCurrentRecord()
	End Sub

	Private Sub cmdMoveFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoveFirst.Click
		UpdateCurrentRecord(0)
	End Sub

	Private Sub cmdMovePrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMovePrev.Click
		UpdateCurrentRecord(m_Current - 1)
	End Sub

	Private Sub cmdMoveNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoveNext.Click
		' From the last index, Next calls AddRecord instead of moving.
		If m_Current < m_Total - 1 Then
			UpdateCurrentRecord(m_Current + 1)
		Else
			AddRecord()
		End If
	End Sub

	Private Sub cmdMoveLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoveLast.Click
		UpdateCurrentRecord(m_Total - 1)
	End Sub

	Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
		AddRecord()
	End Sub

End Class
