' Stands in for BrightIdeasSoftware ObjectListView (an outside list control library that no
' package serves): a ListView that turns model objects into rows through each column's
' AspectName/AspectGetter, keeps check state through CheckedAspectName or the check-state
' delegates, filters rows with a model filter and saves/restores its column layout. It draws
' nothing of its own: renderers are only held.
Imports System.ComponentModel
Imports System.IO

Namespace BrightIdeasSoftware

    Public Delegate Function AspectGetterDelegate(ByVal rowObject As Object) As Object
    Public Delegate Function BooleanCheckStateGetterDelegate(ByVal rowObject As Object) As Boolean
    Public Delegate Function BooleanCheckStatePutterDelegate(ByVal rowObject As Object, ByVal newValue As Boolean) As Boolean

    Public Interface IRenderer
    End Interface

    Public Interface IModelFilter
        Function Filter(ByVal modelObject As Object) As Boolean
    End Interface

    Public Class TextOverlay
        Public Property Text As String
    End Class

    Public Class OLVColumn
        Inherits ColumnHeader

        Public Property AspectName As String
        Public Property AspectGetter As AspectGetterDelegate
        Public Property AutoCompleteEditor As Boolean = True
        Public Property FillsFreeSpace As Boolean
        Public Property IsEditable As Boolean = True
        Public Property UseInitialLetterForGroup As Boolean
        Public Property Hyperlink As Boolean
        Public Property IsVisible As Boolean = True
        Public Property CheckBoxes As Boolean
        Public Property MaximumWidth As Integer = -1
        Public Property MinimumWidth As Integer = -1
        Public Property Renderer As IRenderer

        Public Function GetValue(ByVal rowObject As Object) As Object
            If AspectGetter IsNot Nothing Then Return AspectGetter(rowObject)
            If String.IsNullOrEmpty(AspectName) OrElse rowObject Is Nothing Then Return Nothing
            Dim value As Object = rowObject
            For Each part As String In AspectName.Split("."c)
                If value Is Nothing Then Return Nothing
                Dim p = value.GetType().GetProperty(part)
                If p IsNot Nothing Then
                    value = p.GetValue(value, Nothing)
                Else
                    Dim f = value.GetType().GetField(part)
                    If f Is Nothing Then Return Nothing
                    value = f.GetValue(value)
                End If
            Next
            Return value
        End Function

        Public Function GetStringValue(ByVal rowObject As Object) As String
            Dim v As Object = GetValue(rowObject)
            Return If(v Is Nothing, String.Empty, v.ToString())
        End Function
    End Class

    Public Class TextMatchFilter
        Implements IModelFilter

        Private ReadOnly _list As ObjectListView
        Private ReadOnly _text As String
        Private ReadOnly _comparison As StringComparison

        Public Sub New(ByVal olv As ObjectListView, ByVal text As String, ByVal comparison As StringComparison)
            _list = olv
            _text = text
            _comparison = comparison
        End Sub

        ''' <summary>True when any shown column's text of the model contains the search text.</summary>
        Public Function Filter(ByVal modelObject As Object) As Boolean Implements IModelFilter.Filter
            If String.IsNullOrEmpty(_text) Then Return True
            For Each c As ColumnHeader In _list.Columns
                Dim col = TryCast(c, OLVColumn)
                If col IsNot Nothing AndAlso col.GetStringValue(modelObject).IndexOf(_text, _comparison) >= 0 Then Return True
            Next
            Return False
        End Function
    End Class

    Public Class HighlightTextRenderer
        Implements IRenderer

        Public Sub New()
        End Sub

        Public Sub New(ByVal filter As TextMatchFilter)
            Me.Filter = filter
        End Sub

        Public Property Filter As TextMatchFilter
        Public Property UseGdiTextRendering As Boolean = True
    End Class

    Public Class CheckStateRenderer
        Implements IRenderer
    End Class

    Public Class ObjectListView
        Inherits ListView
        Implements ISupportInitialize

        Public Enum CellEditActivateMode
            None = 0
            SingleClick = 1
            DoubleClick = 2
            F2Only = 3
        End Enum

        Public Shared MenuLabelGroupBy As String = "Group by '{0}'"
        Public Shared MenuLabelLockGroupingOn As String = "Lock grouping on '{0}'"
        Public Shared MenuLabelSortAscending As String = "Sort ascending by '{0}'"
        Public Shared MenuLabelSortDescending As String = "Sort descending by '{0}'"
        Public Shared MenuLabelTurnOffGroups As String = "Turn off groups"
        Public Shared MenuLabelUnlockGroupingOn As String = "Unlock grouping from '{0}'"
        Public Shared MenuLabelUnsort As String = "Unsort"

        Private ReadOnly _allColumns As New List(Of OLVColumn)
        Private ReadOnly _objects As New ArrayList
        Private _modelFilter As IModelFilter
        Private _building As Boolean

        Public ReadOnly Property AllColumns As List(Of OLVColumn)
            Get
                Return _allColumns
            End Get
        End Property

        Public Property CellEditActivation As CellEditActivateMode
        Public Property CheckedAspectName As String
        Public Property IncludeHiddenColumnsInDataTransfer As Boolean
        Public Property SelectColumnsMenuStaysOpen As Boolean = True
        Public Property SelectColumnsOnRightClick As Boolean = True
        Public Property UseExplorerTheme As Boolean
        Public Property UseFiltering As Boolean
        Public Property RenderNonEditableCheckboxesAsDisabled As Boolean
        Public Property ShowCommandMenuOnRightClick As Boolean
        Public Property TriStateCheckBoxes As Boolean
        Public Property UseHyperlinks As Boolean
        Public Property DefaultRenderer As IRenderer
        Public ReadOnly Property OverlayText As New TextOverlay
        Public Property BooleanCheckStateGetter As BooleanCheckStateGetterDelegate
        Public Property BooleanCheckStatePutter As BooleanCheckStatePutterDelegate

        Public Event SelectionChanged As EventHandler

        Public Property ModelFilter As IModelFilter
            Get
                Return _modelFilter
            End Get
            Set(ByVal value As IModelFilter)
                _modelFilter = value
                BuildList()
            End Set
        End Property

        ''' <summary>All model objects, shown or filtered out.</summary>
        Public Property Objects As IEnumerable
            Get
                Return _objects.ToArray()
            End Get
            Set(ByVal value As IEnumerable)
                SetObjects(value)
            End Set
        End Property

        Public ReadOnly Property SelectedObjects As IList
            Get
                Dim l As New ArrayList
                For Each item As ListViewItem In SelectedItems
                    l.Add(item.Tag)
                Next
                Return l
            End Get
        End Property

        Public ReadOnly Property SelectedObject As Object
            Get
                Return If(SelectedItems.Count = 1, SelectedItems(0).Tag, Nothing)
            End Get
        End Property

        Public Function GetColumn(ByVal index As Integer) As OLVColumn
            Return CType(Columns(index), OLVColumn)
        End Function

        Public Sub SetObjects(ByVal collection As IEnumerable)
            _objects.Clear()
            If collection IsNot Nothing Then
                For Each o As Object In collection
                    _objects.Add(o)
                Next
            End If
            BuildList()
        End Sub

        ''' <summary>Rebuilds the rows from the objects, keeping those the model filter accepts.</summary>
        Public Sub BuildList()
            Dim selected As IList = SelectedObjects
            BeginUpdate()
            _building = True
            Try
                Items.Clear()
                For Each o As Object In _objects
                    If IsShown(o) Then
                        Dim item = MakeItem(o)
                        Items.Add(item)
                        If selected.Contains(o) Then item.Selected = True
                    End If
                Next
            Finally
                _building = False
                EndUpdate()
            End Try
            FillFreeSpace()
        End Sub

        Public Sub AddObject(ByVal modelObject As Object)
            _objects.Add(modelObject)
            If IsShown(modelObject) Then
                _building = True
                Try
                    Items.Add(MakeItem(modelObject))
                Finally
                    _building = False
                End Try
            End If
        End Sub

        Public Sub RemoveObjects(ByVal modelObjects As ICollection)
            For Each o As Object In New ArrayList(modelObjects)
                _objects.Remove(o)
                Dim item = FindItem(o)
                If item IsNot Nothing Then Items.Remove(item)
            Next
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub RefreshObject(ByVal modelObject As Object)
            Dim item = FindItem(modelObject)
            If item Is Nothing Then Return
            _building = True
            Try
                item.Checked = RefreshTexts(item, modelObject).Checked
            Finally
                _building = False
            End Try
        End Sub

        ''' <summary>Shows the row's current texts; gives the freshly built row.</summary>
        Private Function RefreshTexts(ByVal item As ListViewItem, ByVal modelObject As Object) As ListViewItem
            Dim fresh = MakeItem(modelObject)
            For i As Integer = 0 To fresh.SubItems.Count - 1
                If i < item.SubItems.Count Then item.SubItems(i).Text = fresh.SubItems(i).Text Else item.SubItems.Add(fresh.SubItems(i).Text)
            Next
            Return fresh
        End Function

        Public Sub SelectObject(ByVal modelObject As Object)
            SelectedItems.Clear()
            Dim item = FindItem(modelObject)
            If item IsNot Nothing Then
                item.Selected = True
                item.Focused = True
            End If
        End Sub

        Public Sub EnsureModelVisible(ByVal modelObject As Object)
            Dim item = FindItem(modelObject)
            If item IsNot Nothing Then item.EnsureVisible()
        End Sub

        ''' <summary>Column layout (display order, width, shown) as bytes.</summary>
        Public Function SaveState() As Byte()
            Using ms As New MemoryStream, w As New BinaryWriter(ms)
                w.Write("OLVState1")
                w.Write(_allColumns.Count)
                For Each c As OLVColumn In _allColumns
                    w.Write(c.IsVisible AndAlso Columns.Contains(c))
                    w.Write(If(Columns.Contains(c), c.DisplayIndex, -1))
                    w.Write(c.Width)
                Next
                w.Flush()
                Return ms.ToArray()
            End Using
        End Function

        Public Function RestoreState(ByVal state As Byte()) As Boolean
            Try
                Using r As New BinaryReader(New MemoryStream(state))
                    If r.ReadString() <> "OLVState1" OrElse r.ReadInt32() <> _allColumns.Count Then Return False
                    Dim shown As New List(Of Integer)
                    Dim order(_allColumns.Count - 1) As Integer
                    For i As Integer = 0 To _allColumns.Count - 1
                        If r.ReadBoolean() Then shown.Add(i)
                        order(i) = r.ReadInt32()
                        _allColumns(i).Width = r.ReadInt32()
                    Next
                    For i As Integer = 0 To _allColumns.Count - 1
                        _allColumns(i).IsVisible = shown.Contains(i)
                    Next
                    Columns.Clear()
                    Columns.AddRange(shown.Select(Function(i) CType(_allColumns(i), ColumnHeader)).ToArray())
                    For Each i As Integer In shown.OrderBy(Function(k) order(k))
                        _allColumns(i).DisplayIndex = Math.Min(order(i), Columns.Count - 1)
                    Next
                End Using
                BuildList()
                Return True
            Catch ex As EndOfStreamException
                Return False
            End Try
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Private Function IsShown(ByVal o As Object) As Boolean
            Return Not UseFiltering OrElse _modelFilter Is Nothing OrElse _modelFilter.Filter(o)
        End Function

        Private Function FindItem(ByVal modelObject As Object) As ListViewItem
            For Each item As ListViewItem In Items
                If Object.Equals(item.Tag, modelObject) Then Return item
            Next
            Return Nothing
        End Function

        Private Function MakeItem(ByVal o As Object) As ListViewItem
            Dim item As New ListViewItem With {.Tag = o}
            For i As Integer = 0 To Columns.Count - 1
                Dim col = TryCast(Columns(i), OLVColumn)
                Dim text As String = If(col Is Nothing, String.Empty, col.GetStringValue(o))
                If i = 0 Then item.Text = text Else item.SubItems.Add(text)
            Next
            If CheckBoxes Then item.Checked = GetCheckState(o)
            Return item
        End Function

        Private Function GetCheckState(ByVal o As Object) As Boolean
            If BooleanCheckStateGetter IsNot Nothing Then Return BooleanCheckStateGetter(o)
            If Not String.IsNullOrEmpty(CheckedAspectName) Then
                Dim v = New OLVColumn With {.AspectName = CheckedAspectName}.GetValue(o)
                Return v IsNot Nothing AndAlso CBool(v)
            End If
            Return False
        End Function

        Protected Overrides Sub OnItemCheck(ByVal e As ItemCheckEventArgs)
            If Not _building AndAlso e.Index >= 0 AndAlso e.Index < Items.Count Then
                Dim o As Object = Items(e.Index).Tag
                Dim wanted As Boolean = e.NewValue = CheckState.Checked
                If BooleanCheckStatePutter IsNot Nothing Then
                    wanted = BooleanCheckStatePutter(o, wanted)
                ElseIf Not String.IsNullOrEmpty(CheckedAspectName) Then
                    Dim p = o.GetType().GetProperty(CheckedAspectName)
                    If p IsNot Nothing AndAlso p.CanWrite Then p.SetValue(o, wanted, Nothing)
                End If
                e.NewValue = If(wanted, CheckState.Checked, CheckState.Unchecked)
                ' The row's texts may show the check state, so they are refreshed as well.
                RefreshTexts(Items(e.Index), o)
            End If
            MyBase.OnItemCheck(e)
        End Sub

        Protected Overrides Sub OnItemChecked(ByVal e As ItemCheckedEventArgs)
            If Not _building Then MyBase.OnItemChecked(e)
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            FillFreeSpace()
        End Sub

        ''' <summary>Gives a FillsFreeSpace column the width the other columns leave.</summary>
        Private Sub FillFreeSpace()
            Dim filler As OLVColumn = Columns.OfType(Of OLVColumn).FirstOrDefault(Function(c) c.FillsFreeSpace)
            If filler Is Nothing OrElse View <> View.Details Then Return
            Dim used As Integer = Columns.Cast(Of ColumnHeader).Where(Function(c) c IsNot filler).Sum(Function(c) c.Width)
            filler.Width = Math.Max(If(filler.MinimumWidth > 0, filler.MinimumWidth, 30), ClientSize.Width - used)
        End Sub

    End Class

    Public Class TypedObjectListView(Of T As Class)

        Private ReadOnly _olv As ObjectListView

        Public Sub New(ByVal olv As ObjectListView)
            _olv = olv
        End Sub

        Public ReadOnly Property Objects As IList(Of T)
            Get
                Return _olv.Objects.Cast(Of T)().ToList()
            End Get
        End Property

        Public ReadOnly Property SelectedObject As T
            Get
                Return CType(_olv.SelectedObject, T)
            End Get
        End Property
    End Class

End Namespace
