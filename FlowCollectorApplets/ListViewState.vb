' Saves and restores list-view layouts as XML files in the collector's local folder, one file per
' control named after its Name plus ".stat". SaveOrder fills the Columns dictionary and then calls
' ToFile; RestoreOrder calls FromFile and applies the stored entries back to the control. A plain
' ListView stores one "displayIndex:width" entry per column, keyed by the column Tag. An
' ObjectListView stores the library's own state blob plus the selected object's ID.
' PopulateListView fills a ListView from a SqlDataReader by matching column Tags to reader fields.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports QuataRo.Shared.Components.General
Imports BrightIdeasSoftware

<System.Serializable()> _
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class ListViewState
    Public SelectedItem As String = String.Empty
    ''' <summary>
    ''' For a ListView, keys are column Tags and values look like "2:150" (display index 2, width
    ''' 150); for an ObjectListView the keys are "ObjectListViewData" and "SelectedObject".
    ''' </summary>
    Public Columns As SerializableDictionary(Of String, String)
    Public SortColumnName As String
    Public SortColumnOrder As SortOrder

    Public Sub ToFile(ByVal Name As String)
        Dim filename As String = Path.Combine(CollectorCommonPath.GetCollectorLocalFolder(), Name & ".stat")
        Dim writer As StreamWriter
        Dim s As XmlSerializer = New XmlSerializer(GetType(ListViewState))
        ' StreamWriter replaces any existing file of the same name.
        writer = New StreamWriter(filename)
        s.Serialize(writer, Me)
        writer.Close()
        writer.Dispose()
    End Sub

    Public Shared Function FromFile(ByVal Name As String) As ListViewState
        Dim filename As String = Path.Combine(CollectorCommonPath.GetCollectorLocalFolder(), Name & ".stat")

        Dim s As XmlSerializer = New XmlSerializer(GetType(ListViewState))
        Dim state As ListViewState
        ' FileMode.Open throws when no file was saved yet; both RestoreOrder overloads catch this,
        ' so the control keeps its current layout.
        Using reader As New FileStream(filename, FileMode.Open)
            state = CType(s.Deserialize(reader), ListViewState)
        End Using
        Return state
    End Function


    Public Sub SaveOrder(ByVal lv As ListView)
        Columns = New SerializableDictionary(Of String, String)
        For Each aColumn As ColumnHeader In lv.Columns
            ' A repeated Tag makes Add throw before ToFile runs, so nothing is written.
            Columns.Add(aColumn.Tag, aColumn.DisplayIndex & ":" & aColumn.Width.ToString)
        Next
        ToFile(lv.Name)
    End Sub

    Public Sub SaveOrder(ByVal lv As ObjectListView)
        If lv Is Nothing Then
            Return
        End If
        Columns = New SerializableDictionary(Of String, String)
        ' SaveState returns bytes, so they are Base64-encoded to fit the string dictionary.
        Columns.Add("ObjectListViewData", Convert.ToBase64String(lv.SaveState))
        Try
            ' With no selection Item(0) throws; the empty Catch drops only this entry, and the
            ' layout is still saved.
            Columns.Add("SelectedObject", lv.SelectedObjects.Item(0).ID)
        Catch
        End Try
        ToFile(lv.Name)
    End Sub

    Public Shared Sub RestoreOrder(ByVal lv As ListView)
        Try
            Dim state As ListViewState = FromFile(lv.Name)
            For Each cd As KeyValuePair(Of String, String) In state.Columns
                Dim data As String = cd.Value
                ' "2:150" splits into {"2", "150"}: element 0 is the display index, element 1 the
                ' width.
                Dim as_list() As String = data.Split(":")
                ' If no column has this Tag, GetColumn returns Nothing and the next line throws.
                ' The outer Catch ends the loop, so columns handled earlier stay changed.
                Dim col As ColumnHeader = GetColumn(lv, cd.Key)
                col.DisplayIndex = CInt(as_list(0))
                col.Width = CInt(as_list(1))
            Next
        Catch
        End Try
    End Sub

    Public Shared Sub RestoreOrder(ByVal lv As ObjectListView)
        Try
            Dim state As ListViewState = FromFile(lv.Name)
            ' The layout is restored before the selection, so a failed selection lookup does not
            ' undo it.
            lv.RestoreState(Convert.FromBase64String(state.Columns.Item("ObjectListViewData")))

            Try
                Dim SelectedObject As String = state.Columns.Item("SelectedObject")
                For Each item As Object In lv.Objects
                    ' The ID is compared late-bound; only the first matching object is selected
                    ' and scrolled into view.
                    If item.ID = SelectedObject Then
                        lv.SelectObject(item)
                        lv.EnsureModelVisible(item)
                        Return
                    End If
                Next
            Catch ex As Exception

            End Try
        Catch
        End Try
    End Sub


    Friend Shared Sub PopulateListView(ByVal ListView As System.Windows.Forms.ListView, ByVal dr As Data.SqlClient.SqlDataReader, ByVal References As Dictionary(Of String, ColumnListDataReference))
        'Bind the datareader to the ListView
        ListView.BeginUpdate()
        Try
            ListView.Items.Clear()
            While dr.Read
                ' The item text comes from the field named by the first column's Tag, while Tag
                ' holds field 0 of the row.
                Dim item As New ListViewItem(dr.Item(ListView.Columns(0).Tag).ToString.Trim)
                item.Tag = dr.Item(0)
                'Populate Each Column
                For Each column As ColumnHeader In ListView.Columns
                    Try
                        ' Column 0 is skipped because its value is already the item text.
                        If column.Index > 0 Then
                            Dim _value As String = dr.Item(column.Tag).ToString.Trim
                            If Not References Is Nothing Then
                                Try
                                    ' A Lookup failure or a missing reference keeps the raw
                                    ' trimmed value.
                                    _value = References.Item(CStr(column.Tag)).Lookup(_value)
                                Catch

                                End Try
                            End If
                            item.SubItems.Add(_value)
                        End If
                    Catch
                        ' An empty cell keeps the later values in their columns.
                        item.SubItems.Add(String.Empty)
                    End Try
                Next
                'Add the new item to the ListView
                ListView.Items.Add(item)
            End While
        Catch ex As Exception

        Finally
            ' EndUpdate runs in Finally so redrawing resumes even when reading fails, which can
            ' leave the list partly filled.
            ListView.EndUpdate()
        End Try
    End Sub


    Private Shared Function GetColumn(ByVal lv As ListView, _
                               ByVal name As String) As ColumnHeader
        For Each column As ColumnHeader In lv.Columns
            If column.Tag = name Then
                Return column
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Replaces the ObjectListView's header-menu labels with localized resource strings.
    ''' </summary>
    Public Shared Sub LocalizeListView(Lv As ObjectListView)
        With Lv
            .MenuLabelGroupBy = ResourceText.FC_MENU_SORTBY
            .MenuLabelLockGroupingOn = ResourceText.FC_MENU_GROUP_LOCK
            .MenuLabelSortAscending = ResourceText.FC_MENU_SORT_ASC
            Lv.MenuLabelSortDescending = ResourceText.FC_MENU_SORT_DSC
            Lv.MenuLabelTurnOffGroups = ResourceText.FC_MENU_GROUP_OFF
            Lv.MenuLabelUnlockGroupingOn = ResourceText.FC_MENU_GROUP_UNLOCK
            Lv.MenuLabelUnsort = ResourceText.FC_MENU_UNSORT

        End With
    End Sub


End Class
