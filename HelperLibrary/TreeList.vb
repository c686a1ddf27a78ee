Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace TreeList

    Public Enum CheckBoxStyles
        UncheckedFirst
        PartiallyCheckedFirst
    End Enum

    ''' <summary>
    ''' Only TriState changes behaviour here: ChangeCheckBoxToNext pushes a TriState row's state
    ''' down to its children and recomputes a TriState parent from its children.
    ''' </summary>
    Public Enum CheckBoxTypes
        None
        TwoState
        TriState
    End Enum

    ''' <summary>
    ''' UserClicked is what the view passes when a check comes from its TreeView; the value is
    ''' handed down unchanged to child rows.
    ''' </summary>
    Public Enum TreeListViewAction
        Unknown
        UserClicked
    End Enum

    ''' <summary>How a row is drawn.</summary>
    Public Class TextFormatting
        ''' <summary>
        ''' AddRows copies BackColor to the drawn node whenever RowFormat is set, and Color.Empty
        ''' there leaves the TreeView's own background.
        ''' </summary>
        Public Property BackColor As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty
    End Class

    ''' <summary>One value of a row.</summary>
    Public Class Cell
        Public Property Value As Object

        Public Sub New()
        End Sub

        Public Sub New(ByVal value As Object)
            Me.Value = value
        End Sub

        ''' <summary>
        ''' Convert.ToString turns a Nothing value into an empty string, which AddRows then leaves
        ''' out of the row text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Convert.ToString(Value)
        End Function
    End Class

    Public Class TreeListColumn
        Public Property Caption As String
        Public Property AutoSize As Boolean
        Public Property MinWidth As Integer
        Public Property AutoSizeRatio As Single
        Public Property Width As Integer = 100

        Public Sub New(ByVal caption As String)
            Me.Caption = caption
        End Sub
    End Class

    Public Class NodeEventArgs
        Inherits System.EventArgs

        Public ReadOnly Property Node As Node

        Public Sub New(ByVal node As Node)
            Me.Node = node
        End Sub
    End Class

    Public Delegate Sub NodeEventHandler(ByVal sender As Object, ByVal e As NodeEventArgs)

    ''' <summary>The child rows of a node or of the view.</summary>
    Public Class NodeCollection
        Inherits ObjectModel.Collection(Of Node)

        ''' <summary>
        ''' Node sets only ParentNode and TreeListView sets only View, so a top-level collection
        ''' knows its view directly and a child collection knows only its row.
        ''' </summary>
        Friend ReadOnly ParentNode As Node
        Friend ReadOnly View As TreeListView

        Friend Sub New(ByVal parentNode As Node, ByVal view As TreeListView)
            Me.ParentNode = parentNode
            Me.View = view
        End Sub

        ''' <summary>
        ''' Parent becomes the owning row, or Nothing at top level, and OwnerCollection this
        ''' collection; Node.TreeView follows these to find the view.
        ''' </summary>
        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Node)
            item.Parent = ParentNode
            item.OwnerCollection = Me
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

        ''' <summary>
        ''' A child collection has no View, so the view is looked up through its row; rows not yet
        ''' in a view trigger no redraw.
        ''' </summary>
        Private Sub Changed()
            Dim owner As TreeListView = View
            If owner Is Nothing AndAlso ParentNode IsNot Nothing Then owner = ParentNode.TreeView
            If owner IsNot Nothing Then owner.ContentChanged()
        End Sub
    End Class

    ''' <summary>A row of the tree: its cells, its check box and its child rows.</summary>
    Public Class Node
        ''' <summary>
        ''' A new row's Cells is an empty array, not Nothing, so joining its texts gives an empty
        ''' string.
        ''' </summary>
        Private cellValues As Cell() = {}

        Public Property Id As Integer
        Public Property ImageId As Integer = -1
        Public Property Tag As Object
        Public Property RowFormat As TextFormatting
        Public Property CheckBoxStyle As CheckBoxStyles
        Public Property CheckBoxType As CheckBoxTypes = CheckBoxTypes.TwoState
        Public Property CheckState As CheckState = CheckState.Unchecked
        Public Property IsExpanded As Boolean
        Public Property Parent As Node
        Friend Property OwnerCollection As NodeCollection
        Public ReadOnly Property Nodes As NodeCollection

        Public Sub New()
            ' The child collection gets this row and no view, so its changes reach a view only
            ' through TreeView.
            Nodes = New NodeCollection(Me, Nothing)
        End Sub

        Public ReadOnly Property Checked As Boolean
            Get
                Return CheckState = CheckState.Checked
            End Get
        End Property

        Public ReadOnly Property Cells As Cell()
            Get
                Return cellValues
            End Get
        End Property

        ''' <summary>The view the row is shown in, or Nothing before it is added to one.</summary>
        Public ReadOnly Property TreeView As TreeListView
            Get
                ' Climbs to the top row, because only a top-level collection carries View; a row
                ' never added to a view has no OwnerCollection at the top and gives Nothing.
                Dim root As Node = Me
                While root.Parent IsNot Nothing
                    root = root.Parent
                End While
                If root.OwnerCollection Is Nothing Then Return Nothing
                Return root.OwnerCollection.View
            End Get
        End Property

        Public Sub SetData(ByVal cells As Cell())
            ' Keeps the caller's array itself, so later changes to it appear at the next redraw;
            ' no redraw is asked for here.
            cellValues = cells
        End Sub

        Public Sub Expand()
            IsExpanded = True
            Dim view As TreeListView = TreeView
            If view IsNot Nothing Then view.ContentChanged()
        End Sub

        ''' <summary>
        ''' Sets the check box to state. A change raises the view's NodeCheckStateChanged; on a
        ''' tri-state row it also sets every child row, and the parent row shows whether all, some
        ''' or none of its rows are checked.
        ''' </summary>
        Public Sub ChangeCheckBoxToNext(ByVal action As TreeListViewAction, ByVal state As CheckState)
            ' This check ends the recursion: a row already in state neither raises the event nor
            ' walks its children again.
            If CheckState = state Then Exit Sub
            CheckState = state
            Dim view As TreeListView = TreeView
            If view IsNot Nothing Then view.OnNodeCheckStateChanged(New NodeEventArgs(Me))
            ' Indeterminate is never pushed down. Checked or Unchecked is, and each child reruns
            ' this method, raising its own event and recomputing this row as its parent.
            If CheckBoxType = CheckBoxTypes.TriState AndAlso state <> CheckState.Indeterminate Then
                ' ToArray copies the children first, so the loop walks a fixed list.
                For Each child As Node In Nodes.ToArray()
                    child.ChangeCheckBoxToNext(action, state)
                Next
            End If
            ' The parent's state is assigned directly, so it raises no NodeCheckStateChanged and
            ' goes no higher than one level. With three children, two checked gives Indeterminate,
            ' three gives Checked and none gives Unchecked.
            If Parent IsNot Nothing AndAlso Parent.CheckBoxType = CheckBoxTypes.TriState Then
                Dim checkedCount As Integer = Parent.Nodes.Where(Function(n) n.Checked).Count()
                Parent.CheckState = If(checkedCount = 0, CheckState.Unchecked, If(checkedCount = Parent.Nodes.Count, CheckState.Checked, CheckState.Indeterminate))
            End If
            ' Each call asks for its own redraw, nested child calls included, unless the view is
            ' inside BeginUpdate.
            If view IsNot Nothing Then view.ContentChanged()
        End Sub
    End Class

    ''' <summary>
    ''' A tree of rows with one cell a column and a check box a row, shown through a TreeView.
    ''' Changes made between BeginUpdate and EndUpdate are drawn at EndUpdate.
    ''' </summary>
    Public Class TreeListView
        Inherits Control
        Implements ISupportInitialize

        ''' <summary>
        ''' The TreeView that actually shows the rows; ContentChanged rebuilds it from Nodes on
        ''' every redraw.
        ''' </summary>
        Private ReadOnly display As New TreeView With {.Dock = DockStyle.Fill, .CheckBoxes = True, .HideSelection = False}
        ''' <summary>
        ''' Depth of open BeginUpdate calls; redraws wait until it is back at zero.
        ''' </summary>
        Private updating As Integer
        Private focused As Node
        ''' <summary>
        ''' True while ContentChanged rebuilds the TreeView. It stops nested redraws and lets the
        ''' check events from that rebuild pass without being taken as user clicks.
        ''' </summary>
        Private redrawing As Boolean

        Public Event NodeCheckStateChanged As NodeEventHandler

        Public Property AllowColumnReorder As Boolean
        Public Property FitToPageWidth As Boolean
        Public Property IsPrintFooter As Boolean
        Public Property MultiSelect As Boolean
        Public Property PageOrientation As PrintPageOrientation
        Public Property PrintAllRows As Boolean
        Public Property PrintTitle As String
        Public Property PrintWithDisplayedRowHeight As Boolean
        Public Property AllowCheckBoxEdit As Boolean
        Public ReadOnly Property Columns As New List(Of TreeListColumn)
        Public ReadOnly Property Nodes As NodeCollection

        Public Sub New()
            Nodes = New NodeCollection(Nothing, Me)
            Controls.Add(display)
            ' Outside a redraw, a user's check is cancelled unless AllowCheckBoxEdit is set;
            ' during a redraw, setting Checked from the rows must always go through.
            AddHandler display.BeforeCheck, Sub(sender, e) e.Cancel = Not redrawing AndAlso Not AllowCheckBoxEdit
            AddHandler display.AfterCheck, AddressOf DisplayAfterCheck
        End Sub

        Public Property Images As ImageList
            Get
                Return display.ImageList
            End Get
            Set(ByVal value As ImageList)
                display.ImageList = value
            End Set
        End Property

        Public Property FocusedNode As Node
            Get
                Return focused
            End Get
            Set(ByVal value As Node)
                ' Setting the focus redraws the whole tree, so AddRows can select the matching
                ' TreeNode.
                focused = value
                ContentChanged()
            End Set
        End Property

        Public Sub SelectNode(ByVal node As Node)
            FocusedNode = node
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            BeginUpdate()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            EndUpdate()
        End Sub

        Public Sub BeginUpdate()
            updating += 1
        End Sub

        Public Sub EndUpdate()
            ' Extra EndUpdate calls cannot take the count below zero. Each call asks for a redraw,
            ' which happens only once the count reaches zero.
            updating = Math.Max(0, updating - 1)
            ContentChanged()
        End Sub

        ''' <summary>Sorts every level by the text of the rows' cells.</summary>
        Public Sub Sort()
            SortLevel(Nodes)
            ContentChanged()
        End Sub

        Private Shared Sub SortLevel(ByVal level As NodeCollection)
            ' Rows are keyed by their cell texts joined with tabs and compared case-insensitively
            ' in the current culture; OrderBy is stable, so equal keys keep their order. "beta"
            ' and "Alpha" become "Alpha", "beta".
            Dim sorted As Node() = level.OrderBy(Function(n) String.Join(vbTab, n.Cells.Select(Function(c) c.ToString())), StringComparer.CurrentCultureIgnoreCase).ToArray()
            For i As Integer = 0 To sorted.Length - 1
                ' Writing through Item goes to SetItem, which NodeCollection does not override, so
                ' no redraw happens per row; Sort redraws once at the end.
                level.Item(i) = sorted(i)
                SortLevel(sorted(i).Nodes)
            Next
        End Sub

        Friend Sub OnNodeCheckStateChanged(ByVal e As NodeEventArgs)
            RaiseEvent NodeCheckStateChanged(Me, e)
        End Sub

        Friend Sub ContentChanged()
            ' Nothing is drawn while an update is open or a redraw is running; the EndUpdate that
            ' closes the last update does the drawing.
            If updating > 0 OrElse redrawing Then Exit Sub
            redrawing = True
            Try
                display.BeginUpdate()
                ' The whole tree is rebuilt, so expansion and selection come only from IsExpanded
                ' and FocusedNode, not from what was on screen before.
                display.Nodes.Clear()
                AddRows(display.Nodes, Nodes)
                display.EndUpdate()
            Finally
                redrawing = False
            End Try
        End Sub

        Private Sub AddRows(ByVal target As TreeNodeCollection, ByVal rows As NodeCollection)
            For Each row As Node In rows
                ' Empty cell texts are dropped and the rest joined with four spaces; cells "Name",
                ' "" and "42" give "Name    42".
                Dim item As New TreeNode(String.Join("    ", row.Cells.Select(Function(c) c.ToString()).Where(Function(t) t.Length > 0)))
                item.Tag = row
                item.Checked = row.Checked
                item.ImageIndex = row.ImageId
                item.SelectedImageIndex = row.ImageId
                If row.RowFormat IsNot Nothing Then item.BackColor = row.RowFormat.BackColor
                target.Add(item)
                ' Children are added before Expand, so the node already holds its rows when it is
                ' expanded.
                AddRows(item.Nodes, row.Nodes)
                If row.IsExpanded Then item.Expand()
                ' A reference comparison: only the very Node set as FocusedNode is selected.
                If row Is focused Then display.SelectedNode = item
            Next
        End Sub

        Private Sub DisplayAfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs)
            ' Checks set by AddRows during a redraw are ignored, so only user checks reach the
            ' rows.
            If redrawing Then Exit Sub
            ' A TreeView check box has two states, so a user click gives only Checked or
            ' Unchecked; the Tag set in AddRows leads back to the row.
            DirectCast(e.Node.Tag, Node).ChangeCheckBoxToNext(TreeListViewAction.UserClicked, If(e.Node.Checked, CheckState.Checked, CheckState.Unchecked))
        End Sub
    End Class

End Namespace
