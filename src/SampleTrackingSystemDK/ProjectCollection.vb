Imports Microsoft.VisualBasic
Imports System

Namespace SampleTrackingSystemDK
	''' <summary>
	''' List view over a ProjectDataTable. Each read builds a new Project wrapper, so two reads of
	''' one index give different objects sharing one row.
	''' </summary>
	Public Class ProjectCollection
		Implements IList, ICollection, IEnumerable
				
		' Private reference to the containing DataTable
		Private m_DataTable As ProjectDataSet.ProjectDataTable
		
		' containing ProjectDataSet
		Private m_DataSet As ProjectDataSet
		
		' Initializes the object overload 1
		Public Sub New(dataTable As ProjectDataSet.ProjectDataTable)
			MyBase.New
			m_DataTable = dataTable
			m_DataSet = CType(dataTable.DataSet, ProjectDataSet)
		End Sub
		
		' Initializes the object overload 2
		Public Sub New()
			MyBase.New
			m_DataSet = New ProjectDataSet()
			m_DataTable = m_DataSet.Project
		End Sub
		
		' create a new Project
		Public Function NewProject() As Project
			' The row uses this table's schema but stays detached until Add.
			Return new Project(m_DataTable.NewProjectRow())
		End Function

		Public Function FindByProjectID(_ProjectID As Integer) As Project
			Dim dataRow As ProjectDataSet.ProjectRow
			' Searches only rows already loaded, by primary key; gives Nothing without querying
			' the database.
			dataRow = m_DataTable.FindByProjectID(_ProjectID)
			If (dataRow Is Nothing) Then
				Return Nothing
			Else 
				Return new Project(dataRow)
			End If
		End Function
			
		' read-only access to the underlying DataSet
		Public ReadOnly Property ProjectDataSet() As ProjectDataSet
		
			Get
				Return m_DataSet
			End Get
		End Property
		
		' read-only access to the underlying DataTable
		Public ReadOnly Property ProjectDataTable() As ProjectDataSet.ProjectDataTable
		
			Get
				Return m_DataTable
			End Get
		End Property
		
		' updates the database
		Public Function Update() As Integer
			
			' get the DataAdapter from the factory and update the associated DataTable
			Dim da As IProjectDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetProjectDataAdapter()
			Return da.Update(m_DataSet)
		
		End Function
		
		' returns the number of records
		Public Function GetRecordCount() As Integer
			
			' get the DataAdapter from the factory and return the record count
			Dim da As IProjectDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetProjectDataAdapter()
			' Counts records in the database, whatever is loaded; Count gives the loaded rows.
			Return da.GetRecordCount()
		
		End Function
		
		' load a page of records in the DataTable
		Public Function FillPage(startRow As Integer, maxRows As Integer) As Integer
			
			' get the DataAdapter from the factory and update the associated DataTable
			Dim da As IProjectDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetProjectDataAdapter()
			' Nothing is cleared here before the adapter loads the page.
			Return da.FillPage(m_DataSet, startRow, maxRows)
		
		End Function	
			
		' fills the DataTable
		Public Function Fill() As Integer
			
			' get the DataAdapter from the factory and fill the associated DataTable
			Dim da As IProjectDataAdapter
			da = DataAdapterFactoryProxy.Instance.GetProjectDataAdapter()
			Return da.Fill(m_DataSet)
		
		End Function
		
		' Implement the ilist interface explicitly
		Private Property IList_Item(index As Integer) As Object Implements IList.Item
		
			Get
				Return Me(index)
			End Get
			Set(value As Object)
				' A value that is not a Project throws InvalidCastException here and in the other
				' IList members.
				Me(index) = CType(value, Project)
			End Set
		End Property
	
		Public Sub IList_Insert(index As Integer, value As Object) Implements IList.Insert
			Insert(index, CType(value, Project))
		End Sub
		
		Public Sub IList_Remove(value As Object) Implements IList.Remove
			Remove(CType(value, Project))
		End Sub
		
		Public Function IList_Contains(value As Object) As Boolean Implements IList.Contains
			Return Contains(CType(value, Project))
		End Function
		
		Public Function IList_IndexOf(value As Object) As Integer Implements IList.IndexOf
			Return IndexOf(CType(value, Project))
		End Function
		
		Public Function IList_Add(value As Object) As Integer Implements IList.Add
			Return Add(CType(value, Project))
		End Function				
		
		' Get/Set the item specified by index
		Public Default Property Item(index As Integer) As Project
		
			Get 
				Return new Project(m_DataTable(index))
			End Get
			Set 
				' Copies every column value, key included, into the existing row; the passed
				' Project's own row is not added.
				m_DataTable(index).ItemArray = value.ProjectRow.ItemArray
			End Set
		End Property
		
		' Remove an item from the collection
		Public Sub RemoveAt(index As Integer) Implements IList.RemoveAt
			' Only marks the row deleted; a row loaded from the database stays in the table,
			' counted and enumerated, until Update accepts the delete.
			m_DataTable(index).Delete()
		End Sub
		
		' insert a Project into the collection
		Public Sub Insert(index As Integer, value As Project)
			m_DataTable.Rows.InsertAt(value.ProjectRow, index)
		End Sub
		
		' remove a Project from the collection
		Public Sub Remove(value As Project)
			value.ProjectRow.Delete()
		End Sub
		
		' check whether a Project is within the collection
		Public Function Contains(value As Project) As Boolean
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
		
		' retrieve the index of a particular Project
		Public Function IndexOf(value As Project) As Integer		
			Dim iCount As Integer	
			For iCount = 0 To m_DataTable.Count - 1
				' Compares rows by reference, so a separate wrapper over the same row is found.
				If m_DataTable(iCount).Equals(value.ProjectRow) Then 
					return iCount
				End If						
			Next iCount	
			Return -1
		End Function
		
		' add a Project to end of the collection
		Public Function Add(value As Project) As Integer
			' The row must not yet belong to a table, as with one from NewProject; adding an
			' attached row throws.
			m_DataTable.AddProjectRow(value.ProjectRow)		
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
			Private t As ProjectDataSet.ProjectDataTable
			
			Public Sub New (t As ProjectDataSet.ProjectDataTable)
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
					' Before the first MoveNext position is -1, so reading Current then throws.
					Return New Project(CType(t.Rows(position), ProjectDataSet.ProjectRow))
				End Get
			End Property
		End Class
	End Class
End Namespace
