#Region " Imports "

Imports System
Imports System.ComponentModel
Imports System.Collections

#End Region

Namespace SampleTrackingSystemDK
''' <summary>
''' Presents rows of the sample view as vwSample wrappers and fills them by the user's search
''' choices, including a date range. Filter is kept here and handed to the adapter before each fill.
''' </summary>
Public Class vwSampleCollection
    Implements IList, ICollection, IEnumerable

#Region " Member Variables "

    Private m_Filter As String
    Private m_DataTable As vwSampleDataSet.SampleDataTable
    Private m_DataSet As vwSampleDataSet

#End Region

#Region " Constructors "

    ''' <summary>
    ''' A table outside any data set leaves m_DataSet Nothing, and the fills then pass Nothing to
    ''' the adapter.
    ''' </summary>
    Public Sub New(ByVal dataTable As vwSampleDataSet.SampleDataTable)
        m_DataTable = dataTable
        m_DataSet = CType(m_DataTable.DataSet, vwSampleDataSet)
    End Sub

    Public Sub New()
        m_DataSet = New vwSampleDataSet
        m_DataTable = m_DataSet.Sample
    End Sub

#End Region

    ''' <summary>
    ''' The value is only stored here. It takes effect on the next Fill or FillPage.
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

    Public ReadOnly Property vwSampleDataSet() As vwSampleDataSet
        Get
            Return m_DataSet
        End Get
    End Property

    Public ReadOnly Property SampleDataTable() As vwSampleDataSet.SampleDataTable
        Get
            Return m_DataTable
        End Get
    End Property


#End Region

    ''' <summary>
    ''' Gets the count of sample records matching the user selections
    ''' </summary>
    ''' <param name="strSampleNo">The user-entered view method selection for strSampleNo</param>
    ''' <param name="strSampleName">The user-entered view method selection for strSampleName</param>
    ''' <param name="strProjectName">The user-entered view method selection for strProjectName</param>
    ''' <param name="strSampleLocation">The user-entered view method selection for strSampleLocation</param>
    ''' <param name="dtStartDate">The user-entered view method selection for dtStartDate</param>
    ''' <param name="dtEndDate">The user-entered view method selection for dtEndDate</param>
    ''' <returns>The integer record count of the records queried</returns>
    Public Function GetRecordCount(ByVal strSampleNo As String, ByVal strSampleName As String, ByVal strProjectName As String, ByVal strSampleLocation As String, ByVal dtStartDate As Date, ByVal dtEndDate As Date) As Int32
        ' The adapter is fetched from the factory on every call and is not kept.
        Dim adapter As IvwSampleDataAdapter = _
          DataAdapterFactoryProxy.Instance.GetvwSampleDataAdapter
        ' Takes the same six search values as FillPage. A paging screen passes identical values to
        ' both so the count and the pages describe one result.
        adapter.Filter = m_Filter
        Return adapter.GetRecordCount(strSampleNo, strSampleName, strProjectName, strSampleLocation, dtStartDate, dtEndDate)
    End Function

    ''' <summary>
    ''' Fills the data set with one page of the sample records matching the user selections
    ''' </summary>
    ''' <param name="strSampleNo">The user-entered view method selection for strSampleNo</param>
    ''' <param name="strSampleName">The user-entered view method selection for strSampleName</param>
    ''' <param name="strProjectName">The user-entered view method selection for strProjectName</param>
    ''' <param name="strSampleLocation">The user-entered view method selection for strSampleLocation</param>
    ''' <param name="dtStartDate">The user-entered view method selection for dtStartDate</param>
    ''' <param name="dtEndDate">The user-entered view method selection for dtEndDate</param>
    ''' <param name="startRow">The current grid page index parameter</param>
    ''' <param name="maxRows">The current page size parameter</param>
    ''' <returns>The row count of records returned</returns>
    Public Function FillPage(ByVal strSampleNo As String, ByVal strSampleName As String, ByVal strProjectName As String, ByVal strSampleLocation As String, ByVal dtStartDate As Date, ByVal dtEndDate As Date, ByVal startRow As Int32, ByVal maxRows As Int32) As Int32
        Dim adapter As IvwSampleDataAdapter = _
          DataAdapterFactoryProxy.Instance.GetvwSampleDataAdapter
        ' Assigned on every call, so a Filter that was never set is passed as Nothing.
        adapter.Filter = m_Filter
        Return adapter.FillPage(m_DataSet, strSampleNo, strSampleName, strProjectName, strSampleLocation, dtStartDate, dtEndDate, startRow, maxRows)
    End Function

    ''' <summary>
    ''' Fills the data set with the sample records matching the user selections, without paging
    ''' </summary>
    ''' <param name="strSampleNo">The user-entered view method selection for strSampleNo</param>
    ''' <param name="strSampleName">The user-entered view method selection for strSampleName</param>
    ''' <param name="strProjectName">The user-entered view method selection for strProjectName</param>
    ''' <param name="strSampleLocation">The user-entered view method selection for strSampleLocation</param>
    ''' <param name="dtStartDate">The user-entered view method selection for dtStartDate</param>
    ''' <param name="dtEndDate">The user-entered view method selection for dtEndDate</param>
    ''' <returns>The row count of records returned</returns>
    Public Function Fill(ByVal strSampleNo As String, ByVal strSampleName As String, ByVal strProjectName As String, ByVal strSampleLocation As String, ByVal dtStartDate As Date, ByVal dtEndDate As Date) As Int32
        Dim adapter As IvwSampleDataAdapter = _
          DataAdapterFactoryProxy.Instance.GetvwSampleDataAdapter
        ' Set before the fill so the adapter applies it together with the search values.
        adapter.Filter = m_Filter
        Return adapter.Fill(m_DataSet, strSampleNo, strSampleName, strProjectName, strSampleLocation, dtStartDate, dtEndDate)
    End Function

#Region " Implement IList "

    Private Property IList_Item(ByVal index As Int32) As Object _
        Implements IList.Item
        Get
            Return Item(index)
        End Get
        Set(ByVal Value As Object)
            Item(index) = CType(Value, vwSample)
        End Set
    End Property

    Public Sub IList_Insert(ByVal index As Int32, _
      ByVal value As Object) Implements IList.Insert
        Insert(index, CType(value, vwSample))
    End Sub

    Public Sub IList_Remove(ByVal value As Object) Implements IList.Remove
        Remove(CType(value, vwSample))
    End Sub

    Public Function IList_Contains(ByVal value As Object) As Boolean _
        Implements IList.Contains
        Return Contains(CType(value, vwSample))
    End Function

    Public Function IList_IndexOf(ByVal value As Object) As Int32 _
        Implements IList.IndexOf
        Return IndexOf(CType(value, vwSample))
    End Function

    Public Function IList_Add(ByVal value As Object) As Int32 _
        Implements IList.Add
        Return Add(CType(value, vwSample))
    End Function

    Public ReadOnly Property IsReadOnly() As Boolean _
        Implements IList.IsReadOnly
        Get
            Return False
        End Get
    End Property

    Default Public Property Item(ByVal index As Int32) As vwSample
        Get
            ' Each read builds a new wrapper over the live row, so wrappers from two reads are
            ' different objects.
            Return New vwSample(m_DataTable.Item(index))
        End Get
        Set(ByVal Value As vwSample)
            ' Copies the field values into the existing row. The passed wrapper's own row is not
            ' added.
            m_DataTable.Item(index).ItemArray = Value.SampleRow.ItemArray
        End Set
    End Property

    Public Sub RemoveAt(ByVal index As Int32) Implements IList.RemoveAt
        ' A row that is not yet accepted is removed at once. A loaded row is only marked deleted
        ' and still counts in Count.
        m_DataTable(index).Delete()
    End Sub

    Public Sub Insert(ByVal index As Int32, ByVal value As vwSample)
        m_DataTable.Rows.InsertAt(value.SampleRow, index)
    End Sub

    Public Sub Remove(ByVal value As vwSample)
        value.SampleRow.Delete()
    End Sub

    Public Function Contains(ByVal value As vwSample) As Boolean
        Return (Not (IndexOf(value) = -1))
    End Function

    Public Sub Clear() Implements IList.Clear
        Dim row As DataRow
        ' Select copies the rows first, since Delete drops an added row from the table at once.
        For Each row In Me.m_DataTable.Select()
            row.Delete()
        Next
    End Sub

    ''' <summary>
    ''' Compares underlying rows, so any wrapper over the same row matches.
    ''' </summary>
    Public Function IndexOf(ByVal value As vwSample) As Int32
        For i As Int32 = 0 To m_DataTable.Count - 1
            If m_DataTable.Item(i).Equals(value.SampleRow) Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Function Add(ByVal value As vwSample) As Int32
        ' The row must not already belong to a table, or adding it throws.
        m_DataTable.AddSampleRow(value.SampleRow)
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
        For i As Integer = 0 To Me.Count - 1
            array.SetValue(Me.Item(i), index + i)
        Next
    End Sub

    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return Me
        End Get
    End Property

#End Region

#Region " Implement IEnumerable "

    Public Function GetEnumerator() As IEnumerator _
        Implements IEnumerable.GetEnumerator
        Return New CollectionEnumerator(m_DataTable)
    End Function

    Private Class CollectionEnumerator
        Implements IEnumerator

        ''' <summary>
        ''' Starts before the first row, so Current fails until MoveNext has returned True.
        ''' </summary>
        Private position As Int32 = -1
        Private t As vwSampleDataSet.SampleDataTable

        Public Sub New(ByVal t As vwSampleDataSet.SampleDataTable)
            Me.t = t
        End Sub

        Public Function MoveNext() As Boolean _
            Implements IEnumerator.MoveNext
            ' The row count is read on each step, so rows added mid-loop are visited too.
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
                ' Rows marked deleted are still returned, and reading their fields throws.
                Return New vwSample(CType(t.Rows(position),  _
                    vwSampleDataSet.SampleRow))
            End Get
        End Property

    End Class

#End Region

End Class
End Namespace
