Imports System
Imports System.Data
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class FindReplaceText
    Inherits System.Windows.Forms.Form

#Region " Constructors "

	Public Sub New(ByVal rtb As RichTextBoxEx)
		InitializeComponent()
		Initialize(rtb)
	End Sub

#End Region

#Region " Control Properties "

    Private WithEvents rtb As RichTextBoxEx

#End Region

#Region " Initialization and Termination "

    Private Sub Initialize(ByVal rtb As RichTextBoxEx)
        Me.rtb = rtb

        ' Enable selection-only find if the rtb is not read-only
        '
        chkSelectionOnly.Enabled = Not Me.rtb.ReadOnly

        ResetSearchText()
        EnableControls()
    End Sub

#End Region

#Region " Pseudo-Event Handlers "

    Public Sub ResetSearchText()
        Dim firstCR As Integer

        ' The selected text in the rtb may be copied as the default Find text
        ' provided the text is within one line only
        '
        firstCR = rtb.SelectedText.IndexOf(vbLf)
        If firstCR = -1 Then txtFind.Text = rtb.SelectedText
    End Sub

#End Region

#Region " Find Helpers "

    Private Function FindOptions(Optional ByVal forwardOnly As Boolean = False) As RichTextBoxFinds
        Dim options As RichTextBoxFinds

        options = RichTextBoxFinds.None

        If chkMatchWholeWord.Checked Then options = options Or RichTextBoxFinds.WholeWord
        If chkMatchCase.Checked Then options = options Or RichTextBoxFinds.MatchCase
        If forwardOnly = False And chkSearchUp.Checked Then options = options Or RichTextBoxFinds.Reverse

        Return options
    End Function

    Private Function CheckSuccess(ByVal pos As Integer) As Boolean
        ' If the search was not successful, display a message and return False;
        ' otherwise return True.
        '
        If pos = -1 Then
            MessageBox.Show("The specified text was not found.", "Find", _
              MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        Else
            Return True
        End If
    End Function

    Protected Function Find() As Integer
        Dim options As RichTextBoxFinds
        Dim findText As String
        Dim firstPos, lastPos, selPos, selLength As Integer

        options = FindOptions()
        findText = txtFind.Text
        selPos = rtb.SelectionStart

        If (options And RichTextBoxFinds.Reverse) Then
            ' When searching up, start at the beginning of the selected text; if
            ' nothing is selected, then start at the cursor.
            '
            firstPos = 0
            If selPos = 0 Then Return -1
            lastPos = selPos
            Return rtb.Find(findText, firstPos, lastPos, options)

        Else
            ' When searching down, start at the end of the selected text; if
            ' nothing is selected, then start at the cursor.
            '
            firstPos = selPos
            selLength = rtb.SelectionLength
            lastPos = rtb.TextLength
            If firstPos + selLength = lastPos Then Return -1
            Return rtb.Find(findText, firstPos + selLength, lastPos, options)
        End If
    End Function

    Protected Function Find(ByVal posBeg As Integer, ByVal posEnd As Integer) As Integer
        Dim options As RichTextBoxFinds
        Dim findText As String

        options = FindOptions(True)
        findText = txtFind.Text
        If posBeg = posEnd Then Return -1
        Return rtb.Find(findText, posBeg, posEnd, options)
    End Function

#End Region

#Region " Control Event Handlers "

    Private Sub cmdFindNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFindNext.Click
        CheckSuccess(Find())
    End Sub

    Private Sub cmdReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReplace.Click
        Dim selLength As Integer
        Dim selPos As Integer
        Dim findText As String
        Dim foundFind As Boolean

        findText = txtFind.Text
        selPos = rtb.SelectionStart
        selLength = rtb.SelectionLength
        If findText.Length = selLength Then
            foundFind = (rtb.Find(findText, selPos, selPos + selLength, FindOptions()) = selPos)
        Else
            foundFind = False
        End If

        If foundFind Then
            ' If the selected text matches the search text, replace the selected 
            ' text with the replace text; if searching up, restore the selection
            ' to the original position
            '
            rtb.SelectedText = txtReplace.Text
            If chkSearchUp.Checked Then
                rtb.SelectionStart = selPos
            End If
            Find()

        Else
            ' Otherwise, find selects the matching text, so search
            '
            CheckSuccess(Find())
        End If
    End Sub

	Private Sub cmdReplaceAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReplaceAll.Click
		Dim posBeg As Integer
		Dim posEnd As Integer
		Dim selOnly As Boolean
		Dim replaceLength As Integer
		Dim pos As Integer
		Dim numReplacements As Integer

		selOnly = (Not m_SelectionEmpty AndAlso chkSelectionOnly.Checked)

		If selOnly Then
			posBeg = rtb.SelectionStart
			posEnd = posBeg + rtb.SelectionLength
		Else
			posBeg = 0
			posEnd = rtb.TextLength
		End If

		rtb.Select(0, 0)

		pos = Find(posBeg, posEnd)
		replaceLength = txtReplace.Text.Length - txtFind.Text.Length
		numReplacements = -1
		Do While pos <> -1
			rtb.SelectedText = txtReplace.Text
			posEnd += replaceLength
			pos = Find(rtb.SelectionStart, posEnd)
			numReplacements += 1
		Loop

		If selOnly Then
			rtb.Select(posBeg, posEnd - posBeg)
		End If

		If CheckSuccess(numReplacements) Then
			MessageBox.Show((numReplacements + 1).ToString & " occurrence(s) replaced.", "Find", _
			   MessageBoxButtons.OK, MessageBoxIcon.Information)
		End If
	End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

#End Region

#Region " Enable "

	Private m_SelectionEmpty As Boolean = False
	Private m_SelectionOnly As Boolean = False

	Private Sub EnableControls()
        Static reentrant As Boolean

        ' EnableControls may be called recursively; only the outermost call
        ' actually does the work.
        '
        If reentrant Then Return
        reentrant = True

		Dim selEmpty, rtbReadOnly, findTextEmpty, selectionOnly As Boolean

		' The "find selection only" option may be enabled only when a selection
		' exists in the rtb.  Save the option when the selection goes away and
		' restore it when a selection exists again.
		'
		' The Replace label and text box should be enabled only when the rtb
		' is not read-only.
		'
		' If the search text is empty, the Find and Replace buttons are disabled.
		'
		selEmpty = (rtb.SelectionLength = 0)
		rtbReadOnly = rtb.ReadOnly
		If m_SelectionEmpty <> selEmpty Then
			If selEmpty Then
				m_SelectionOnly = chkSelectionOnly.Checked
				chkSelectionOnly.Checked = False
				chkSelectionOnly.Enabled = False
			Else
				chkSelectionOnly.Checked = m_SelectionOnly
				chkSelectionOnly.Enabled = Not rtbReadOnly
			End If
			m_SelectionEmpty = selEmpty
		End If

		findTextEmpty = (txtFind.Text = "")
		selectionOnly = chkSelectionOnly.Checked
		cmdFindNext.Enabled = Not findTextEmpty AndAlso Not selectionOnly
		cmdReplace.Enabled = Not findTextEmpty AndAlso Not selectionOnly AndAlso Not rtbReadOnly
		cmdReplaceAll.Enabled = Not findTextEmpty AndAlso Not rtbReadOnly

		lblReplace.Enabled = Not rtbReadOnly
		txtReplace.Enabled = Not rtbReadOnly

        reentrant = False
    End Sub

    Private Sub EnableControls(ByVal sender As Object, ByVal e As EventArgs) Handles chkSelectionOnly.CheckedChanged, txtFind.TextChanged, rtb.SelectionChanged
        EnableControls()
    End Sub

#End Region

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)

        rtb.Focus()
    End Sub

    Private Sub FindReplaceText_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        Me.rtb = Nothing
    End Sub

End Class
