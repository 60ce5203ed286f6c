''' <summary>
''' A ListBox with undo/redo functionality
''' </summary>
Public Class ListBoxEx
    'a listbox with undo/redo functionality

    Public ObjectClipboard As New ObjectClipboard()

#Region "Constructors"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

#Region "Undo/Redo Support"

    'this class supports undo of insert/delete operations - resizing not supported (well just the control's height - you can undo control resize)

    Public Class ListUpdate
        'this class encapsulates everything that the list class needs to undo/redo a list update
        'every update must be invertible - i.e. can generate a matching ListUpdate to invert an earlier one
        Public Type As UpdateType
        ''' <summary>
        ''' LinkToNext and LinkToPrev chain updates into one undo step. A compound action stores
        ''' its first update with LinkToNext set and its second with LinkToPrev set. Undo pops
        ''' the second, sees LinkToPrev and carries on to the first. Redo pops them back in the
        ''' opposite order, following LinkToNext.
        ''' </summary>
        Public LinkToNext As Boolean
        Public LinkToPrev As Boolean
        Public Items() As Object
        ''' <summary>
        ''' For an insert these are the target positions, applied in ascending order. For a
        ''' delete they are the positions the items held before removal, which lets the reversed
        ''' insert put them back. Example: deleting b and d from a,b,c,d,e records 1 and 3, and
        ''' reinserting b at 1 then d at 3 restores a,b,c,d,e.
        ''' </summary>
        Public Index() As Integer
        Public Sub New(ByVal type As UpdateType, ByVal items() As Object, ByVal index() As Integer, Optional ByVal linkToNext As Boolean = False, Optional ByVal linkToPrev As Boolean = False)
            Me.Type = type
            Me.Items = items
            Me.Index = index
            Me.LinkToNext = linkToNext
            Me.LinkToPrev = linkToPrev
        End Sub
        Public Shared Function ReverseUpdate(ByVal update As ListUpdate) As ListUpdate
            'return an update that reverses the effects of update
            Dim t As UpdateType
            Select Case update.Type
                Case UpdateType.Delete
                    t = UpdateType.Insert                        'insert will link to prev as delete link to next
                Case UpdateType.Insert
                    t = UpdateType.Delete
            End Select
            With update
                ' The link flags are swapped so the reversed update points along the chain the
                ' other way. Undo and Redo read the flags of the stored update, not of this
                ' reversed one.
                Return New ListUpdate(t, .Items, .Index, .LinkToPrev, .LinkToNext)
            End With
        End Function
        Public Enum UpdateType
            Insert
            Delete
            AddItems = Insert
        End Enum
    End Class

    'event args
    Public Class ItemsChangingEventArgs
        Inherits System.EventArgs
        Public Update As ListUpdate
        Public Sub New(ByVal update As ListUpdate)
            MyBase.New()
            Me.Update = update
        End Sub
    End Class

    Public Class UpdateTooltipEventArgs
        Inherits System.EventArgs
        Public Item As Object
        Public Sub New(ByVal item As Object)
            MyBase.New()
            Me.Item = item
        End Sub
    End Class

    Public Event ItemsChanging(ByVal sender As Object, ByVal e As ItemsChangingEventArgs)
    Public Event UpdateTooltip(ByVal sender As Object, ByVal e As UpdateTooltipEventArgs)

    ''' <summary>
    ''' -2 matches no value IndexFromPoint returns, including -1 for space below the items, so
    ''' the first mouse move always raises UpdateTooltip.
    ''' </summary>
    Private m_IndexUnderMouse As Integer = -2
    ''' <summary>
    ''' The capacities are initial sizes only. Both stacks grow without limit until ClearUndo.
    ''' </summary>
    Private m_UndoStack As New Stack(40)
    Private m_RedoStack As New Stack(20)

    Public Sub ClearUndo()
        m_UndoStack.Clear()
        m_RedoStack.Clear()
    End Sub

#End Region

#Region "Querying State"

    Public Function Count() As Integer
        Return Items.Count
    End Function

    Public Function CountSelected() As Integer
        Return SelectedIndices.Count
    End Function

    Public Function SelectionEmpty() As Boolean
        Return (SelectedIndex < 0)
    End Function

    Public Function SelectionFull() As Boolean
        ' Full means the first selected row is 0 and every item is selected. An empty list has
        ' SelectedIndex -1 and so is never full.
        Return (SelectedIndex = 0 AndAlso Items.Count = SelectedIndices.Count)
    End Function

    Public Function ClipboardEmpty() As Boolean
        'true if the clipboard is empty
        Return (ObjectClipboard.IsEmpty)
    End Function

    Public Function CanCutItems() As Boolean
        Return Not SelectionEmpty()
    End Function

    Public Function CanCopyItems() As Boolean
        Return Not SelectionEmpty()
    End Function

    Public Function CanPasteItems() As Boolean
        Return Not ClipboardEmpty()
    End Function

    Public Function CanDeleteItems() As Boolean
        Return Not SelectionEmpty()
    End Function

    Public Function CanMoveItemsUp() As Boolean
        ' SelectedIndex is the first selected index, so the topmost selected item must be
        ' below row 0. A value of -1, meaning no selection, also fails.
        Return (SelectedIndex > 0)
    End Function

    Public Function CanMoveItemsDown() As Boolean
        Dim i As Integer = SelectedIndex
        Dim ic As Integer = Items.Count
        Dim isc As Integer = SelectedIndices.Count
        ' SelectedIndex is the first selected index. After the selection is removed the list
        ' holds ic - isc items, and reinserting at i + 1 needs i + 1 <= ic - isc. Example: 5
        ' items with 2 selected allows a first selected index of at most 2.
        Return (i >= 0 AndAlso i < ic - isc)
    End Function

    Public Function CanUndo() As Boolean
        Return (m_UndoStack.Count <> 0)
    End Function

    Public Function CanRedo() As Boolean
        Return (m_RedoStack.Count <> 0)
    End Function

#End Region

#Region "Refreshing State"

    Public Sub UpdateItem(ByVal pos As Integer)
        'this method exists because RefreshItem loses selection information
        Dim bSelected As Boolean = SelectedIndices.Contains(pos)
        RefreshItem(pos)
        If bSelected Then SetSelected(pos, True)
    End Sub

    Public Sub UpdateSelectedItem()
        UpdateItem(SelectedIndex)
    End Sub

    Public Sub UpdateAll()
        For i As Integer = 0 To Count() - 1
            UpdateItem(i)
        Next
    End Sub

#End Region

#Region "Updating State"

    Public Sub ReplaceItems(ByVal item As Object, Optional ByVal addDeletedItemsToClipboard As Boolean = False)
        Dim items(0) As Object
        items(0) = item
        ReplaceItems(items, addDeletedItemsToClipboard)
    End Sub

    Public Sub ReplaceItems(ByVal items() As Object, Optional ByVal addDeletedItemsToClipboard As Boolean = False)
        Dim be, bi As ListUpdate
        Dim si As Integer = SelectedIndex
        ' With no selection nothing is deleted and the items are appended, as PasteItems does.
        If si < 0 Then si = Count()
        Dim se() As Object = SelectedObjects()
        Dim si2() As Object = items
        be = New ListUpdate(ListUpdate.UpdateType.Delete, se, CreateDeleteIndex(se), True, False)
        ' The insert goes to si, the first selected index read before the delete. Removing the
        ' selection leaves earlier rows in place, so si is where the replaced block started.
        ' The delete is linked to the insert so one Undo reverts both.
        bi = New ListUpdate(ListUpdate.UpdateType.Insert, si2, CreateInsertIndex(si2, si), False, True)
        ' The clipboard receives the removed instances themselves, not copies.
        If addDeletedItemsToClipboard Then ObjectClipboard.Reset(se)
        HandleUpdate(be)
        HandleUpdate(bi)
    End Sub

    Public Sub AddItem(ByVal item As Object)
        'insert a single item onto the end of the list
        Dim i As ListUpdate
        Dim si() As Object = {item}
        i = New ListUpdate(ListUpdate.UpdateType.Insert, si, CreateInsertIndex(si, Count()))
        HandleUpdate(i)
    End Sub

    Public Sub CutItems()
        If CanCutItems() Then
            Dim si() As Object = SelectedObjects()
            Dim d As ListUpdate = New ListUpdate(ListUpdate.UpdateType.Delete, si, CreateDeleteIndex(si))
            ObjectClipboard.Reset(si)
            HandleUpdate(d)
        End If
    End Sub

    Public Sub CopyItems()
        If CanCopyItems() Then
            ObjectClipboard.Reset(SelectedObjects())
        End If
    End Sub

    Public Sub PasteItems()
        If CanPasteItems() Then
            ' Pasted items are clones, so the same clipboard contents can be pasted more than
            ' once without putting one instance in the list twice. Every clipboard object must
            ' implement ICloneable or the cast throws.
            Dim si() As Object = CloneClipboardObjects()
            Dim i As Integer = SelectedIndex
            ' With no selection the paste appends. Otherwise it goes above the first selected
            ' item.
            If i < 0 Then i = Count()
            Dim p As ListUpdate = New ListUpdate(ListUpdate.UpdateType.Insert, si, CreateInsertIndex(si, i))
            HandleUpdate(p)
        End If
    End Sub

    Private Function CloneClipboardObjects() As Object()
        Dim o() As Object = ObjectClipboard.ToArray()
        ' The loop relies on ObjectClipboard.Count matching the length of the array from
        ' ToArray.
        Dim c As Integer = ObjectClipboard.Count()
        For i As Integer = 0 To c - 1
            o(i) = DirectCast(o(i), ICloneable).Clone
        Next
        Return o
    End Function

    Public Sub DeleteItems()
        If CanDeleteItems() Then
            Dim se() As Object = SelectedObjects()
            Dim d As ListUpdate = New ListUpdate(ListUpdate.UpdateType.Delete, se, CreateDeleteIndex(se))
            HandleUpdate(d)
        End If
    End Sub

    Public Sub SelectAll()
        For i As Integer = 0 To Count() - 1
            SetSelected(i, True)
        Next
    End Sub

    Public Sub MoveItemsUp()
        If CanMoveItemsUp() Then
            Dim si As Integer = SelectedIndex
            Dim se() As Object = SelectedObjects()
            Dim be As ListUpdate = New ListUpdate(ListUpdate.UpdateType.Delete, se, CreateDeleteIndex(se), True, False)
            ' Indices are taken before the delete runs. Once the selection is removed,
            ' position si - 1 lies just above where the first selected item was, and the whole
            ' selection is reinserted there as one block. Example: with c and e selected in
            ' a,b,c,d,e the result is a,c,e,b,d.
            Dim bi As ListUpdate = New ListUpdate(ListUpdate.UpdateType.Insert, se, CreateInsertIndex(se, si - 1), False, True)
            HandleUpdate(be)
            HandleUpdate(bi)
        End If
    End Sub

    Public Sub MoveItemsDown()
        If CanMoveItemsDown() Then
            Dim si As Integer = SelectedIndex
            Dim se() As Object = SelectedObjects()
            Dim bs As ListUpdate = New ListUpdate(ListUpdate.UpdateType.Delete, se, CreateDeleteIndex(se), True, False)
            ' After the delete, si + 1 is at most the remaining count, so at the latest the
            ' block is appended at the end.
            Dim fs As ListUpdate = New ListUpdate(ListUpdate.UpdateType.Insert, se, CreateInsertIndex(se, si + 1), False, True)
            HandleUpdate(bs)
            HandleUpdate(fs)
        End If
    End Sub

#End Region

#Region "Undo/Redo"

    Public Sub Undo()
        If CanUndo() Then
            Dim more As Boolean = True
            'pop items off undo stack into the redo stack
            While more
                Dim update As ListUpdate = DirectCast(m_UndoStack.Pop(), ListUpdate)
                m_RedoStack.Push(update)
                HandleUpdate(ListUpdate.ReverseUpdate(update), False)
                more = update.LinkToPrev
            End While
        End If
    End Sub

    Public Sub Redo()
        If CanRedo() Then
            Dim more As Boolean = True
            'pop items off the redo stack into the undo stack
            While more
                Dim update As ListUpdate = DirectCast(m_RedoStack.Pop(), ListUpdate)
                m_UndoStack.Push(update)
                HandleUpdate(update, False)
                more = update.LinkToNext
            End While
        End If
    End Sub

#End Region

#Region "Helpers and Event Handlers"

    Public Function SelectedObjects(Optional ByVal cloneItems As Boolean = False) As Object()
        'return an array of the objects of all the selected objects from smallest to largest index
        Dim sel As SelectedObjectCollection = SelectedItems()
        If Not sel Is Nothing Then
            ' With nothing selected, sel.Count - 1 is -1 and this is a zero-length array
            ' rather than Nothing.
            Dim o(sel.Count - 1) As Object
            sel.CopyTo(o, 0)
            If cloneItems Then
                For i As Integer = 0 To o.GetUpperBound(0)
                    ' Cloning needs every selected item to implement ICloneable.
                    o(i) = DirectCast(o(i), ICloneable).Clone()
                Next
            End If
            Return o
        Else
            Return Nothing
        End If
    End Function

    Private Function CreateDeleteIndex(ByVal items() As Object) As Integer()
        'return indicies of items of interest to the list (careful when updating a list with duplicates)
        Dim c As Integer = items.GetUpperBound(0) + 1
        Dim i(c - 1) As Integer
        For n As Integer = 0 To c - 1
            i(n) = Me.Items.IndexOf(items(n))
        Next
        Return i
    End Function

    Private Function CreateInsertIndex(ByVal items() As Object, ByVal pos As Integer) As Integer()
        'return indicies for items to be inserted (careful when inserting items that have duplicates)
        Dim c As Integer = items.GetUpperBound(0) + 1
        Dim i(c - 1) As Integer
        For n As Integer = 0 To c - 1
            i(n) = pos + n
        Next
        Return i
    End Function

    Private Sub HandleUpdate(ByVal update As ListUpdate, Optional ByVal updateUndoStack As Boolean = True)
        Dim i As Integer, c As Integer
        'notify the holder of the components that want to make changes
        RaiseEvent ItemsChanging(Me, New ItemsChangingEventArgs(update))

        ' Undo and Redo pass False here because they move updates between the two stacks
        ' themselves.
        If updateUndoStack Then         'if we update the undo stack we blat the redo stack
            m_UndoStack.Push(update)                'record the update to allow undo to work
            m_RedoStack.Clear()
        End If

        'perform the update
        Select Case update.Type
            Case ListUpdate.UpdateType.Delete               'deletes the specified objects from the listbox

                BeginUpdate()
                ClearSelected()
                ' Delete removes by object, not by Index, and each Remove takes the first
                ' equal item. The recorded indices only matter once the update is reversed
                ' into an insert.
                For i = 0 To update.Items.GetUpperBound(0)
                    Items.Remove(update.Items(i))
                Next
                EndUpdate()
            Case ListUpdate.UpdateType.Insert               'add the items AND SELECT THEM (so if we undo again we delete the correct ones)

                BeginUpdate()
                ClearSelected()
                For c = 0 To update.Items.GetUpperBound(0)
                    Items.Insert(update.Index(c), update.Items(c))
                Next
                EndUpdate()
                For c = 0 To update.Items.GetUpperBound(0)          'this is valid as we end update before calling - on end update the selected items are un selected if invisible
                    SetSelected(Items.IndexOf(update.Items(c)), True)
                Next
        End Select
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim currentIndex As Integer = IndexFromPoint(e.X, e.Y)
            If (currentIndex <> m_IndexUnderMouse) Then
                Dim item As Object
                ' Over empty space the event carries Nothing.
                If (currentIndex < 0) Then item = Nothing Else item = Items(currentIndex)
                RaiseEvent UpdateTooltip(Me, New UpdateTooltipEventArgs(item))
                m_IndexUnderMouse = currentIndex
            End If
            MyBase.OnMouseMove(e)
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
