' Presents the rows of a typed user table as a list of User wrappers, so callers can index, add,
' remove and enumerate users while the data stays in the DataTable. Each read builds a fresh User
' around the underlying row, and membership is decided by that row rather than by the wrapper
' object. The table and its data set are shared state: Fill and FillPage load rows into the data
' set, list edits change or mark rows in place, and Update hands the same data set to an adapter
' to write the changes back. An adapter is fetched from DataAdapterFactoryProxy.Instance on every
' call, so the collection holds no adapter between calls.
#Region " Imports "

Imports System
Imports System.Collections

#End Region

Namespace SampleTrackingSystemDK
Public Class UserCollection
    Implements IList, ICollection, IEnumerable

#Region " Member Variables "

    ''' <summary>
    ''' The table the list indexes; every index, count and enumeration reads its rows in their
    ''' current order.
    ''' </summary>
    Private m_DataTable As UserDataSet.UserDataTable
    ''' <summary>
    ''' The owning data set, which is what Fill, FillPage and Update pass to the adapter.
    ''' </summary>
    Private m_DataSet As UserDataSet

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Takes the table's parent data set, so loading and saving act on the caller's own data; a
    ''' table that belongs to no data set leaves m_DataSet as Nothing.
    ''' </summary>
    Public Sub New(ByVal dataTable As UserDataSet.UserDataTable)
        m_DataTable = dataTable
        m_DataSet = CType(m_DataTable.DataSet, UserDataSet)
    End Sub

    ''' <summary>
    ''' Starts from a new, empty data set and uses its user table.
    ''' </summary>
    Public Sub New()
        m_DataSet = New UserDataSet
        m_DataTable = m_DataSet.User
    End Sub

#End Region

#Region " Factory Methods "

    ''' <summary>
    ''' The new row has this table's columns but is detached, so it is not in the list until it is
    ''' passed to Add or Insert.
    ''' </summary>
    Public Function NewUser() As User
        Return New User(m_DataTable.NewUserRow())
    End Function

    ''' <summary>
    ''' Searches by key only among rows already loaded into the table, not the database, so it
    ''' returns Nothing until Fill or FillPage has brought the matching row in.
    ''' </summary>
    Public Function FindByUserID(ByVal _UserID As Int32) As User
        Dim row As UserDataSet.UserRow = _
            m_DataTable.FindByUserID(_UserID)

        If row Is Nothing Then
            Return Nothing
        Else
            Return New User(row)
        End If
    End Function

#End Region

#Region " Public Methods "

    Public ReadOnly Property UserDataSet() As UserDataSet
        Get
            Return m_DataSet
        End Get
    End Property

    Public ReadOnly Property UserDataTable() As UserDataSet.UserDataTable
        Get
            Return m_DataTable
        End Get
    End Property

    ''' <summary>
    ''' Sends the data set's pending added, changed and deleted rows to the adapter and returns the
    ''' adapter's result.
    ''' </summary>
    Public Function Update() As Integer
        Dim adapter As IUserDataAdapter = _
          DataAdapterFactoryProxy.Instance.GetUserDataAdapter
        Return adapter.Update(m_DataSet)
    End Function

#End Region

#Region " Paging Methods "

    Public Function GetRecordCount() As Integer
        Dim adapter As IUserDataAdapter = _
          DataAdapterFactoryProxy.Instance.GetUserDataAdapter
        Return adapter.GetRecordCount()
    End Function

    ''' <summary>
    ''' Loads at most maxRows records beginning at startRow into the shared data set and returns the
    ''' adapter's count of rows read.
    ''' </summary>
    Public Function FillPage(ByVal startRow As Integer, _
      ByVal maxRows As Integer) As Integer
        Dim adapter As IUserDataAdapter = _
          DataAdapterFactoryProxy.Instance.GetUserDataAdapter
        Return adapter.FillPage(m_DataSet, startRow, maxRows)
    End Function

    Public Function Fill() As Integer
        Dim adapter As IUserDataAdapter = _
          DataAdapterFactoryProxy.Instance.GetUserDataAdapter
        Return adapter.Fill(m_DataSet)
    End Function

#End Region

#Region " Implement IList "

    Private Property IList_Item(ByVal index As Integer) As Object _
        Implements IList.Item
        Get
            Return Item(index)
        End Get
        Set(ByVal Value As Object)
            Item(index) = CType(Value, User)
        End Set
    End Property

    Public Sub IList_Insert(ByVal index As Integer, ByVal value As Object) _
        Implements IList.Insert
        Insert(index, CType(value, User))
    End Sub

    Public Sub IList_Remove(ByVal value As Object) Implements IList.Remove
        Remove(CType(value, User))
    End Sub

    Public Function IList_Contains(ByVal value As Object) As Boolean _
        Implements IList.Contains
        Return Contains(CType(value, User))
    End Function

    Public Function IList_IndexOf(ByVal value As Object) As Integer _
        Implements IList.IndexOf
        Return IndexOf(CType(value, User))
    End Function

    Public Function IList_Add(ByVal value As Object) As Integer _
        Implements IList.Add
        Return Add(CType(value, User))
    End Function

    Public ReadOnly Property IsReadOnly() As Boolean _
        Implements IList.IsReadOnly
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The getter builds a new User around the row at index, so two reads give two objects over one
    ''' row; the setter copies the field values of the given user's row into the existing row and
    ''' does not add that row.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As User
        Get
            Return New User(m_DataTable.Item(index))
        End Get
        Set(ByVal Value As User)
            m_DataTable.Item(index).ItemArray = Value.UserRow.ItemArray
        End Set
    End Property

    Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
        ' Delete marks a loaded row for removal by the next Update; until then it stays in the
        ' table and is still counted.
        m_DataTable(index).Delete()
    End Sub

    Public Sub Insert(ByVal index As Integer, ByVal value As User)
        ' The row must have been made by this table (for example through NewUser) and not yet
        ' added; InsertAt puts it at index and shifts later rows up by one.
        m_DataTable.Rows.InsertAt(value.UserRow, index)
    End Sub

    Public Sub Remove(ByVal value As User)
        value.UserRow.Delete()
    End Sub

    Public Function Contains(ByVal value As User) As Boolean
        ' Goes through IndexOf, so any User that wraps the same row counts as present.
        Return (Not (IndexOf(value) = -1))
    End Function

    Public Sub Clear() Implements IList.Clear
        Dim row As DataRow
        ' Select copies the rows first, since Delete drops an added row from the table at once.
        For Each row In Me.m_DataTable.Select()
            row.Delete()
        Next
    End Sub

    Public Function IndexOf(ByVal value As User) As Integer
        ' A linear scan comparing rows: for rows A, B, C and a user wrapping C it returns 2, and
        ' for a row outside this table it returns -1.
        For i As Integer = 0 To m_DataTable.Count - 1
            If m_DataTable.Item(i).Equals(value.UserRow) Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Function Add(ByVal value As User) As Integer
        ' AddUserRow appends at the end, so Count - 1 is the new row's index: adding to a list of
        ' 3 returns 3.
        m_DataTable.AddUserRow(value.UserRow)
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

    Public ReadOnly Property Count() As Integer _
        Implements ICollection.Count
        Get
            Return Me.m_DataTable.Count
        End Get
    End Property

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) _
        Implements ICollection.CopyTo
        ' Each slot gets a new wrapper, written from array position index onward: with 3 rows and
        ' index 2, slots 2, 3 and 4 are filled.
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
        ' Each call returns a new enumerator over the live table, starting before the first row.
        Return New CollectionEnumerator(m_DataTable)
    End Function

    Private Class CollectionEnumerator
        Implements IEnumerator

        Private position As Integer = -1
        Private t As UserDataSet.UserDataTable

        Public Sub New(ByVal t As UserDataSet.UserDataTable)
            Me.t = t
        End Sub

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' The row count is read again on each step, so rows added during a loop are visited
            ' too; with 3 rows the position runs 0, 1, 2 and the fourth call returns False.
            If position < t.Rows.Count - 1 Then
                position = position + 1
                Return True
            End If
            Return False
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            position = -1
        End Sub

        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                ' Builds a new User around the current row each time Current is read.
                Return New User(CType(t.Rows(position), UserDataSet.UserRow))
            End Get
        End Property

    End Class

#End Region

End Class
End Namespace
