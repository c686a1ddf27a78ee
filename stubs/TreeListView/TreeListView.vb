' Stand-in for the third-party TreeListView control (not served by any registry), with the members
' the admin's log window uses: a list view whose items hold child items; double-clicking an item
' expands it (BeforeExpand first, which may cancel) or collapses it, and its children show indented
' below it.
Namespace System.Windows.Forms

    Public Class TreeListViewCancelEventArgs
        Inherits Global.System.ComponentModel.CancelEventArgs

        Public ReadOnly Property Item As TreeListViewItem

        Public Sub New(ByVal item As TreeListViewItem)
            Me.Item = item
        End Sub
    End Class

    ''' <summary>The items of a tree list view or the children of an item.</summary>
    Public Class TreeListViewItemCollection
        Inherits Global.System.Collections.ObjectModel.Collection(Of TreeListViewItem)

        Private ReadOnly view As TreeListView
        Private ReadOnly parent As TreeListViewItem

        Friend Sub New(ByVal view As TreeListView, ByVal parent As TreeListViewItem)
            Me.view = view
            Me.parent = parent
        End Sub

        Public Overloads Function Add(ByVal text As String) As TreeListViewItem
            Dim item As New TreeListViewItem(text, -1)
            Add(item)
            Return item
        End Function

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As TreeListViewItem)
            item.ParentItem = parent
            MyBase.InsertItem(index, item)
            Changed()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            Changed()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Changed()
        End Sub

        Private Sub Changed()
            Dim owner As TreeListView = If(view, parent?.TreeListView)
            owner?.Redraw()
        End Sub

        ''' <summary>Orders items by the text of one column.</summary>
        Public Class TreeListViewItemCollectionComparer
            Implements IComparer(Of TreeListViewItem)

            Public Property Column As Integer
            Public Property SortOrder As SortOrder = SortOrder.None

            Public Function Compare(ByVal x As TreeListViewItem, ByVal y As TreeListViewItem) As Integer Implements IComparer(Of TreeListViewItem).Compare
                Dim textX As String = If(Column < x.SubItems.Count, x.SubItems(Column).Text, String.Empty)
                Dim textY As String = If(Column < y.SubItems.Count, y.SubItems(Column).Text, String.Empty)
                Dim result As Integer = String.Compare(textX, textY, StringComparison.CurrentCultureIgnoreCase)
                Return If(SortOrder = SortOrder.Descending, -result, result)
            End Function
        End Class
    End Class

    Public Class TreeListViewItem
        Inherits ListViewItem

        Public ReadOnly Property Items As TreeListViewItemCollection
        Public Property IsExpanded As Boolean
        Friend Property ParentItem As TreeListViewItem
        Friend Property Owner As TreeListView

        Public Sub New(ByVal text As String, ByVal imageIndex As Integer)
            MyBase.New(text, imageIndex)
            Items = New TreeListViewItemCollection(Nothing, Me)
        End Sub

        Public ReadOnly Property TreeListView As TreeListView
            Get
                Dim root As TreeListViewItem = Me
                While root.ParentItem IsNot Nothing
                    root = root.ParentItem
                End While
                Return root.Owner
            End Get
        End Property
    End Class

    Public Class TreeListView
        Inherits HelperLibrary.ListViewEx

        Private redrawing As Boolean

        Public Event BeforeExpand(ByVal sender As Object, ByVal e As TreeListViewCancelEventArgs)

        Public Property Comparer As TreeListViewItemCollection.TreeListViewItemCollectionComparer

        Public Shadows ReadOnly Property Items As TreeListViewItemCollection

        Public Sub New()
            Items = New TreeListViewItemCollection(Me, Nothing)
            View = View.Details
            FullRowSelect = True
        End Sub

        ''' <summary>Every item of the tree, children included.</summary>
        Public ReadOnly Property ItemsCount As Integer
            Get
                Return Items.Sum(Function(item) 1 + CountOf(item))
            End Get
        End Property

        Private Shared Function CountOf(ByVal item As TreeListViewItem) As Integer
            Return item.Items.Sum(Function(child) 1 + CountOf(child))
        End Function

        Friend Sub Redraw()
            If redrawing Then Exit Sub
            redrawing = True
            Try
                BeginUpdate()
                MyBase.Items.Clear()
                Dim roots As IEnumerable(Of TreeListViewItem) = Items
                If Comparer IsNot Nothing AndAlso Comparer.SortOrder <> SortOrder.None Then roots = roots.OrderBy(Function(i) i, Comparer)
                For Each root As TreeListViewItem In roots
                    root.Owner = Me
                    Show(root, 0)
                Next
                EndUpdate()
            Finally
                redrawing = False
            End Try
        End Sub

        Private Sub Show(ByVal item As TreeListViewItem, ByVal level As Integer)
            item.IndentCount = level
            MyBase.Items.Add(item)
            If item.IsExpanded Then
                For Each child As TreeListViewItem In item.Items
                    Show(child, level + 1)
                Next
            End If
        End Sub

        ''' <summary>Expands a collapsed item (unless BeforeExpand cancels) or collapses an expanded one.</summary>
        Public Sub Toggle(ByVal item As TreeListViewItem)
            If Not item.IsExpanded Then
                Dim e As New TreeListViewCancelEventArgs(item)
                RaiseEvent BeforeExpand(Me, e)
                If e.Cancel Then Exit Sub
            End If
            item.IsExpanded = Not item.IsExpanded
            Redraw()
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
            Dim hit As TreeListViewItem = TryCast(GetItemAt(e.X, e.Y), TreeListViewItem)
            If hit IsNot Nothing AndAlso hit.Items.Count > 0 Then Toggle(hit)
            MyBase.OnMouseDoubleClick(e)
        End Sub
    End Class

End Namespace
