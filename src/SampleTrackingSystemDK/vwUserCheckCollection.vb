' Presents one typed User table of vwUserCheckDataSet as a non-generic IList of vwUserCheck
' objects, and the table is the only store. Fill, FillPage and GetRecordCount each obtain an
' adapter from DataAdapterFactoryProxy, set its Filter from this list, and pass a user number and
' an active flag. The fills load into m_DataSet, which holds m_DataTable. All list members read or
' change that table, and each read wraps its live row in a new vwUserCheck.
Option Strict On
Option Explicit On 

Imports System
Imports System.Data
Imports System.Collections
Imports System.ComponentModel
Imports SampleTrackingSystemDK.SampleTrackingSystemDKBusinessFramework
Imports SampleTrackingSystemDK

Namespace SampleTrackingSystemDK


	Public Class vwUserCheckCollection
		Implements IList,ICollection,IEnumerable

        ''' <summary>
        ''' Only stored here, and the adapter gets it right before each query. Setting it later
        ''' changes the next load, not the rows already present.
        ''' </summary>
        Private m_Filter As String

        ''' <summary>
        ''' Both constructors leave this a table of m_DataSet, so the data set given to the adapter
        ''' is the one holding these rows.
        ''' </summary>
        Private m_DataTable As vwUserCheckDataSet.UserDataTable
        Private m_DataSet As vwUserCheckDataSet


        Public Sub New(ByVal dataTable As vwUserCheckDataSet.UserDataTable)
            MyBase.New()
            Me.m_DataTable = dataTable
            Me.m_DataSet = CType(Me.m_DataTable.DataSet, vwUserCheckDataSet)
        End Sub

        ''' <summary>
        ''' Starts empty with its own new data set, and Count is 0 until a fill.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.m_DataSet = New vwUserCheckDataSet()
            Me.m_DataTable = Me.m_DataSet.User
        End Sub

        Public Property Filter() As String
            Get
                Return Me.m_Filter
            End Get
            Set(ByVal Value As String)
                Me.m_Filter = Value
            End Set
        End Property


        Public ReadOnly Property vwUserCheckDataSet() As vwUserCheckDataSet
            Get
                Return Me.m_DataSet
            End Get
        End Property

        Public ReadOnly Property UserDataTable() As vwUserCheckDataSet.UserDataTable
            Get
                Return Me.m_DataTable
            End Get
        End Property


        ''' <summary>
        ''' Like Fill and FillPage, this hands Filter to the adapter, so the count fits the pages.
        ''' </summary>
        Public Function GetRecordCount(ByVal strUserNo As String, ByVal blnUserIsActive As Boolean) As Integer
            Dim vwUserCheckDA As IvwUserCheckDataAdapter = DataAdapterFactoryProxy.Instance.GetvwUserCheckDataAdapter
            vwUserCheckDA.Filter = Me.m_Filter
            Return vwUserCheckDA.GetRecordCount(strUserNo, blnUserIsActive)
        End Function


        ''' <summary>
        ''' The two key values and the paging window go through unchecked, and the return value is
        ''' whatever the adapter returns.
        ''' </summary>
        Public Function FillPage(ByVal strUserNo As String, ByVal blnUserIsActive As Boolean, ByVal startRow As Integer, ByVal maxRows As Integer) As Integer
            Dim vwUserCheckDA As IvwUserCheckDataAdapter = DataAdapterFactoryProxy.Instance.GetvwUserCheckDataAdapter
            vwUserCheckDA.Filter = Me.m_Filter
            Return vwUserCheckDA.FillPage(Me.m_DataSet, strUserNo, blnUserIsActive, startRow, maxRows)
        End Function

        ''' <summary>
        ''' Same route as FillPage without a window, loading into the whole data set.
        ''' </summary>
        Public Function Fill(ByVal strUserNo As String, ByVal blnUserIsActive As Boolean) As Integer
            Dim vwUserCheckDA As IvwUserCheckDataAdapter = DataAdapterFactoryProxy.Instance.GetvwUserCheckDataAdapter
            vwUserCheckDA.Filter = Me.m_Filter
            Return vwUserCheckDA.Fill(Me.m_DataSet, strUserNo, blnUserIsActive)
        End Function

        Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item

            Get
                Return Me.Item(index)
            End Get

            Set(ByVal Value As Object)
                ' CType throws InvalidCastException for an object that is not a vwUserCheck,
                ' before any row is changed.
                Me.Item(index) = CType(Value, vwUserCheck)
            End Set

        End Property

        Public Sub IList_Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            Me.Insert(index, CType(value, vwUserCheck))
        End Sub

        Public Sub IList_Remove(ByVal value As Object) Implements IList.Remove
            Me.Remove(CType(value, vwUserCheck))
        End Sub

        Public Function IList_Contains(ByVal value As Object) As Boolean Implements IList.Contains
            Return Me.Contains(CType(value, vwUserCheck))
        End Function

        Public Function IList_IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
            Return Me.IndexOf(CType(value, vwUserCheck))
        End Function

        Public Function IList_Add(ByVal value As Object) As Integer Implements IList.Add
            Return Me.Add(CType(value, vwUserCheck))
        End Function

        Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
            Get
                Return False
            End Get
        End Property


        ''' <summary>
        ''' Get returns a new vwUserCheck over the row at index each time. Set copies Value's field
        ''' values by ItemArray into that row, which stays in place, and Value's own row is not
        ''' added.
        ''' </summary>
        Default Public Property Item(ByVal index As Integer) As vwUserCheck

            Get
                Return New vwUserCheck(Me.m_DataTable(index))
            End Get

            Set(ByVal Value As vwUserCheck)
                Me.m_DataTable(index).ItemArray = Value.UserRow.ItemArray
            End Set

        End Property

        Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
            ' With four loaded rows, RemoveAt(1) leaves Count at 4 and index 3 still on the fourth
            ' row. A row added since the last accept would leave at once and shift the later ones.
            Me.m_DataTable(index).Delete()
        End Sub
        ''' <summary>
        ''' The row goes in at index, and the rows from there on move down one place.
        ''' </summary>
        Public Sub Insert(ByVal index As Integer, ByVal value As vwUserCheck)
            ' Past the end, InsertAt appends, and it rejects a row that belongs to another table.
            Me.m_DataTable.Rows.InsertAt(value.UserRow, index)
        End Sub

        Public Sub Remove(ByVal value As vwUserCheck)
            value.UserRow.Delete()
        End Sub

        Public Function Contains(ByVal value As vwUserCheck) As Boolean
            ' A linear IndexOf scan, so only the same row object counts as contained.
            Return Not (Me.IndexOf(value) = -1)
        End Function

        Public Sub Clear() Implements IList.Clear
            Dim row As DataRow
            ' Loaded rows are only marked Deleted and remain counted until changes are accepted.
            ' Select copies the rows first, since Delete drops an added row from the table at once.
            For Each row In Me.m_DataTable.Select()
                row.Delete()
            Next
        End Sub

        Public Function IndexOf(ByVal value As vwUserCheck) As Integer
            Dim index As Integer
            For index = 0 To Me.m_DataTable.Count - 1
                ' DataRow.Equals compares identity, so a row with equal values but another object
                ' gives -1. Rows marked Deleted are still scanned.
                If Me.m_DataTable(index).Equals(value.UserRow) Then
                    Return index
                End If
            Next
            Return -1
        End Function


        Public Function Add(ByVal value As vwUserCheck) As Integer

			Me.m_DataTable.AddUserRow(value.UserRow)
			' The index of the added row is taken as Count - 1: with 2 rows before, 2 is returned.
			Return Me.Count - 1
		End Function


		Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
			Get
				Return False
			End Get
		End Property

		Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
			Get
				Return False
			End Get
		End Property


		Public ReadOnly Property Count() As Integer Implements ICollection.Count
			Get
				Return Me.m_DataTable.Count
			End Get
		End Property

		Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICollection.CopyTo
			' Writes new wrappers from slot index onward with no range check. Count 4 from index 0
			' needs length 4, or SetValue throws.
			For i As Integer = 0 To Me.Count - 1
				array.SetValue(Me.Item(i), index + i)
			Next
		End Sub

		Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
			Get
				Return Me
			End Get
		End Property

		Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
			' The enumerator holds the table itself, so rows marked Deleted are yielded and
			' additions during the loop are reached.
			Return New CollectionEnumerator(Me.m_DataTable)
		End Function

		Private Class CollectionEnumerator
			Implements IEnumerator

			''' <summary>
			''' -1 means before the first row, so Current must wait until MoveNext returns True.
			''' </summary>
			Private position As Integer = -1

			Private t As vwUserCheckDataSet.UserDataTable

			Public Sub New(ByVal t As vwUserCheckDataSet.UserDataTable)
				MyBase.New()
				Me.t = t
			End Sub

			Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
				' At the end, position stays on the last row, so every later call returns False
				' until Reset.
				If (Me.position < (Me.t.Rows.Count - 1)) Then
					Me.position = (Me.position + 1)
					Return True
				End If
				Return False
			End Function

			Public Sub Reset() Implements IEnumerator.Reset
				Me.position = -1
			End Sub

			Public ReadOnly Property Current() As Object Implements IEnumerator.Current
				Get
					Return New vwUserCheck(CType(Me.t.Rows(position), vwUserCheckDataSet.UserRow))
				End Get
			End Property

		End Class

	End Class
    
End Namespace
