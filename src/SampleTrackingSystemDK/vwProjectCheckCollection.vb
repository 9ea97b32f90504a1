' Presents the project check table as a list of vwProjectCheck wrappers and loads it through a
' data adapter driven by a project number, an active flag and an optional filter. The collection's
' Filter is copied onto a freshly fetched adapter before each count or fill, so setting Filter
' first shapes every later query. Fill and FillPage write into the shared data set, and the list
' members then read, change, insert or mark rows of its Project table in place. Each read wraps
' the underlying row in a new object, and membership is decided by that row.
#Region " Imports "

Imports System
Imports System.ComponentModel
Imports System.Collections

#End Region

Namespace SampleTrackingSystemDK
Public Class vwProjectCheckCollection
    Implements IList, ICollection, IEnumerable


#Region " Member Variables "

    ''' <summary>
    ''' Set through Filter and handed to the adapter on every query; it starts as Nothing.
    ''' </summary>
    Private m_Filter As String
    ''' <summary>
    ''' The table whose rows form the list, read in their current order.
    ''' </summary>
    Private m_DataTable As vwProjectCheckDataSet.ProjectDataTable
    ''' <summary>
    ''' The data set filled by Fill and FillPage.
    ''' </summary>
    Private m_DataSet As vwProjectCheckDataSet

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Uses the given table and its parent data set, so loading goes into the caller's data; a
    ''' table with no data set leaves m_DataSet as Nothing.
    ''' </summary>
    Public Sub New(ByVal dataTable As vwProjectCheckDataSet.ProjectDataTable)
        m_DataTable = dataTable
        m_DataSet = CType(m_DataTable.DataSet, vwProjectCheckDataSet)
    End Sub

    ''' <summary>
    ''' Starts with a new, empty data set and its Project table.
    ''' </summary>
    Public Sub New()
        m_DataSet = New vwProjectCheckDataSet
        m_DataTable = m_DataSet.Project
    End Sub

#End Region

    ''' <summary>
    ''' Only stored here; it takes effect on the next GetRecordCount, Fill or FillPage, which copy
    ''' it onto the adapter.
    ''' </summary>
    Public Property Filter() As String
        Get
            Return m_Filter
        End Get
        Set(ByVal Value As String)
            m_Filter = value
        End Set
    End Property

#Region " Public Methods "

    Public ReadOnly Property vwProjectCheckDataSet() As vwProjectCheckDataSet
        Get
            Return m_DataSet
        End Get
    End Property

    Public ReadOnly Property ProjectDataTable() As vwProjectCheckDataSet.ProjectDataTable
        Get
            Return m_DataTable
        End Get
    End Property


#End Region


#Region " Paging Methods "

    ''' <summary>
    ''' Gets the count of project records matching the user selections
    ''' </summary>
    ''' <param name="strProjectNo">The user-entered view method selection for strProjectNo</param>
    ''' <param name="blnIsActive">The user-entered view method selection for blnIsActive</param>
    ''' <returns>The integer record count of the records queried</returns>
    Public Function GetRecordCount(ByVal strProjectNo As String, ByVal blnIsActive As Boolean) As Int32
        ' A new adapter is fetched on every call, so the filter has to be set on it each time
        ' before it runs.
        Dim adapter As IvwProjectCheckDataAdapter = _
          DataAdapterFactoryProxy.Instance.GetvwProjectCheckDataAdapter
        adapter.Filter = m_Filter
        Return adapter.GetRecordCount(strProjectNo, blnIsActive)
    End Function

    ''' <summary>
    ''' Fills the data set with one page of the project records matching the user selections
    ''' </summary>
    ''' <param name="strProjectNo">The user-entered view method selection for strProjectNo</param>
    ''' <param name="blnIsActive">The user-entered view method selection for blnIsActive</param>
    ''' <param name="startRow">The current grid page index parameter</param>
    ''' <param name="maxRows">The current page size parameter</param>
    ''' <returns>The row count of records returned</returns>
    Public Function FillPage(ByVal strProjectNo As String, ByVal blnIsActive As Boolean, ByVal startRow As Int32, ByVal maxRows As Int32) As Int32
        ' Rows are added to the shared data set, and the adapter's row count is returned.
        Dim adapter As IvwProjectCheckDataAdapter = _
          DataAdapterFactoryProxy.Instance.GetvwProjectCheckDataAdapter
        adapter.Filter = m_Filter
        Return adapter.FillPage(m_DataSet, strProjectNo, blnIsActive, startRow, maxRows)
    End Function

    ''' <summary>
    ''' Fills the data set with the project records matching the user selections
    ''' </summary>
    ''' <param name="strProjectNo">The user-entered view method selection for strProjectNo</param>
    ''' <param name="blnIsActive">The user-entered view method selection for blnIsActive</param>
    ''' <returns>The row count of records returned</returns>
    Public Function Fill(ByVal strProjectNo As String, ByVal blnIsActive As Boolean) As Int32
        ' Like FillPage, but with no row window, so every matching record is loaded.
        Dim adapter As IvwProjectCheckDataAdapter = _
          DataAdapterFactoryProxy.Instance.GetvwProjectCheckDataAdapter
        adapter.Filter = m_Filter
        Return adapter.Fill(m_DataSet, strProjectNo, blnIsActive)
    End Function

#End Region

#Region " Implement IList "

    Private Property IList_Item(ByVal index As Int32) As Object _
        Implements IList.Item
        Get
            Return Item(index)
        End Get
        Set(ByVal Value As Object)
            Item(index) = CType(Value, vwProjectCheck)
        End Set
    End Property

    Public Sub IList_Insert(ByVal index As Int32, _
      ByVal value As Object) Implements IList.Insert
        Insert(index, CType(value, vwProjectCheck))
    End Sub

    Public Sub IList_Remove(ByVal value As Object) Implements IList.Remove
        Remove(CType(value, vwProjectCheck))
    End Sub

    Public Function IList_Contains(ByVal value As Object) As Boolean _
        Implements IList.Contains
        Return Contains(CType(value, vwProjectCheck))
    End Function

    Public Function IList_IndexOf(ByVal value As Object) As Int32 _
        Implements IList.IndexOf
        Return IndexOf(CType(value, vwProjectCheck))
    End Function

    Public Function IList_Add(ByVal value As Object) As Int32 _
        Implements IList.Add
        Return Add(CType(value, vwProjectCheck))
    End Function

    Public ReadOnly Property IsReadOnly() As Boolean _
        Implements IList.IsReadOnly
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The getter wraps the row at index in a new object on each read; the setter copies the given
    ''' object's field values into the existing row and leaves the given row outside the table.
    ''' </summary>
    Default Public Property Item(ByVal index As Int32) As vwProjectCheck
        Get
            Return New vwProjectCheck(m_DataTable.Item(index))
        End Get
        Set(ByVal Value As vwProjectCheck)
            m_DataTable.Item(index).ItemArray = Value.ProjectRow.ItemArray
        End Set
    End Property

    ''' <summary>
    ''' Delete marks a loaded row for removal, but it stays in the table and in Count until the
    ''' changes are accepted.
    ''' </summary>
    Public Sub RemoveAt(ByVal index As Int32) Implements IList.RemoveAt
        m_DataTable(index).Delete()
    End Sub

    ''' <summary>
    ''' The row has to come from this table and not already be in it; later rows shift up by one.
    ''' </summary>
    Public Sub Insert(ByVal index As Int32, ByVal value As vwProjectCheck)
        m_DataTable.Rows.InsertAt(value.ProjectRow, index)
    End Sub

    Public Sub Remove(ByVal value As vwProjectCheck)
        ' Acts on the wrapped row directly, so the value does not need to be looked up by index
        ' first.
        value.ProjectRow.Delete()
    End Sub

    Public Function Contains(ByVal value As vwProjectCheck) As Boolean
        ' True exactly when IndexOf finds the same row, whichever wrapper holds it.
        Return (Not (IndexOf(value) = -1))
    End Function

    Public Sub Clear() Implements IList.Clear
        Dim row As DataRow
        ' Select copies the rows first, since Delete drops an added row from the table at once.
        For Each row In Me.m_DataTable.Select()
            row.Delete()
        Next
    End Sub

    Public Function IndexOf(ByVal value As vwProjectCheck) As Int32
        ' Compares rows, not wrappers: for rows P, Q and a wrapper of Q it returns 1, and for a
        ' row that is not in this table it returns -1.
        For i As Int32 = 0 To m_DataTable.Count - 1
            If m_DataTable.Item(i).Equals(value.ProjectRow) Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Function Add(ByVal value As vwProjectCheck) As Int32
        ' AddProjectRow appends at the end, so with 4 rows already present the returned index is
        ' 4.
        m_DataTable.AddProjectRow(value.ProjectRow)
        Return Me.Count - 1
    End Function

    Public ReadOnly Property IsFixedSize() As Boolean _
        Implements IList.IsFixedSize
        Get
            Return False
        End Get
    End Property

#End Region

#Region " Implement ICollection "

    Public ReadOnly Property IsSynchronized() As Boolean _
        Implements ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Count() As Int32 _
        Implements ICollection.Count
        Get
            Return Me.m_DataTable.Count
        End Get
    End Property

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Int32) _
        Implements ICollection.CopyTo
        ' Fills Count slots starting at index: with 2 rows and index 5, slots 5 and 6 get new
        ' wrappers.
        For i As Integer = 0 To Me.Count - 1
            array.SetValue(Me.Item(i), index + i)
        Next
    End Sub

    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            ' The collection itself serves as the lock object.
            Return Me
        End Get
    End Property

#End Region

#Region " Implement IEnumerable "

    Public Function GetEnumerator() As IEnumerator _
        Implements IEnumerable.GetEnumerator
        ' Every call starts a separate enumerator at position -1 over the live table.
        Return New CollectionEnumerator(m_DataTable)
    End Function

    Private Class CollectionEnumerator
        Implements IEnumerator

        Private position As Int32 = -1
        Private t As vwProjectCheckDataSet.ProjectDataTable

        Public Sub New(ByVal t As vwProjectCheckDataSet.ProjectDataTable)
            Me.t = t
        End Sub

        Public Function MoveNext() As Boolean _
            Implements IEnumerator.MoveNext
            ' Count is read afresh on each call, so rows added while enumerating are reached as
            ' well; with 2 rows MoveNext returns True twice and then False.
            If position < t.Rows.Count - 1 Then
                position = position + 1
                Return True
            End If
            Return False
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            position = -1
        End Sub

        Public ReadOnly Property Current() As Object _
            Implements IEnumerator.Current
            Get
                ' Each read of Current wraps the row at the current position in a new object.
                Return New vwProjectCheck(CType(t.Rows(position),  _
                    vwProjectCheckDataSet.ProjectRow))
            End Get
        End Property

    End Class

#End Region

End Class
End Namespace
