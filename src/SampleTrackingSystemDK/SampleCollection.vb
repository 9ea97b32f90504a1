Imports Microsoft.VisualBasic
Imports System

Namespace SampleTrackingSystemDK
	''' <summary>
	''' List view over a SampleDataTable. Each read builds a new Sample wrapper, so two reads of one
	''' index give different objects sharing one row.
	''' </summary>
	Public Class SampleCollection
		Implements IList, ICollection, IEnumerable
				
		' Private reference to the containing DataTable
		Private m_DataTable As SampleDataSet.SampleDataTable
		
		' containing SampleDataSet
		Private m_DataSet As SampleDataSet
		
		' Initializes the object overload 1
		Public Sub New(dataTable As SampleDataSet.SampleDataTable)
			MyBase.New
			m_DataTable = dataTable
			' The collection shares the table's DataSet, so Update saves changes made through any
			' wrapper over it.
			m_DataSet = CType(dataTable.DataSet, SampleDataSet)
		End Sub
		
		' Initializes the object overload 2
		Public Sub New()
			MyBase.New
			m_DataSet = New SampleDataSet()
			m_DataTable = m_DataSet.Sample
		End Sub
		
		' create a new Sample
		Public Function NewSample() As Sample
			' The row uses this table's schema but stays detached until Add.
			Return new Sample(m_DataTable.NewSampleRow())
		End Function

		Public Function FindBySampleID(_SampleID As Long) As Sample
			Dim dataRow As SampleDataSet.SampleRow
			' Searches only rows already loaded, by primary key; gives Nothing without querying
			' the database.
			dataRow = m_DataTable.FindBySampleID(_SampleID)
			If (dataRow Is Nothing) Then
				Return Nothing
			Else 
				Return new Sample(dataRow)
			End If
		End Function
			
		' read-only access to the underlying DataSet
		Public ReadOnly Property SampleDataSet() As SampleDataSet
		
			Get
				Return m_DataSet
			End Get
		End Property
		
		' read-only access to the underlying DataTable
		Public ReadOnly Property SampleDataTable() As SampleDataSet.SampleDataTable
		
			Get
				Return m_DataTable
			End Get
		End Property
		
		' updates the database
		Public Function Update() As Integer
			
			' get the DataAdapter from the factory and update the associated DataTable
			Dim da As ISampleDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetSampleDataAdapter()
			Return da.Update(m_DataSet)
		
		End Function
		
		' returns the number of records
		Public Function GetRecordCount() As Integer
			
			' get the DataAdapter from the factory and return the record count
			Dim da As ISampleDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetSampleDataAdapter()
			' Counts records in the database, whatever is loaded; Count gives the loaded rows.
			Return da.GetRecordCount()
		
		End Function
		
		' load a page of records in the DataTable
		Public Function FillPage(startRow As Integer, maxRows As Integer) As Integer
			
			' get the DataAdapter from the factory and update the associated DataTable
			Dim da As ISampleDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetSampleDataAdapter()
			' Nothing is cleared here before the adapter loads the page.
			Return da.FillPage(m_DataSet, startRow, maxRows)
		
		End Function	
			
		' returns the number of records (overload 1)
		Public Function GetRecordCountBySampleParentID(sampleParentID As Long) As Integer
			
			' get the DataAdapter from the factory and return the record count
			Dim da As ISampleDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetSampleDataAdapter()
			' Pairs with FillPageBySampleParentID for page sizing: 45 matching rows at maxRows 20
			' make 3 pages, the last holding 5.
			Return da.GetRecordCountBySampleParentID(sampleParentID)
		
		End Function
		
		' load a page of records in the DataTable (overload 1)
		Public Function FillPageBySampleParentID(sampleParentID As Long, startRow As Integer, maxRows As Integer) As Integer
			
			' get the DataAdapter from the factory and update the associated DataTable
			Dim da As ISampleDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetSampleDataAdapter()
			Return da.FillPageBySampleParentID(m_DataSet, sampleParentID, startRow, maxRows)
		
		End Function	
			
		' fills the DataTable (overload 1)
		Public Function FillBySampleParentID(sampleParentID As Long) As Integer
			
			' get the DataAdapter from the factory and fill the associated DataTable
			Dim da As ISampleDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetSampleDataAdapter()
			' Filtered fills go into the same DataSet and nothing here clears earlier rows, so
			' rows from several filters can end up together.
			Return da.FillBySampleParentID(m_DataSet, sampleParentID)
		
		End Function
		
		' returns the number of records (overload 2)
		Public Function GetRecordCountByProjectID(projectID As Integer) As Integer
			
			' get the DataAdapter from the factory and return the record count
			Dim da As ISampleDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetSampleDataAdapter()
			' Pairs with FillPageByProjectID the same way the parent count pairs with its page
			' fill.
			Return da.GetRecordCountByProjectID(projectID)
		
		End Function
		
		' load a page of records in the DataTable (overload 2)
		Public Function FillPageByProjectID(projectID As Integer, startRow As Integer, maxRows As Integer) As Integer
			
			' get the DataAdapter from the factory and update the associated DataTable
			Dim da As ISampleDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetSampleDataAdapter()
			Return da.FillPageByProjectID(m_DataSet, projectID, startRow, maxRows)
		
		End Function	
			
		' fills the DataTable (overload 2)
		Public Function FillByProjectID(projectID As Integer) As Integer
			
			' get the DataAdapter from the factory and fill the associated DataTable
			Dim da As ISampleDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetSampleDataAdapter()
			Return da.FillByProjectID(m_DataSet, projectID)
		
		End Function
		
		' returns the number of records (overload 3)
		Public Function GetRecordCountByUserID(userID As Integer) As Integer
			
			' get the DataAdapter from the factory and return the record count
			Dim da As ISampleDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetSampleDataAdapter()
			' Pairs with FillPageByUserID the same way the parent count pairs with its page fill.
			Return da.GetRecordCountByUserID(userID)
		
		End Function
		
		' load a page of records in the DataTable (overload 3)
		Public Function FillPageByUserID(userID As Integer, startRow As Integer, maxRows As Integer) As Integer
			
			' get the DataAdapter from the factory and update the associated DataTable
			Dim da As ISampleDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetSampleDataAdapter()
			Return da.FillPageByUserID(m_DataSet, userID, startRow, maxRows)
		
		End Function	
			
		' fills the DataTable (overload 3)
		Public Function FillByUserID(userID As Integer) As Integer
			
			' get the DataAdapter from the factory and fill the associated DataTable
			Dim da As ISampleDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetSampleDataAdapter()
			Return da.FillByUserID(m_DataSet, userID)
		
		End Function
		
		' fills the DataTable
		Public Function Fill() As Integer
			
			' get the DataAdapter from the factory and fill the associated DataTable
			Dim da As ISampleDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetSampleDataAdapter()
			Return da.Fill(m_DataSet)
		
		End Function
		
		' Implement the ilist interface explicitly
		Private Property IList_Item(index As Integer) As Object Implements IList.Item
		
			Get
				Return Me(index)
			End Get
			Set(value As Object)
				' A value that is not a Sample throws InvalidCastException here and in the other
				' IList members.
				Me(index) = CType(value, Sample)
			End Set
		End Property
	
		Public Sub IList_Insert(index As Integer, value As Object) Implements IList.Insert
			Insert(index, CType(value, Sample))
		End Sub
		
		Public Sub IList_Remove(value As Object) Implements IList.Remove
			Remove(CType(value, Sample))
		End Sub
		
		Public Function IList_Contains(value As Object) As Boolean Implements IList.Contains
			Return Contains(CType(value, Sample))
		End Function
		
		Public Function IList_IndexOf(value As Object) As Integer Implements IList.IndexOf
			Return IndexOf(CType(value, Sample))
		End Function
		
		Public Function IList_Add(value As Object) As Integer Implements IList.Add
			Return Add(CType(value, Sample))
		End Function				
		
		' Get/Set the item specified by index
		Public Default Property Item(index As Integer) As Sample
		
			Get 
				Return new Sample(m_DataTable(index))
			End Get
			Set 
				' Copies every column value, key included, into the existing row; the passed
				' Sample's own row is not added.
				m_DataTable(index).ItemArray = value.SampleRow.ItemArray
			End Set
		End Property
		
		' Remove an item from the collection
		Public Sub RemoveAt(index As Integer) Implements IList.RemoveAt
			' Only marks the row deleted; a row loaded from the database stays in the table,
			' counted and enumerated, until Update accepts the delete.
			m_DataTable(index).Delete()
		End Sub
		
		' insert a Sample into the collection
		Public Sub Insert(index As Integer, value As Sample)
			m_DataTable.Rows.InsertAt(value.SampleRow, index)
		End Sub
		
		' remove a Sample from the collection
		Public Sub Remove(value As Sample)
			value.SampleRow.Delete()
		End Sub
		
		' check whether a Sample is within the collection
		Public Function Contains(value As Sample) As Boolean
			Return (IndexOf(value) <> -1)
		End Function
		
		' remove all rows from the collection
		Public Sub Clear() Implements IList.Clear
			Dim r As DataRow			
			' Each row is only marked deleted; the database rows go on the next Update.
			' Select copies the rows first, since Delete drops an added row from the table at once.
			For Each r In m_DataTable.Select()
					r.Delete()
			Next		
		End Sub 
		
		' retrieve the index of a particular Sample
		Public Function IndexOf(value As Sample) As Integer		
			Dim iCount As Integer	
			For iCount = 0 To m_DataTable.Count - 1
				' Compares rows by reference, so a separate wrapper over the same row is found.
				If m_DataTable(iCount).Equals(value.SampleRow) Then 
					return iCount
				End If						
			Next iCount	
			Return -1
		End Function
		
		' add a Sample to end of the collection
		Public Function Add(value As Sample) As Integer
			' The row must not yet belong to a table, as with one from NewSample; adding an
			' attached row throws.
			m_DataTable.AddSampleRow(value.SampleRow)		
			Return Count - 1
		End Function
		
		' Get a value indicating whether the Collection is readonly
		Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
		
			Get
				Return False
			End Get
		End Property
		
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
				Return m_DataTable.Count
			End Get
		End Property
	
		Public Sub CopyTo(array As System.Array, index As Integer) Implements ICollection.CopyTo
			For i As Integer = 0 To Count - 1
				array.SetValue(Item(i), index + i)
			Next
		End Sub
		
		Public ReadOnly Property SyncRoot() As System.Object Implements ICollection.SyncRoot
			Get 
				' No member here takes this lock; it only serves callers that lock on SyncRoot.
				Return Me
			End Get
		End Property
		
		Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
			return New CollectionEnumerator(m_DataTable)
		End Function
		
		Private Class CollectionEnumerator
			Implements IEnumerator
			
			Private position As Integer = -1
			Private t As SampleDataSet.SampleDataTable
			
			Public Sub New (t As SampleDataSet.SampleDataTable)
				MyBase.New()
				Me.t = t
			End Sub 'New
			
			Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
				' The row count is read on every step, so rows added while enumerating are
				' visited; there is no version check.
				If (position < t.Rows.Count - 1)	Then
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
					' Before the first MoveNext position is -1, so reading Current then throws;
					' each read builds a new wrapper.
					Return New Sample(CType(t.Rows(position), SampleDataSet.SampleRow))
				End Get
			End Property
		End Class
	End Class
End Namespace
