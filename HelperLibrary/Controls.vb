Imports System.ComponentModel
Imports System.Drawing
Imports System.ServiceProcess
Imports System.Windows.Forms

''' <summary>A ListView that sorts by the column whose header is clicked (SortColumn), and can draw a plain header.</summary>
Public Class ListViewEx
    Inherits ListView

    ''' <summary>
    ''' Column whose text the items are sorted by; OnColumnClick compares a click against it to
    ''' decide whether the click repeats the current column.
    ''' </summary>
    Private sortColumnValue As Integer
    ''' <summary>
    ''' Sort direction kept between clicks; each time SortColumn is set, a new ColumnTextComparer
    ''' takes a copy of it, so changing this field alone does not re-sort.
    ''' </summary>
    Private ascending As Boolean = True

    ''' <summary>
    ''' Read by OnDrawColumnHeader, which the ListView raises only when OwnerDraw is on; with
    ''' OwnerDraw off, headers draw normally whatever this holds.
    ''' </summary>
    Public Property UseStylishHeader As Boolean

    Public Property SortColumn As Integer
        Get
            Return sortColumnValue
        End Get
        Set(ByVal value As Integer)
            sortColumnValue = value
            ' Assigning ListViewItemSorter makes the ListView sort at once, so setting SortColumn
            ' from code sorts immediately, in whatever direction the last click left.
            ListViewItemSorter = New ColumnTextComparer(value, ascending)
        End Set
    End Property

    Protected Overrides Sub OnColumnClick(ByVal e As ColumnClickEventArgs)
        ' A second click on the sorted column flips the direction; a click on any other column
        ' starts ascending. Example: clicks on columns 2, 2, 3 give ascending, descending,
        ' ascending.
        ascending = If(e.Column = sortColumnValue, Not ascending, True)
        ' Set through the property rather than the field, so the comparer is rebuilt and the list
        ' re-sorted with the direction just chosen.
        SortColumn = e.Column
        MyBase.OnColumnClick(e)
    End Sub

    Protected Overrides Sub OnDrawColumnHeader(ByVal e As DrawListViewColumnHeaderEventArgs)
        If UseStylishHeader Then
            ' Fills the header cell with the light control colour and draws its text left-aligned
            ' and vertically centred, in the control's font and fore colour, with no sort arrow.
            e.Graphics.FillRectangle(SystemBrushes.ControlLight, e.Bounds)
            TextRenderer.DrawText(e.Graphics, e.Header.Text, Font, e.Bounds, ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
        Else
            ' Otherwise the system draws the header.
            e.DrawDefault = True
        End If
        MyBase.OnDrawColumnHeader(e)
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawListViewItemEventArgs)
        ' Rows here, and sub-items in OnDrawSubItem, keep the system look when OwnerDraw is on;
        ' only headers get custom drawing.
        e.DrawDefault = True
        MyBase.OnDrawItem(e)
    End Sub

    Protected Overrides Sub OnDrawSubItem(ByVal e As DrawListViewSubItemEventArgs)
        e.DrawDefault = True
        MyBase.OnDrawSubItem(e)
    End Sub

    ''' <summary>
    ''' Compares two ListViewItems by the text of one column, in the direction fixed when it was
    ''' built.
    ''' </summary>
    Private Class ColumnTextComparer
        Implements IComparer
        Private ReadOnly column As Integer
        Private ReadOnly ascending As Boolean

        Public Sub New(ByVal column As Integer, ByVal ascending As Boolean)
            Me.column = column
            Me.ascending = ascending
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim a As ListViewItem = DirectCast(x, ListViewItem), b As ListViewItem = DirectCast(y, ListViewItem)
            ' An item with fewer sub-items than the column index sorts as if that cell were empty,
            ' so short rows come first when ascending instead of throwing.
            Dim textA As String = If(column < a.SubItems.Count, a.SubItems(column).Text, String.Empty)
            Dim textB As String = If(column < b.SubItems.Count, b.SubItems(column).Text, String.Empty)
            ' Compared as text under the current culture, ignoring case, so numbers sort by
            ' character: "10" comes before "9".
            Dim result As Integer = String.Compare(textA, textB, StringComparison.CurrentCultureIgnoreCase)
            ' Descending negates the result: "apple" against "Banana" gives a negative value
            ' ascending and a positive one descending.
            Return If(ascending, result, -result)
        End Function
    End Class
End Class

''' <summary>A NumericUpDown that raises ValueChanged while the user types, not only when the box is left.</summary>
Public Class ImmediateNumericUpDown
    Inherits NumericUpDown

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        Dim typed As Decimal
        ' The text is parsed with the current culture at each change; a value is taken only when
        ' it parses and lies within Minimum to Maximum, so partial input such as "-", or "150"
        ' with Maximum 100, leaves Value as it was. The inequality check avoids setting Value to
        ' what it already holds.
        If Decimal.TryParse(Text, typed) AndAlso typed >= Minimum AndAlso typed <= Maximum AndAlso typed <> Value Then Value = typed
    End Sub
End Class

''' <summary>A TextBox that takes digits only.</summary>
Public Class NumbersOnlyTextBox
    Inherits TextBox

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        ' Typed characters that are neither digits nor control characters are dropped here;
        ' control characters such as Backspace pass, and pasted text or text set from code is
        ' cleaned in OnTextChanged.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then e.Handled = True
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        ' Keeps only the digits, so "12-3a" becomes "123"; Char.IsDigit also accepts decimal
        ' digits of other scripts.
        Dim digits As String = New String(Text.Where(AddressOf Char.IsDigit).ToArray())
        If digits <> Text Then
            ' Setting Text re-enters this method, where the cleaned text passes the check and the
            ' base event is raised once for it.
            Text = digits
            ' Returning here keeps TextChanged from being raised for the text that still held
            ' non-digits.
            Exit Sub
        End If
        MyBase.OnTextChanged(e)
    End Sub
End Class

''' <summary>
''' A timer that counts down: Remaining starts at Interval and drops by RemainingInterval at each
''' step; Tick is raised when it reaches zero, and counting starts over. Setting Remaining restarts
''' the count from that value.
''' </summary>
Public Class TimerEx
    Inherits Component

    ''' <summary>
    ''' A Windows Forms timer whose Interval is RemainingInterval; its ticks are only counted, and
    ''' the public Tick is raised from stepTimer_Tick.
    ''' </summary>
    Private WithEvents stepTimer As New Timer
    ''' <summary>
    ''' Milliseconds left before the next Tick; stepTimer_Tick lowers it at each step and resets it
    ''' to intervalValue when it reaches zero.
    ''' </summary>
    Private remainingValue As Integer
    ''' <summary>
    ''' Length of one full count in milliseconds, 1000 unless Interval is set.
    ''' </summary>
    Private intervalValue As Integer = 1000

    Public Event Tick As EventHandler

    Public Sub New()
    End Sub

    Public Sub New(ByVal container As IContainer)
        ' Joining the container lets the container's Dispose also dispose this timer and its step
        ' timer.
        container.Add(Me)
    End Sub

    Public Property Enabled As Boolean
        Get
            Return stepTimer.Enabled
        End Get
        Set(ByVal value As Boolean)
            ' Enabling always restarts the count from Interval, so a Remaining set before enabling
            ' is overwritten; disabling keeps the remaining value.
            If value Then remainingValue = intervalValue
            stepTimer.Enabled = value
        End Set
    End Property

    Public Property Interval As Integer
        Get
            Return intervalValue
        End Get
        Set(ByVal value As Integer)
            ' Takes effect at the next reset; the count under way keeps its remaining value.
            intervalValue = value
        End Set
    End Property

    Public Property RemainingInterval As Integer
        Get
            Return stepTimer.Interval
        End Get
        Set(ByVal value As Integer)
            ' Clamped to at least one millisecond because the Windows Forms Timer rejects smaller
            ' intervals; zero or a negative value becomes 1.
            stepTimer.Interval = Math.Max(1, value)
        End Set
    End Property

    Public Property Remaining As Integer
        Get
            Return remainingValue
        End Get
        Set(ByVal value As Integer)
            ' Only the value is replaced; the step timer keeps its phase, and the next step
            ' subtracts from this value.
            remainingValue = value
        End Set
    End Property

    Private Sub stepTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles stepTimer.Tick
        ' Example with Interval 1000 and RemainingInterval 300: 700, 400, 100, then -200, so Tick
        ' comes at the fourth step, 1200 ms after the start, and the overshoot is not carried into
        ' the next count.
        remainingValue -= stepTimer.Interval
        If remainingValue > 0 Then Exit Sub
        ' Reset before Tick is raised, so a handler that reads or sets Remaining works on the new
        ' count.
        remainingValue = intervalValue
        RaiseEvent Tick(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The step timer is disposed only on an explicit Dispose, not from a finalizer.
        If disposing Then stepTimer.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class

''' <summary>A ComboBox of Items (text in Value, key in Tag), filled from a DataTable.</summary>
Public Class AdvComboBox
    Inherits ComboBox

    Public Property BorderItemColor As Color = SystemColors.Window

    ''' <summary>
    ''' One Item per row: the text column as Value, the tag column as Tag. firstItemText, when not
    ''' empty, adds a first item of that text whose Tag is firstItemTag.
    ''' </summary>
    Public Sub Fill(ByVal table As DataTable, ByVal textColumn As String, ByVal tagColumn As String, ByVal firstItemText As String, ByVal firstItemTag As String)
        ' BeginUpdate and EndUpdate keep the list from repainting for each added row.
        BeginUpdate()
        ' Clearing drops the old items together with the selection.
        Items.Clear()
        ' The leading item gets a Nothing Tag when firstItemTag is empty or Nothing, so
        ' SelectedItemTag returns Nothing for it.
        If Not String.IsNullOrEmpty(firstItemText) Then Items.Add(New Item(firstItemText, If(String.IsNullOrEmpty(firstItemTag), Nothing, firstItemTag)))
        If table IsNot Nothing Then
            For Each row As DataRow In table.Rows
                ' Convert.ToString turns a DBNull text cell into an empty string; the tag cell is
                ' stored as it is, DBNull included.
                Items.Add(New Item(Convert.ToString(row(textColumn)), row(tagColumn)))
            Next
        End If
        EndUpdate()
    End Sub

    <Browsable(False)>
    Public Property SelectedItemName As String
        Get
            ' Nothing when no entry is selected or the selected entry is not an Item.
            Dim selected As Item = TryCast(SelectedItem, Item)
            Return If(selected Is Nothing, Nothing, Convert.ToString(selected.Value))
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then Exit Property
            ' Selects the first item whose Value text equals value; when none matches,
            ' SelectedItem becomes Nothing and the selection is cleared. A Nothing value leaves
            ' the selection alone.
            SelectedItem = Items.OfType(Of Item)().FirstOrDefault(Function(i) Convert.ToString(i.Value) = value)
        End Set
    End Property

    ''' <summary>The Tag of the selected item; setting it selects the item with that Tag.</summary>
    <Browsable(False)>
    Public Property SelectedItemTag As Object
        Get
            Dim selected As Item = TryCast(SelectedItem, Item)
            Return If(selected Is Nothing, Nothing, selected.Tag)
        End Get
        Set(ByVal value As Object)
            If value Is Nothing Then Exit Property
            ' Matches by Equals or by string form, so an Integer 5 finds a tag stored as the Long
            ' 5 or the text "5"; the first match wins, and no match clears the selection.
            SelectedItem = Items.OfType(Of Item)().FirstOrDefault(Function(i) Equals(i.Tag, value) OrElse Convert.ToString(i.Tag) = Convert.ToString(value))
        End Set
    End Property
End Class

''' <summary>
''' Start, stop and restart buttons, the status and the start type of one of the named services.
''' Save applies the start type chosen.
''' </summary>
Public Class AdvServiceControllerBox
    Inherits UserControl

    Public ReadOnly btnStart As New Button With {.Text = "  &Start", .Width = 80}
    Public ReadOnly btnStop As New Button With {.Text = "  S&top", .Width = 80}
    Public ReadOnly btnRestart As New Button With {.Text = "  &Restart", .Width = 80}
    ''' <summary>
    ''' Holds the service display names; the selected one names the controller that ServiceSelected
    ''' builds.
    ''' </summary>
    Private ReadOnly cbServices As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 220}
    Private ReadOnly cbStartup As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 110}
    Private ReadOnly lblStatus As New Label With {.AutoSize = True}
    ''' <summary>
    ''' Polls the service state through ShowState, every 800 ms unless RefreshInterval changes it;
    ''' it runs only after Service gives a controller and until a refresh fails.
    ''' </summary>
    Private WithEvents refreshTimer As New Timer With {.Interval = 800}
    ''' <summary>
    ''' The service the buttons act on; Nothing until Service is set or a name is chosen in
    ''' cbServices.
    ''' </summary>
    Private controller As AdvServiceController

    Public Event Changed As EventHandler
    Public Event SelectedServiceChanged As EventHandler

    Public Property ServiceName As String
    ''' <summary>The start parameters, separated by spaces, that Start hands the service.</summary>
    Public Property Parameters As String

    Public Sub New()
        Dim rows As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.LeftToRight}
        rows.Controls.AddRange(New Control() {cbServices, lblStatus, btnStart, btnStop, btnRestart, cbStartup})
        Controls.Add(rows)
        cbStartup.Items.AddRange(New Object() {ServiceStartupType.Automatic, ServiceStartupType.Manual, ServiceStartupType.Disabled})
        ' Parameters is split on spaces with empty entries dropped, so "-a  -b" hands the service
        ' {"-a", "-b"} and Nothing hands an empty array.
        AddHandler btnStart.Click, Sub() Act(Sub() controller.Start(If(Parameters, String.Empty).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)))
        AddHandler btnStop.Click, Sub() Act(Sub() controller.Stop())
        AddHandler btnRestart.Click, Sub() Act(Sub() controller.Restart())
        AddHandler cbServices.SelectedIndexChanged, AddressOf ServiceSelected
        ' Raised for a choice the user makes and also when ShowState selects a different start
        ' type read from the service.
        AddHandler cbStartup.SelectedIndexChanged, Sub() RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    Public Property RefreshInterval As Integer
        Get
            Return refreshTimer.Interval
        End Get
        Set(ByVal value As Integer)
            ' Clamped to at least one millisecond, the least the Windows Forms Timer accepts.
            refreshTimer.Interval = Math.Max(1, value)
        End Set
    End Property

    Public Property Services As String()
        Get
            ' The cast holds for items put in through the setter, which adds only strings.
            Return cbServices.Items.Cast(Of String)().ToArray()
        End Get
        Set(ByVal value As String())
            cbServices.Items.Clear()
            ' Replacing the list clears the selection, but the current controller stays until
            ' another name is chosen.
            If value IsNot Nothing Then cbServices.Items.AddRange(value)
        End Set
    End Property

    Public WriteOnly Property Service As AdvServiceController
        Set(ByVal value As AdvServiceController)
            controller = value
            ' Selecting the name can raise ServiceSelected, which keeps this controller because
            ' its DisplayName matches.
            If value IsNot Nothing Then cbServices.SelectedItem = value.DisplayName
            ShowState()
            ' Polling runs only while there is a controller; setting Nothing also clears the
            ' status label through ShowState.
            refreshTimer.Enabled = value IsNot Nothing
        End Set
    End Property

    Public ReadOnly Property DisplayName As String
        Get
            ' Empty string when nothing is selected.
            Return Convert.ToString(cbServices.SelectedItem)
        End Get
    End Property

    Public Property ServiceStartupType As ServiceStartupType
        Get
            ' No selection reads as Unknown, and the setter turns Unknown back into no selection,
            ' so the two map onto each other.
            Return If(cbStartup.SelectedItem Is Nothing, ServiceStartupType.Unknown, CType(cbStartup.SelectedItem, ServiceStartupType))
        End Get
        Set(ByVal value As ServiceStartupType)
            cbStartup.SelectedItem = If(value = ServiceStartupType.Unknown, Nothing, CObj(value))
        End Set
    End Property

    ''' <summary>Applies the chosen start type to the service.</summary>
    Public Sub Save()
        ' Nothing is written when no start type is chosen or no service is set.
        If controller IsNot Nothing AndAlso ServiceStartupType <> ServiceStartupType.Unknown Then controller.ServiceStartupType = ServiceStartupType
    End Sub

    Private Sub ServiceSelected(ByVal sender As Object, ByVal e As EventArgs)
        ' A controller is built only when the chosen name differs from the current one, so
        ' re-selecting the same service keeps its instance.
        If controller Is Nothing OrElse controller.DisplayName <> DisplayName Then controller = New AdvServiceController(DisplayName)
        ShowState()
        RaiseEvent SelectedServiceChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub Act(ByVal work As Action)
        Try
            ' An exception from the work is shown in a message box instead of leaving the click
            ' handler; the state is refreshed afterwards either way, so the buttons match the new
            ' status.
            If controller IsNot Nothing Then work()
        Catch ex As Exception
            AdvMessageBox.Show(ex)
        End Try
        ShowState()
    End Sub

    Private Sub ShowState()
        Try
            If controller Is Nothing Then
                lblStatus.Text = String.Empty
                Exit Sub
            End If
            ' Refresh is called before Status is read so the values are current rather than
            ' cached.
            controller.Refresh()
            lblStatus.Text = controller.StatusStr
            ' Start needs a stopped service, Stop and Restart a running one; in a pending state
            ' such as StartPending all three are disabled.
            btnStart.Enabled = controller.Status = ServiceControllerStatus.Stopped
            btnStop.Enabled = controller.Status = ServiceControllerStatus.Running
            btnRestart.Enabled = controller.Status = ServiceControllerStatus.Running
            ' Writing the start type here can raise Changed through cbStartup.
            ServiceStartupType = controller.ServiceStartupType
        Catch ex As Exception
            lblStatus.Text = ex.Message
            ' Polling stops after a failed refresh so the error is not hit at every tick; setting
            ' Service enables it again.
            refreshTimer.Enabled = False
        End Try
    End Sub

    Private Sub refreshTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles refreshTimer.Tick
        ShowState()
    End Sub
End Class
