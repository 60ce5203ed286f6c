' Lets the user pick one data table for a processing-instruction data file spec and edit its text.
' Reset takes the spec and shows its file path, title and text. It then loads every table from
' that file into a combo box and selects the one whose title matches. Choosing another entry or
' browsing to another file copies that table's title and text into the editor, and UpdateData
' writes the path, title and edited text back into the spec's table. The m_Frozen flag stops
' change events from writing back while controls are filled in code.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.GlobalState
Imports System.Windows.Forms

Namespace MiveNex.FractalTools

Partial Public Class DataTableEditor

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

#Region " Private data "

    Private m_DataFileSpec As ProcessingInstructionsProperties.DataFileSpec
    Private m_DataTableArray As DataTableArray
    Private m_DataTable As DataTable
    Private m_Title As String
    ''' <summary>
    ''' Starts True so no write-back happens before Reset has supplied a spec.
    ''' </summary>
    Private m_Frozen As Boolean = True

#End Region

#Region " Active data "

    ' Instructions
    Public Sub Reset(ByVal spec As ProcessingInstructionsProperties.DataFileSpec)
        m_Frozen = True

        ' Set up working area
        m_DataFileSpec = spec
        ' Edits go into this DataTable object, whose Title and Data UpdateData later replaces.
        m_DataTable = m_DataFileSpec.DataTbl
        m_Title = m_DataTable.Title

        ' Remember data
        gbMain.Text = m_DataFileSpec.Type
        gbInstructions.Text = m_Title
        txtPath.Text = GlobalState.RelativePathToMyFile(m_DataFileSpec.Path)
        txtData.Text = m_DataTable.Data

        ' Initialize data array controls
        UpdateArray()

        ' Select current item
        If Not m_DataTableArray Is Nothing Then
            ' If no loaded table has the spec's title, this sets -1 and leaves nothing selected.
            cboEntry.SelectedIndex = m_DataTableArray.LookupDataTableIndex(m_DataTable)
        End If

        ' Done
        m_Frozen = False
        ' Runs after unfreezing so the spec at once receives the current path and text.
        Me.UpdateEnabled()
    End Sub
    Private Sub UpdateArray()
        Dim path As String
        Dim array As DataTableArray

        ' Create the array and load the data table
        path = GlobalState.FullPathToMyFile(txtPath.Text)
        m_DataTableArray = Nothing
        If path.Length <> 0 Then
            With m_DataFileSpec
                array = New DataTableArray(path, .Type, .Suffix, .Columns, .Header)
            End With
            array.Load()
            If array.Count <> 0 Then
                m_DataTableArray = array
            End If
        End If

        ' Update controls
        cboEntry.Items.Clear()
        If Not m_DataTableArray Is Nothing Then
            cboEntry.Items.AddRange(m_DataTableArray.ToArray)
            ' This raises EntryChanged, which is ignored here because both callers hold m_Frozen
            ' True during the call.
            cboEntry.SelectedIndex = 0
        End If
    End Sub
    Public Sub UpdateData()
        m_DataFileSpec.Path = GlobalState.FullPathToMyFile(txtPath.Text)
        m_DataTable.Title = m_Title
        m_DataTable.Data = Instructions()
    End Sub
    Private Function Instructions() As String
        ' Every line break in the text box is stored as CRLF, as in text loaded from a file.
        Return CommonTools.StringReplace(CommonTools.StringReplace(txtData.Text, vbCrLf, vbLf), vbLf, vbCrLf)
    End Function

    ' Enable/disable processing
    Public Sub UpdateEnabled()
        If Not m_Frozen Then
            UpdateData()
        End If
    End Sub

#End Region

#Region " Control event handlers "

    Private Sub UpdateItem(ByVal index As Integer)
        If Not m_DataTableArray Is Nothing Then
            ' Only the editor's title and text change here; the spec's table is updated the next
            ' time UpdateData runs.
            Dim obj As DataTable = m_DataTableArray.Item(index)
            m_Title = obj.Title
            gbInstructions.Text = m_Title
            txtData.Text = obj.Data
        End If
    End Sub
    Private Sub EntryChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboEntry.SelectedIndexChanged
        If Not m_Frozen Then
            Dim index As Integer = cboEntry.SelectedIndex
            If index >= 0 Then
                UpdateItem(index)
                UpdateEnabled()
            End If
        End If
    End Sub
    Private Sub Browse(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Dim path As String = ""

        ' Let user try another file
        With m_DataFileSpec
            If BrowseForFile(.Type, .Suffix, path) Then
                txtPath.Text = path
                m_Frozen = True
                UpdateArray()
                ' Shows the first table of the new file; when the file gave no tables, UpdateItem
                ' does nothing and the old text stays.
                UpdateItem(0)
                m_Frozen = False
            End If
        End With
    End Sub

#End Region

End Class

End Namespace
