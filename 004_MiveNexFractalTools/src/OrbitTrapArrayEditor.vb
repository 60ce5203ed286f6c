' Edits an OrbitTrapArray through a user control: array-wide settings sit in combo boxes, check
' boxes and numeric fields, and the trap items sit in an editable list box with clipboard,
' undo/redo and reordering. Reset loads every control from the array, and the change events wired
' below all funnel into UpdateEnabled. UpdateEnabled first writes every control back into the
' array through UpdateData, then recomputes which controls are enabled and loads the singly
' selected trap into the per-trap fields. The m_Frozen flag blocks that funnel whenever code, not
' the user, is changing controls, so half-loaded values are never written back. Toolbar and
' keyboard commands run a list operation while frozen, then call UpdateEnabled once and ask the
' container to refresh its display.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
''' <summary>
''' The editor is handed to an IPropertiesEditorContainer. It writes straight into the
''' OrbitTrapArray it was given rather than into a copy.
''' </summary>
Public Class OrbitTrapArrayEditor
    Inherits System.Windows.Forms.UserControl
    Implements IPropertiesEditor

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' InitializeComponent must run before Reset, because Reset fills and selects the
    ''' designer-created controls.
    ''' </summary>
    Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal otArray As OrbitTrapArray, ByVal disableSourcePoint As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Reset(container:=container, _
         label:=label, _
         otArray:=otArray, _
         disableSourcePoint:=disableSourcePoint _
         )

    End Sub

    ''' <summary>
    ''' The container is used only to request an UpdateForDisplay after a list command or a
    ''' trap-type change.
    ''' </summary>
    Private m_Container As IPropertiesEditorContainer
    Private m_OrbitTrapArray As OrbitTrapArray
    ''' <summary>
    ''' This is the item object taken from the list, not a copy. UpdateData therefore edits the list
    ''' entry itself through this reference.
    ''' </summary>
    Private m_CurrentTrap As OrbitTrapArray.OrbitTrapItem
    ''' <summary>
    ''' Holds -1 whenever zero or several traps are selected. UpdateData then skips the per-trap
    ''' fields.
    ''' </summary>
    Private m_CurrentIndex As Integer = -1
    Private m_DisableSourcePoint As Boolean

    ''' <summary>
    ''' Recorded at Reset and returned by ControlSize, so the container sees the size the control
    ''' had before any parent layout.
    ''' </summary>
    Private m_ControlSize As Size

    ''' <summary>
    ''' Font is cleared before the old font is disposed, so the control never holds a disposed font.
    ''' Any exception from this is ignored.
    ''' </summary>
    Private Sub DisposeFonts()
        Try
            Dim oldFont As Font = Font
            Font = Nothing
            oldFont.Dispose()
        Catch exc As Exception
            ' Haven't been able to catch anything here yet!
        End Try
    End Sub

#End Region

#Region " Reset "
    ''' <summary>
    ''' The combo items are cleared before AddRange so that a repeated Reset does not duplicate
    ''' entries.
    ''' </summary>
    Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal otArray As OrbitTrapArray, ByVal disableSourcePoint As Boolean)

        ' m_Frozen is set first because every SelectedIndex and Checked assignment below raises
        ' events that would otherwise call UpdateData on a partly loaded form.
        m_Frozen = True ' Prevent UpdateData calls during initialization

        m_ControlSize = Me.Size

        m_Container = container
        m_OrbitTrapArray = otArray
        m_DisableSourcePoint = disableSourcePoint

        gbMain.Text = label

        cboCurrentTrapType.Items.Clear()
        cboSourcePoint.Items.Clear() ' need to clear combo-box before adding items to it!
        cboTrapIndexMapping.Items.Clear()
        cboTrapDeltaMapping.Items.Clear()
        cboBlend.Items.Clear()
        cboBlendSample.Items.Clear()
        cboClamp.Items.Clear()
        cboPeak.Items.Clear()

        cboCurrentTrapType.Items.AddRange(OrbitTrapArray.TrapDescriptors)
        cboSourcePoint.Items.AddRange(OrbitTrapArray.PointTypeDescriptors)
        cboTrapIndexMapping.Items.AddRange(OrbitTrapArray.TrapDataMapDescriptors)
        cboTrapDeltaMapping.Items.AddRange(OrbitTrapArray.TrapDataMapDescriptors)
        cboBlend.Items.AddRange(OrbitTrapValueBlend.BlendTypeDescriptors)
        cboBlendSample.Items.AddRange(OrbitTrapValueBlend.BlendSampleMapDescriptors)
        cboClamp.Items.AddRange(OrbitTrapArray.ClampTypeDescriptors)
        cboPeak.Items.AddRange(OrbitTrapArray.PeakTypeDescriptors)

        ' Each combo index is the enum's integer value, so the descriptor arrays must list entries
        ' in enum order. For example, a Clamp value of 2 selects the third clamp descriptor.
        cboSourcePoint.SelectedIndex = CInt(m_OrbitTrapArray.SourcePoint)
        cboTrapIndexMapping.SelectedIndex = CInt(m_OrbitTrapArray.TrapIndexMapping)
        cboTrapDeltaMapping.SelectedIndex = CInt(m_OrbitTrapArray.TrapDeltaMapping)
        cboBlend.SelectedIndex = CInt(m_OrbitTrapArray.BlendProcessor.Blend)
        cboBlendSample.SelectedIndex = CInt(m_OrbitTrapArray.BlendProcessor.BlendSampleMapping)
        cboClamp.SelectedIndex = CInt(m_OrbitTrapArray.Clamp)
        cboPeak.SelectedIndex = CInt(m_OrbitTrapArray.Peak)

        chkGroupByTrap.Checked = m_OrbitTrapArray.GroupByTrap
        chkBlendValues.Checked = m_OrbitTrapArray.BlendValues
        chkBlendAbs.Checked = m_OrbitTrapArray.BlendProcessor.BlendAbs
        txtArgR.Value = CSng(m_OrbitTrapArray.BlendProcessor.BlendArgR)
        txtClampArgS.Value = CSng(m_OrbitTrapArray.ClampArgS)
        txtClampArgN.Value = CSng(m_OrbitTrapArray.ClampArgN)
        chkInvertClamp.Checked = CBool(m_OrbitTrapArray.InvertClamp)
        txtPeakArgS.Value = CSng(m_OrbitTrapArray.PeakArgS)
        txtPeakArgN.Value = CSng(m_OrbitTrapArray.PeakArgN)

        ' The list's cut, copy and paste work through the clipboard that all editors share (see
        ' m_ObjectClipboard).
        lstTraps.ObjectClipboard = m_Clipboard

        lstTraps.Items.AddRange(m_OrbitTrapArray.ToArray)
        ' Clears undo history so that loading the initial traps cannot itself be undone.
        lstTraps.ClearUndo()
        lstTraps.DisplayMember = "LongTrapName"
        lstTraps.SelectedIndex = 0
        ' Unfreezing before UpdateEnabled lets that call run a full UpdateData, enable pass and
        ' selection load for the first trap.
        m_Frozen = False

        UpdateEnabled()

    End Sub

    ''' <summary>
    ''' Redraws the list text, which is shown through LongTrapName, while frozen so that the refresh
    ''' events do not write back. UpdateEnabled then runs once.
    ''' </summary>
    Public Sub UpdateForDisplay()
        m_Frozen = True
        lstTraps.UpdateAll()
        m_Frozen = False
        UpdateEnabled()
    End Sub

#End Region

#Region " UpdateData/UpdateEnabled "
    ''' <summary>
    ''' Mirrors Reset in reverse: each combo index is cast back to its enum. CInt and CShort round
    ''' the Single field values to the nearest even number on .5, so 2.5 becomes 2. CShort throws an
    ''' OverflowException outside the Short range.
    ''' </summary>
    Private Sub UpdateData()

        m_OrbitTrapArray.SourcePoint = CType(cboSourcePoint.SelectedIndex, OrbitTrapArray.PointType)
        m_OrbitTrapArray.TrapIndexMapping = CType(cboTrapIndexMapping.SelectedIndex, OrbitTrapArray.TrapDataMap)
        m_OrbitTrapArray.TrapDeltaMapping = CType(cboTrapDeltaMapping.SelectedIndex, OrbitTrapArray.TrapDataMap)
        m_OrbitTrapArray.GroupByTrap = chkGroupByTrap.Checked
        m_OrbitTrapArray.BlendValues = chkBlendValues.Checked
        m_OrbitTrapArray.BlendProcessor.Blend = CType(cboBlend.SelectedIndex, OrbitTrapValueBlend.BlendType)
        m_OrbitTrapArray.BlendProcessor.BlendSampleMapping = CType(cboBlendSample.SelectedIndex, OrbitTrapValueBlend.BlendSampleMap)
        m_OrbitTrapArray.BlendProcessor.BlendArgR = txtArgR.Value
        m_OrbitTrapArray.BlendProcessor.BlendAbs = chkBlendAbs.Checked
        m_OrbitTrapArray.Clamp = CType(cboClamp.SelectedIndex, OrbitTrapArray.ClampType)
        m_OrbitTrapArray.ClampArgS = txtClampArgS.Value
        m_OrbitTrapArray.ClampArgN = CInt(txtClampArgN.Value)
        m_OrbitTrapArray.InvertClamp = chkInvertClamp.Checked
        m_OrbitTrapArray.Peak = CType(cboPeak.SelectedIndex, OrbitTrapArray.PeakType)
        m_OrbitTrapArray.PeakArgS = txtPeakArgS.Value
        m_OrbitTrapArray.PeakArgN = CInt(txtPeakArgN.Value)

        ' During a selection change, this writes the fields still showing the previously selected
        ' trap into that trap. This is how edits to one trap are kept before UpdateEnabled loads
        ' the next one.
        If m_CurrentIndex >= 0 Then
            m_CurrentTrap.TrapId = CShort(txtTrapId.Value)
            m_CurrentTrap.IndexOffset = CShort(txtTrapIndexOffset.Value)
            m_CurrentTrap.DeltaOffset = CShort(txtTrapDeltaOffset.Value)
            m_CurrentTrap.OrbitGenerationOptionsActive = chkOverrideOptions.Checked
            m_CurrentTrap.MinDwell = CShort(txtOrbitTrapMinDwell.Value)
            m_CurrentTrap.MaxDwell = CShort(txtOrbitTrapMaxDwell.Value)
            m_CurrentTrap.ModDwell = CShort(txtOrbitTrapModDwell.Value)
        End If

        ' The array is rebuilt from the list on every call, so the list order becomes the trap
        ' order in the array.
        m_OrbitTrapArray.Clear()
        m_OrbitTrapArray.AddRange(lstTraps.Items)

    End Sub

    ''' <summary>
    ''' UpdateData runs before any enable decision, so the checks below read the values currently on
    ''' screen rather than stale array values.
    ''' </summary>
    Private Sub UpdateEnabled()
        If m_Frozen Then Exit Sub ' saves thrashing the events
        ' otherwise, go
        UpdateData()
        lblSourcePoint.Enabled = Not (m_DisableSourcePoint)
        cboSourcePoint.Enabled = Not (m_DisableSourcePoint)

        Dim x As Boolean
        x = m_OrbitTrapArray.BlendValues
        lblBlend.Enabled = x
        cboBlend.Enabled = x
        lblBlendSample.Enabled = x
        cboBlendSample.Enabled = x
        lblBlendAbs.Enabled = x
        chkBlendAbs.Enabled = x

        ' R is enabled only when blending is on and the blend type falls between Sum and
        ' GeneralizedMean10 (the last that reads R) inclusive, so this depends on the BlendType enum order.
        x = x AndAlso m_OrbitTrapArray.BlendProcessor.Blend >= OrbitTrapValueBlend.BlendType.Sum AndAlso m_OrbitTrapArray.BlendProcessor.Blend <= OrbitTrapValueBlend.BlendType.GeneralizedMean10
        lblArgR.Enabled = x
        lblArgRDetails.Enabled = x
        txtArgR.Enabled = x

        ' The descriptor is looked up by the Clamp enum's integer value, relying on the same
        ' enum-order rule that Reset uses.
        Dim ctd As OrbitTrapArray.ClampTypeDescriptor = OrbitTrapArray.ClampTypeDescriptors(CInt(m_OrbitTrapArray.Clamp))

        lblClampArgS.Enabled = ctd.ArgSRequired
        lblClampArgSDetails.Enabled = ctd.ArgSRequired
        txtClampArgS.Enabled = ctd.ArgSRequired
        lblClampArgN.Enabled = ctd.ArgNRequired
        lblClampArgNDetails.Enabled = ctd.ArgNRequired
        txtClampArgN.Enabled = ctd.ArgNRequired

        ctd = Nothing

        ' Invert only has an effect when some clamp is chosen, so it is disabled for
        ' ClampType.None.
        lblInvertClamp.Enabled = Not (m_OrbitTrapArray.Clamp = OrbitTrapArray.ClampType.None)
        chkInvertClamp.Enabled = Not (m_OrbitTrapArray.Clamp = OrbitTrapArray.ClampType.None)

        Dim ptd As OrbitTrapArray.PeakTypeDescriptor
        ptd = OrbitTrapArray.PeakTypeDescriptors(CInt(m_OrbitTrapArray.Peak))

        lblPeakArgS.Enabled = ptd.ArgSRequired
        lblPeakArgSDetails.Enabled = ptd.ArgSRequired
        txtPeakArgS.Enabled = ptd.ArgSRequired
        lblPeakArgN.Enabled = ptd.ArgNRequired
        lblPeakArgNDetails.Enabled = ptd.ArgNRequired
        txtPeakArgN.Enabled = ptd.ArgNRequired

        ptd = Nothing

        ' The toolbar buttons follow the list's own capability checks. The paste state also
        ' changes when another editor alters the shared clipboard.
        tbCut.Enabled = lstTraps.CanCutItems
        tbCopy.Enabled = lstTraps.CanCopyItems
        tbPaste.Enabled = lstTraps.CanPasteItems
        tbDelete.Enabled = lstTraps.CanDeleteItems
        tbMoveUp.Enabled = lstTraps.CanMoveItemsUp
        tbMoveDown.Enabled = lstTraps.CanMoveItemsDown
        tbUndo.Enabled = lstTraps.CanUndo
        tbRedo.Enabled = lstTraps.CanRedo

        ' Freezing here stops the assignments below from re-entering through
        ' cboCurrentTrapType.SelectedIndexChanged and chkOverrideOptions.CheckedChanged.
        m_Frozen = True
        ' Per-trap editing is offered only for exactly one selected trap. With none or several
        ' selected, the fields show placeholders and are disabled.
        If lstTraps.CountSelected = 1 Then
            m_CurrentTrap = CType(lstTraps.SelectedItem, OrbitTrapArray.OrbitTrapItem)
            m_CurrentIndex = lstTraps.SelectedIndex
            ' The combo position is found from the runtime type name of the trap object, not from
            ' a stored index.
            cboCurrentTrapType.SelectedIndex = OrbitTrapArray.TrapDescriptorIndex(TypeName(m_CurrentTrap.Trap))
            txtTrapId.Value = m_CurrentTrap.TrapId
            txtTrapIndexOffset.Value = m_CurrentTrap.IndexOffset
            txtTrapDeltaOffset.Value = m_CurrentTrap.DeltaOffset
            chkOverrideOptions.Checked = m_CurrentTrap.OrbitGenerationOptionsActive
            txtOrbitTrapMinDwell.Value = m_CurrentTrap.MinDwell
            txtOrbitTrapMaxDwell.Value = m_CurrentTrap.MaxDwell
            txtOrbitTrapModDwell.Value = m_CurrentTrap.ModDwell

            lblCurrentTrapType.Enabled = True
            cboCurrentTrapType.Enabled = True
            lblTrapId.Enabled = True
            lblTrapIdDetails.Enabled = True
            txtTrapId.Enabled = True
            lblTrapIndexOffset.Enabled = True
            lblTrapIndexOffsetDetails.Enabled = True
            txtTrapIndexOffset.Enabled = True
            lblTrapDeltaOffset.Enabled = True
            lblTrapDeltaOffsetDetails.Enabled = True
            txtTrapDeltaOffset.Enabled = True
            lblOverrideOptions.Enabled = True
            chkOverrideOptions.Enabled = True
            ' The three dwell fields follow the override check box, so they are editable only when
            ' the trap overrides the orbit generation options.
            lblOrbitTrapMinDwell.Enabled = m_CurrentTrap.OrbitGenerationOptionsActive
            lblOrbitTrapMinDwellDetails.Enabled = m_CurrentTrap.OrbitGenerationOptionsActive
            txtOrbitTrapMinDwell.Enabled = m_CurrentTrap.OrbitGenerationOptionsActive
            lblOrbitTrapMaxDwell.Enabled = m_CurrentTrap.OrbitGenerationOptionsActive
            lblOrbitTrapMaxDwellDetails.Enabled = m_CurrentTrap.OrbitGenerationOptionsActive
            txtOrbitTrapMaxDwell.Enabled = m_CurrentTrap.OrbitGenerationOptionsActive
            lblOrbitTrapModDwell.Enabled = m_CurrentTrap.OrbitGenerationOptionsActive
            lblOrbitTrapModDwellDetails.Enabled = m_CurrentTrap.OrbitGenerationOptionsActive
            txtOrbitTrapModDwell.Enabled = m_CurrentTrap.OrbitGenerationOptionsActive
        Else
            m_CurrentTrap = Nothing
            m_CurrentIndex = -1
            cboCurrentTrapType.SelectedIndex = -1
            ' These placeholder values are never stored, because m_CurrentIndex is -1 and
            ' UpdateData skips the per-trap block.
            txtTrapId.Value = 1
            txtTrapIndexOffset.Value = 0
            txtTrapDeltaOffset.Value = 0
            chkOverrideOptions.Checked = False
            txtOrbitTrapMinDwell.Value = 1
            txtOrbitTrapMaxDwell.Value = 1
            txtOrbitTrapModDwell.Value = 1

            lblCurrentTrapType.Enabled = False
            cboCurrentTrapType.Enabled = False
            lblTrapId.Enabled = False
            lblTrapIdDetails.Enabled = False
            txtTrapId.Enabled = False
            lblTrapIndexOffset.Enabled = False
            lblTrapIndexOffsetDetails.Enabled = False
            txtTrapIndexOffset.Enabled = False
            lblTrapDeltaOffset.Enabled = False
            lblTrapDeltaOffsetDetails.Enabled = False
            txtTrapDeltaOffset.Enabled = False
            lblOverrideOptions.Enabled = False
            chkOverrideOptions.Enabled = False
            lblOrbitTrapMinDwell.Enabled = False
            lblOrbitTrapMinDwellDetails.Enabled = False
            txtOrbitTrapMinDwell.Enabled = False
            lblOrbitTrapMaxDwell.Enabled = False
            lblOrbitTrapMaxDwellDetails.Enabled = False
            txtOrbitTrapMaxDwell.Enabled = False
            lblOrbitTrapModDwell.Enabled = False
            lblOrbitTrapModDwellDetails.Enabled = False
            txtOrbitTrapModDwell.Enabled = False
        End If
        m_Frozen = False

    End Sub

    ''' <summary>
    ''' The descriptor trap at index i is cloned so that the new item does not share the instance
    ''' held in TrapDescriptors and shown in the combo.
    ''' </summary>
    Private Function CreateTrap(ByVal i As Integer) As OrbitTrapArray.OrbitTrapItem
        Dim otd As IOrbitTrap = OrbitTrapArray.TrapDescriptors(i)
        Return New OrbitTrapArray.OrbitTrapItem(otd.Clone)
    End Function

#End Region

#Region " HandleCommand "

    ''' <summary>
    ''' The container refresh is skipped while frozen, so nested operations request it only once,
    ''' from the outermost handler.
    ''' </summary>
    Private Sub UpdateChildren()
        If m_Frozen Then Exit Sub
        m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.UpdateForDisplay)
    End Sub

    Private Function DefaultItem() As Object
        Return OrbitTrapArray.DefaultOrbitTrap()
    End Function

    ''' <summary>
    ''' Every command handler follows the same sequence: freeze, run the list operation, unfreeze,
    ''' then call UpdateEnabled (which also commits the list into the array) and UpdateChildren. The
    ''' freeze stops the list's SelectedIndexChanged from running UpdateEnabled partway through an
    ''' operation.
    ''' </summary>
    Private Sub HandleCommand_New()
        m_Frozen = True
        lstTraps.AddItem(DefaultItem())
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()
    End Sub

    Private Sub HandleCommand_Cut()
        If Not (lstTraps.CanCutItems) Then Exit Sub

        m_Frozen = True
        ' When every item is selected, the selection is replaced by a default trap instead of
        ' being removed, so cutting through this path leaves one trap in the list. Delete does the
        ' same but passes False.
        If lstTraps.SelectionFull Then
            lstTraps.ReplaceItems(DefaultItem, True)
        Else
            lstTraps.CutItems()
        End If
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()

    End Sub

    Private Sub HandleCommand_Copy()
        If Not (lstTraps.CanCopyItems) Then Exit Sub

        m_Frozen = True
        lstTraps.CopyItems()
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()

    End Sub

    Private Sub HandleCommand_Paste()
        If Not (lstTraps.CanPasteItems) Then Exit Sub

        m_Frozen = True
        lstTraps.PasteItems()
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()

    End Sub

    Private Sub HandleCommand_Delete()
        If Not (lstTraps.CanDeleteItems) Then Exit Sub

        m_Frozen = True
        If lstTraps.SelectionFull Then
            lstTraps.ReplaceItems(DefaultItem, False)
        Else
            lstTraps.DeleteItems()
        End If
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()

    End Sub

    Private Sub HandleCommand_MoveUp()
        If Not (lstTraps.CanMoveItemsUp) Then Exit Sub

        m_Frozen = True
        lstTraps.MoveItemsUp()
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()

    End Sub

    Private Sub HandleCommand_MoveDown()
        If Not (lstTraps.CanMoveItemsDown) Then Exit Sub

        m_Frozen = True
        lstTraps.MoveItemsDown()
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()

    End Sub

    Private Sub HandleCommand_Undo()
        If Not (lstTraps.CanUndo) Then Exit Sub

        m_Frozen = True
        lstTraps.Undo()
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()

    End Sub

    Private Sub HandleCommand_Redo()
        If Not (lstTraps.CanRedo) Then Exit Sub

        m_Frozen = True
        lstTraps.Redo()
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()

    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Select Case True matches the first case whose button reference is identical to the clicked
    ''' button.
    ''' </summary>
    Private Sub tbToolbar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbToolbar.ButtonClick

        Select Case True
            Case e.Button Is tbNew : HandleCommand_New()
            Case e.Button Is tbCut : HandleCommand_Cut()
            Case e.Button Is tbCopy : HandleCommand_Copy()
            Case e.Button Is tbPaste : HandleCommand_Paste()
            Case e.Button Is tbDelete : HandleCommand_Delete()
            Case e.Button Is tbMoveUp : HandleCommand_MoveUp()
            Case e.Button Is tbMoveDown : HandleCommand_MoveDown()
            Case e.Button Is tbUndo : HandleCommand_Undo()
            Case e.Button Is tbRedo : HandleCommand_Redo()
        End Select

    End Sub

    ''' <summary>
    ''' The handler returns early when frozen, or when the chosen type equals the current trap's
    ''' type, so only a real type change from the user replaces anything.
    ''' </summary>
    Private Sub cboCurrentTrapType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCurrentTrapType.SelectedIndexChanged

        If m_Frozen Then Exit Sub
        Dim ix As Integer = -1

        If Not m_CurrentTrap Is Nothing Then
            ix = OrbitTrapArray.TrapDescriptorIndex(TypeName(m_CurrentTrap.Trap))
        End If
        If cboCurrentTrapType.SelectedIndex = ix Then Exit Sub

        Dim otItem As OrbitTrapArray.OrbitTrapItem = CreateTrap(cboCurrentTrapType.SelectedIndex)

        ' The selected item is replaced with a fresh clone of the chosen trap type. The freeze
        ' keeps the list's selection events from re-entering before UpdateEnabled runs once.
        m_Frozen = True : lstTraps.ReplaceItems(otItem, False) : m_Frozen = False
        UpdateEnabled()
        UpdateChildren()
        ' Puts focus back on the type combo after the list has been updated.
        Me.ActiveControl = cboCurrentTrapType
    End Sub

    Private Sub lstTraps_UpdateTooltip(ByVal sender As Object, ByVal e As MiveNex.Utilities.ListBoxEx.UpdateTooltipEventArgs) Handles lstTraps.UpdateTooltip
        ToolTip.SetToolTip(lstTraps, "Orbit Traps")
    End Sub

    ''' <summary>
    ''' IndexFromPoint returns a negative value over empty space below the items. Clicking there
    ''' clears the selection, which disables the per-trap fields.
    ''' </summary>
    Private Sub lstTraps_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstTraps.MouseDown
        Dim ix As Integer = lstTraps.IndexFromPoint(e.X, e.Y)
        If ix < 0 Then lstTraps.ClearSelected()
    End Sub

    ''' <summary>
    ''' Delete is caught in KeyDown because the Delete key produces no KeyPress character.
    ''' </summary>
    Private Sub lstTraps_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstTraps.KeyDown
        Select Case e.KeyCode
            Case Keys.Delete : HandleCommand_Delete()
        End Select
    End Sub

    ''' <summary>
    ''' Ctrl+letter presses arrive as control characters here. Setting Handled stops the list box
    ''' from also processing them.
    ''' </summary>
    Private Sub lstTraps_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstTraps.KeyPress
        Select Case e.KeyChar
            Case ChrW(24) : HandleCommand_Cut() : e.Handled = True ' ctrl-X
            Case ChrW(3) : HandleCommand_Copy() : e.Handled = True ' ctrl-C
            Case ChrW(22) : HandleCommand_Paste() : e.Handled = True ' ctrl-V
            Case ChrW(26) : HandleCommand_Undo() : e.Handled = True ' ctrl-Z
            Case ChrW(25) : HandleCommand_Redo() : e.Handled = True ' ctrl-Y
        End Select
    End Sub

    ''' <summary>
    ''' This overload has the event signature, so several change events can share one path into the
    ''' parameterless UpdateEnabled.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBlendValues.CheckedChanged, cboClamp.SelectedIndexChanged, cboPeak.SelectedIndexChanged, chkOverrideOptions.CheckedChanged, lstTraps.SelectedIndexChanged, cboBlend.SelectedIndexChanged
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Because the clipboard is shared, a copy made in any other editor raises this event and
    ''' updates this editor's paste button.
    ''' </summary>
    Private Sub m_Clipboard_ContentsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Clipboard.ContentsChanged
        UpdateEnabled()
    End Sub
    Private Sub OrbitTrapArrayEditor_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Detaches ContentsChanged from the shared clipboard once this editor is gone.
        m_Clipboard = Nothing
    End Sub
#End Region

#Region " Locals "

    ''' <summary>
    ''' Starts as True so that events raised by InitializeComponent, which run before Reset has set
    ''' m_OrbitTrapArray, are ignored.
    ''' </summary>
    Private m_Frozen As Boolean = True

    ''' <summary>
    ''' A single clipboard is shared by all instances, so traps can be copied between editors.
    ''' </summary>
    Private Shared m_ObjectClipboard As MiveNex.Utilities.ObjectClipboard = New MiveNex.Utilities.ObjectClipboard
    ''' <summary>
    ''' This per-instance WithEvents reference lets each editor receive the shared clipboard's
    ''' ContentsChanged event.
    ''' </summary>
    Private WithEvents m_Clipboard As MiveNex.Utilities.ObjectClipboard = m_ObjectClipboard

#End Region

#Region " IPropertiesEditor Implementation "

    Private Function ControlSize() As System.Drawing.Size Implements MiveNex.Utilities.IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    ''' <summary>
    ''' The container calls this to commit the control values into the array.
    ''' </summary>
    Private Sub IPropertiesEditor_UpdateData() Implements MiveNex.Utilities.IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Function Control() As System.Windows.Forms.Control Implements MiveNex.Utilities.IPropertiesEditor.Control
        Return Me
    End Function

    Private Sub HandleCommand(ByVal command As MiveNex.Utilities.IPropertiesEditor.CommandType) Implements MiveNex.Utilities.IPropertiesEditor.HandleCommand
    End Sub

#End Region

End Class
End Namespace
