' Hosts an editor window over one ComplexExprMacros object, which Reset loads into txtInstructions
' and which Macros hands back. Edits only mark the macros not valid through RegisterChange; the
' text is written back and saved by UpdateData, which runs when the window deactivates or closes,
' before compiling, and after find-dialog changes. The shared m_Frozen flag suppresses both of
' those paths while text is being loaded, saved or changed by a command. After each command,
' UpdateEnabled refreshes the menu items, and most toolbar buttons copy their menu item's state.
Imports MiveNex.FractalTools.ComplexExpr
Imports MiveNex.Utilities
Public Class MacroEditor

#Region " Instance Variables "

    ''' <summary>
    ''' The macro set being edited. This same object is returned by Macros and changed in place by
    ''' UpdateData.
    ''' </summary>
    Private m_Macros As ComplexExprMacros
    ''' <summary>
    ''' True only for built-in macros. It blocks text edits, saving and the editing commands.
    ''' </summary>
    Private m_ReadOnly As Boolean
    ''' <summary>
    ''' Base caption, without the "[not compiled]" suffix that UpdateCaption may add.
    ''' </summary>
    Private m_Title As String
    ''' <summary>
    ''' While True, RegisterChange and UpdateData do nothing, so change events raised by the code's
    ''' own text updates are ignored.
    ''' </summary>
    Private m_Frozen As Boolean

#End Region
#Region " Constructor "

    Public Sub New(ByVal macros As ComplexExprMacros)
        MyBase.New()

        ' Starts frozen. Reset then loads the macros and unfreezes.
        m_Frozen = True
        InitializeComponent()
        Reset(macros)
    End Sub

#End Region
#Region " Reset "

    ''' <summary>
    ''' Can be called again to point the open window at another macro set. It stays frozen while the
    ''' source is assigned to the editor, so the TextChanged that follows neither marks the new
    ''' macros not valid nor saves them.
    ''' </summary>
    Public Sub Reset(ByVal macros As ComplexExprMacros)
        m_Frozen = True
        m_Macros = macros
        ' Only built-in macros are read-only. Local and My macros can both be edited.
        m_ReadOnly = (macros.Type = ComplexExprMacros.MacroType.BuiltInMacros)
        txtInstructions.Text = macros.Source
        txtInstructions.ReadOnly = m_ReadOnly
        If m_ReadOnly Then
            ' For example, a built-in set named "Std" gets the title "Std [read-only]".
            m_Title = macros.Name & " [read-only]"
        Else
            m_Title = macros.Name
        End If
        UpdateCaption()
        ' Unfrozen before UpdateEnabled. Any edit from here on counts as a change.
        m_Frozen = False
        UpdateEnabled()
    End Sub

#End Region
#Region " Macro Access "

    Public Function Macros() As ComplexExprMacros
        Return m_Macros
    End Function

#End Region
#Region " Changes "

    ''' <summary>
    ''' Example: "Mine" of type MyMacros with IsValid False shows "Mine [not compiled]". Once it is
    ''' valid, the caption is just "Mine".
    ''' </summary>
    Private Sub UpdateCaption()
        ' Only My macros can show "[not compiled]". Built-in and local macros always show the
        ' plain title.
        If m_Macros.IsValid OrElse m_Macros.Type <> ComplexExprMacros.MacroType.MyMacros Then
            Text = m_Title
        Else
            Text = m_Title & " [not compiled]"
        End If
    End Sub

    ''' <summary>
    ''' Only the first edit after a valid state does any work: it clears IsValid and refreshes the
    ''' caption. Later edits find IsValid already False. Nothing is saved here.
    ''' </summary>
    Private Sub RegisterChange()
        If m_Macros.IsValid AndAlso Not m_Frozen Then
            m_Macros.IsValid = False
            UpdateCaption()
        End If
    End Sub

    ''' <summary>
    ''' Copies the editor text into the macros and saves them. It freezes during Reset and Save so
    ''' that events raised meanwhile cannot call back into RegisterChange or UpdateData. Read-only
    ''' macros are never written.
    ''' </summary>
    Private Sub UpdateData()
        If Not m_ReadOnly AndAlso Not m_Frozen Then
            m_Frozen = True
            m_Macros.Reset(txtInstructions.Text)
            m_Macros.Save()
            m_Frozen = False
        End If
    End Sub

#End Region
#Region " Enable Items "

    ''' <summary>
    ''' Runs after every command, on activation, and when the editor raises UpdateEnabled. Copy,
    ''' Undo, Redo and Find depend only on the editor's own state, not on m_ReadOnly.
    ''' </summary>
    Private Sub UpdateEnabled()
        MenuCut.Enabled = Not m_ReadOnly AndAlso txtInstructions.CanCut()
        MenuCopy.Enabled = txtInstructions.CanCopy()
        MenuPaste.Enabled = Not m_ReadOnly AndAlso txtInstructions.CanPaste()
        MenuDelete.Enabled = Not m_ReadOnly AndAlso txtInstructions.CanDelete()
        MenuUndo.Enabled = txtInstructions.CanUndo()
        MenuRedo.Enabled = txtInstructions.CanRedo()
        MenuFind.Enabled = txtInstructions.CanFind()
        MenuIncreaseIndent.Enabled = Not m_ReadOnly AndAlso txtInstructions.CanIndent()
        MenuDecreaseIndent.Enabled = Not m_ReadOnly AndAlso txtInstructions.CanUnindent()
        MenuCommentBlock.Enabled = Not m_ReadOnly AndAlso txtInstructions.CanComment()
        MenuUncommentBlock.Enabled = Not m_ReadOnly AndAlso txtInstructions.CanUncomment()
        ' Compile is offered only for My macros that are not yet valid, matching the check in
        ' HandleCommand_Compile.
        MenuCompile.Enabled = (m_Macros.Type = ComplexExprMacros.MacroType.MyMacros) AndAlso Not m_Macros.IsValid
        ' Export and the print items are always available.
        MenuExport.Enabled = True
        MenuPageSetup.Enabled = True
        MenuPrintPreview.Enabled = True
        MenuPrint.Enabled = True

        ' Each toolbar button mirrors its menu item. Select All, Page Setup, Print Preview and
        ' Print have no toolbar counterpart here.
        tbCut.Enabled = MenuCut.Enabled
        tbCopy.Enabled = MenuCopy.Enabled
        tbPaste.Enabled = MenuPaste.Enabled
        tbDelete.Enabled = MenuDelete.Enabled
        tbUndo.Enabled = MenuUndo.Enabled
        tbRedo.Enabled = MenuRedo.Enabled
        tbFind.Enabled = MenuFind.Enabled
        tbIncreaseIndent.Enabled = MenuIncreaseIndent.Enabled
        tbDecreaseIndent.Enabled = MenuDecreaseIndent.Enabled
        tbCommentBlock.Enabled = MenuCommentBlock.Enabled
        tbUncommentBlock.Enabled = MenuUncommentBlock.Enabled
        tbCompile.Enabled = MenuCompile.Enabled
        tbExport.Enabled = MenuExport.Enabled
    End Sub

#End Region
#Region " Handle Commands "

    ''' <summary>
    ''' Each editing command runs with m_Frozen set. TextChanged raised inside the call is ignored
    ''' by RegisterChange and UpdateData; a command that changes the text registers the change once
    ''' afterwards, and the menus are refreshed.
    ''' </summary>
    Private Sub HandleCommand_Cut()
        If Not m_ReadOnly Then
            m_Frozen = True
            txtInstructions.HandleCut()
            m_Frozen = False
            RegisterChange()
            UpdateEnabled()
        End If
    End Sub

    ''' <summary>
    ''' Copy, Select All and Find leave the text unchanged, so they refresh the menus without
    ''' calling RegisterChange.
    ''' </summary>
    Private Sub HandleCommand_Copy()
        m_Frozen = True
        txtInstructions.HandleCopy()
        m_Frozen = False
        UpdateEnabled()
    End Sub

    Private Sub HandleCommand_Paste()
        If Not m_ReadOnly Then
            m_Frozen = True
            txtInstructions.HandlePaste()
            m_Frozen = False
            RegisterChange()
            UpdateEnabled()
        End If
    End Sub

    Private Sub HandleCommand_Delete()
        If Not m_ReadOnly Then
            m_Frozen = True
            txtInstructions.HandleDelete()
            m_Frozen = False
            RegisterChange()
            UpdateEnabled()
        End If
    End Sub

    Private Sub HandleCommand_SelectAll()
        m_Frozen = True
        txtInstructions.SelectAll()
        m_Frozen = False
        UpdateEnabled()
    End Sub

    Private Sub HandleCommand_Undo()
        If Not m_ReadOnly Then
            m_Frozen = True
            txtInstructions.HandleUndo()
            m_Frozen = False
            RegisterChange()
            UpdateEnabled()
        End If
    End Sub

    Private Sub HandleCommand_Redo()
        If Not m_ReadOnly Then
            m_Frozen = True
            txtInstructions.HandleRedo()
            m_Frozen = False
            RegisterChange()
            UpdateEnabled()
        End If
    End Sub

    ''' <summary>
    ''' Replacements made through the find dialog are reported separately by
    ''' TextChangedByFindDialog, which saves through UpdateData.
    ''' </summary>
    Private Sub HandleCommand_Find()
        m_Frozen = True
        txtInstructions.HandleFind()
        m_Frozen = False
        UpdateEnabled()
    End Sub

    Private Sub HandleCommand_IncreaseIndent()
        If Not m_ReadOnly Then
            m_Frozen = True
            txtInstructions.HandleIndent()
            m_Frozen = False
            RegisterChange()
            UpdateEnabled()
        End If
    End Sub

    Private Sub HandleCommand_DecreaseIndent()
        If Not m_ReadOnly Then
            m_Frozen = True
            txtInstructions.HandleUnindent()
            m_Frozen = False
            RegisterChange()
            UpdateEnabled()
        End If
    End Sub

    Private Sub HandleCommand_CommentBlock()
        If Not m_ReadOnly Then
            m_Frozen = True
            txtInstructions.HandleComment()
            m_Frozen = False
            RegisterChange()
            UpdateEnabled()
        End If
    End Sub

    Private Sub HandleCommand_UncommentBlock()
        If Not m_ReadOnly Then
            m_Frozen = True
            txtInstructions.HandleUncomment()
            m_Frozen = False
            RegisterChange()
            UpdateEnabled()
        End If
    End Sub

    ''' <summary>
    ''' UpdateData runs first so that CompileMacros sees the current text, already saved. The
    ''' caption and the Compile item are refreshed afterwards from whatever IsValid is after
    ''' compiling.
    ''' </summary>
    Private Sub HandleCommand_Compile()
        If m_Macros.Type = ComplexExprMacros.MacroType.MyMacros Then
            UpdateData()
            CompileMacros(m_Macros)
            UpdateCaption()
            UpdateEnabled()
        End If
    End Sub

    Private Sub HandleCommand_Export()
        Dim Text, FileName As String

        ' An empty selection means the whole text is exported. Otherwise only the selected part
        ' is.
        Text = txtInstructions.SelectedText
        FileName = ""
        Try
            Dim Mode As String
            If (Text.Length = 0) Then
                Mode = "Export Instructions"
                Text = txtInstructions.Text
            Else
                Mode = "Export Selected Instructions"
            End If
            ' FileName starts empty and is used only when SaveFile returns True. It is then turned
            ' into a full path by FullPathToMyFile.
            If GlobalState.SaveFile(Mode, FileName, "") Then
                FileName = GlobalState.FullPathToMyFile(FileName)
                m_Frozen = True
                ' The export is written as a new local macro object. The macros being edited keep
                ' their type, text and compiled state.
                Dim New_Macros As New ComplexExprMacros(FileName, ComplexExprMacros.MacroType.LocalMacros, Text)
                New_Macros.Save()
                m_Frozen = False
            End If
        Catch e As Exception
            ' Clears the freeze if creating or saving the export throws. Otherwise the editor
            ' would go on ignoring edits.
            m_Frozen = False
            CommonTools.ShowError(e.Message)
        End Try
    End Sub

    Private Sub HandleCommand_PageSetup()
        Dim PageSetup As New PageSetupDialog
        Try
            ' The inner Try reports errors, and the outer Finally disposes the dialog whether or
            ' not an error occurred.
            Try
                With PageSetup
                    .Document = StartUp.MyPrintDocument
                    .ShowDialog(Me)
                End With
            Catch e As Exception
                CommonTools.ShowError(e.Message)
            End Try
        Finally
            PageSetup.Dispose()
        End Try
    End Sub

    Private Sub HandleCommand_PrintPreview()
        Dim PrintPreview As New PrintPreviewDialog
        ' Mono's preview prints through a status-dialog controller already on the document (as its Print
        ' dialog leaves one) and leaves its own on it: it gets none, and the old one is put back after.
        Dim Controller As Printing.PrintController = StartUp.MyPrintDocument.PrintController
        StartUp.MyPrintDocument.PrintController = Nothing
        Try
            Try
                ' The shared print document takes a copy of the current text before previewing.
                ' The same is done again for Print.
                StartUp.MyPrintDocument.Text = txtInstructions.Text

                With PrintPreview
                    .Document = StartUp.MyPrintDocument
                    .Icon = Me.Icon
                    .UseAntiAlias = True
                    .ShowDialog(Me)
                End With
            Catch e As Exception
                CommonTools.ShowError(e.Message)
            End Try
        Finally
            ' Puts back the controller saved above, even when the preview failed.
            StartUp.MyPrintDocument.PrintController = Controller
            PrintPreview.Dispose()
        End Try
    End Sub

    Private Sub HandleCommand_Print()
        Dim Dialog As New PrintDialog
        Try
            Try
                StartUp.MyPrintDocument.Text = txtInstructions.Text

                With Dialog
                    .Document = StartUp.MyPrintDocument
                    If (.ShowDialog(Me) = DialogResult.OK) Then
                        ' The wait cursor is restored in Finally. If Print throws, the error then
                        ' reaches the outer Catch and is shown.
                        Me.Cursor = Cursors.WaitCursor
                        Try
                            StartUp.MyPrintDocument.Print()
                        Finally
                            Me.Cursor = Cursors.Default
                        End Try
                    End If
                End With
            Catch e As Exception
                CommonTools.ShowError(e.Message)
            End Try
        Finally
            Dialog.Dispose()
        End Try
    End Sub

    Private Sub HandleCommand_OpenDocumentation()
        ' Relative documentation path passed to CommonTools.OpenDocumentation.
        Call MiveNex.Utilities.CommonTools.OpenDocumentation("appwin\maced.htm")
    End Sub

#End Region
#Region " Tool Bar "

    Private Sub tbToolbar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbToolbar.ButtonClick
        ' Select Case True runs the first case whose button is the clicked one, matched by
        ' reference. A button with no case, if any, does nothing.
        Select Case True
            Case e.Button Is tbCut
                HandleCommand_Cut()
            Case e.Button Is tbCopy
                HandleCommand_Copy()
            Case e.Button Is tbPaste
                HandleCommand_Paste()
            Case e.Button Is tbDelete
                HandleCommand_Delete()

            Case e.Button Is tbUndo
                HandleCommand_Undo()
            Case e.Button Is tbRedo
                HandleCommand_Redo()

            Case e.Button Is tbFind
                HandleCommand_Find()
            Case e.Button Is tbIncreaseIndent
                HandleCommand_IncreaseIndent()
            Case e.Button Is tbDecreaseIndent
                HandleCommand_DecreaseIndent()

            Case e.Button Is tbCommentBlock
                HandleCommand_CommentBlock()
            Case e.Button Is tbUncommentBlock
                HandleCommand_UncommentBlock()

            Case e.Button Is tbCompile
                HandleCommand_Compile()
            Case e.Button Is tbExport
                HandleCommand_Export()

            Case e.Button Is tbOpenDocumentation
                HandleCommand_OpenDocumentation()
        End Select
    End Sub

#End Region
#Region " Menu Bar "

    Private Sub MenuUndo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuUndo.Click
        HandleCommand_Undo()
    End Sub

    Private Sub MenuRedo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRedo.Click
        HandleCommand_Redo()
    End Sub

    Private Sub MenuCut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCut.Click
        HandleCommand_Cut()
    End Sub

    Private Sub MenuCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCopy.Click
        HandleCommand_Copy()
    End Sub

    Private Sub MenuPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuPaste.Click
        HandleCommand_Paste()
    End Sub

    Private Sub MenuDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDelete.Click
        HandleCommand_Delete()
    End Sub

    Private Sub MenuSelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuSelectAll.Click
        HandleCommand_SelectAll()
    End Sub

    Private Sub MenuFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFind.Click
        HandleCommand_Find()
    End Sub

    Private Sub MenuIncreaseIndent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuIncreaseIndent.Click
        HandleCommand_IncreaseIndent()
    End Sub

    Private Sub MenuDecreaseIndent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDecreaseIndent.Click
        HandleCommand_DecreaseIndent()
    End Sub

    Private Sub MenuCommentBlock_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCommentBlock.Click
        HandleCommand_CommentBlock()
    End Sub

    Private Sub MenuUncommentBlock_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuUncommentBlock.Click
        HandleCommand_UncommentBlock()
    End Sub

    Private Sub MenuCompile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCompile.Click
        HandleCommand_Compile()
    End Sub

    Private Sub MenuExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuExport.Click
        HandleCommand_Export()
    End Sub


    Private Sub MenuPageSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuPageSetup.Click
        HandleCommand_PageSetup()
    End Sub

    Private Sub MenuPrintPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuPrintPreview.Click
        HandleCommand_PrintPreview()
    End Sub


    Private Sub MenuPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuPrint.Click
        HandleCommand_Print()
    End Sub


    Private Sub MenuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuClose.Click
        Me.Close()
    End Sub

    Private Sub MenuOpenDocumentation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOpenDocumentation.Click
        HandleCommand_OpenDocumentation()
    End Sub

#End Region
#Region " Edit Box "

    ''' <summary>
    ''' The editor raises this when its selection or undo state changes, so the menus follow it.
    ''' </summary>
    Private Sub txtInstructions_UpdateEnabled(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInstructions.UpdateEnabled
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Typing marks the macros not valid but does not save them.
    ''' </summary>
    Private Sub txtInstructions_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInstructions.TextChanged
        RegisterChange()
    End Sub

    Private Sub txtInstructions_TextChangedByFindDialog(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInstructions.TextChangedByFindDialog
        UpdateData()
    End Sub

#End Region
#Region " Updating "

    ''' <summary>
    ''' Re-reads IsValid on each activation, so the caption and the Compile item reflect its current
    ''' value.
    ''' </summary>
    Private Sub MacroEditor_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        UpdateCaption()
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Leaving the window saves any edits made in it.
    ''' </summary>
    Private Sub MacroEditor_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        UpdateData()
    End Sub

    ''' <summary>
    ''' Saves one last time, then freezes so that no later text event can mark the macros changed or
    ''' save them again.
    ''' </summary>
    Private Sub MacroEditor_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        UpdateData()
        m_Frozen = True
    End Sub

#End Region

End Class
