Imports Microsoft.VisualBasic
Imports System

Namespace SampleTrackingSystemDK
	''' <summary>
	''' Wraps one ProjectRow; every property reads or writes that row directly, so edits stay
	''' pending until Update.
	''' </summary>
	Public Class Project
				
		' Private reference to the DataRow
		Private m_DataRow As ProjectDataSet.ProjectRow
		
		' containing ProjectDataSet
		Private m_DataSet As ProjectDataSet
		
		' initialize the object with an existing DataRow
		Public Sub New(dataRow As ProjectDataSet.ProjectRow)
			MyBase.New
			' The row is shared, not copied, so edits here show through any collection over the
			' same table.
			m_DataRow = dataRow
			m_DataSet = CType(dataRow.Table.DataSet, ProjectDataSet)
		End Sub
		
		' default constructor
		Public Sub New()
			MyBase.New
			m_DataSet = New ProjectDataSet()
			' The new row is detached and joins the table only when Update adds it.
			m_DataRow = m_DataSet.Project.NewProjectRow()
		End Sub
		
		' returns the containing dataset
		Public ReadOnly Property ProjectDataSet() As ProjectDataSet
		
			Get
				Return m_DataSet
			End Get
		End Property
		
		' returns the underlying DataRow
		Public ReadOnly Property ProjectRow() As ProjectDataSet.ProjectRow
		
			Get
				Return m_DataRow
			End Get
		End Property
		
		' load the object from the Database
		Public Sub Fill(_ProjectID As Integer)
			
			' create a new instance of the typed DataSet
			m_DataSet = New ProjectDataSet()
			
			' get the DataAdapter from the factory
			' and fill this object's DataSet
			DataAdapterFactoryProxy.Instance.GetProjectDataAdapter().Fill(m_DataSet, _ProjectID)
			
			' extract our DataRow from the DataSet
			m_DataRow = m_DataSet.Project(0)
			
		End Sub
		
		' save the object to the Database
		Public Sub Update()
			
			' if this row is newly created (i.e. not in the table)
			' then add it to the table now
			If (m_DataRow.RowState = DataRowState.Detached) Then
				' A row from New() or NewProject is detached; adding it here lets the adapter
				' insert it.
				m_DataSet.Project.AddProjectRow(m_DataRow)
			End If
			
			' get the DataAdapter from the factory
			' and update the whole DataSet
			DataAdapterFactoryProxy.Instance.GetProjectDataAdapter().Update(m_DataSet)
			
			' after successful update get the updated row (important for getting new identity)
			Dim index As Integer = m_DataSet.Project.Rows.IndexOf(m_DataRow)
			If (index >= 0) Then
				' The row keeps its own place, which need not be the first, as for a row of a
				' collection. Skipped once an accepted delete has taken the row out of the table.
				m_DataRow = m_DataSet.Project(index)
			End If
		End Sub
		
		' delete the object from the database
		Public Sub Delete()
			
			' make sure that we are not already in deleted state
			If (m_DataRow.RowState = DataRowState.Detached) Then
				' A never-saved row is detached, so deleting it does nothing; the same holds once
				' an accepted delete has removed the row from its table.
				Return
			End If
			
			' mark the desired row as deleted and update
			m_DataRow.Delete()
			' Update saves the whole DataSet, so other pending edits in it are written too.
			Update()
			
		End Sub
		
		' read-only access to ProjectID
		Public ReadOnly Property ProjectID() As Integer
		
			Get
				Return m_DataRow.ProjectID
			End Get
		End Property
		
		' read-write access to ProjectNo
		Public Property ProjectNo() As String
		
			Get
				Return m_DataRow.ProjectNo
			End Get
			Set
				m_DataRow.ProjectNo = value
			End Set
		End Property
		
		' read-write access to ProjectName
		Public Property ProjectName() As String
		
			Get
				Return m_DataRow.ProjectName
			End Get
			Set
				m_DataRow.ProjectName = value
			End Set
		End Property
		
		' read-write access to ProjectDate
		Public Property ProjectDate() As DateTime
		
			Get
				Return m_DataRow.ProjectDate
			End Get
			Set
				m_DataRow.ProjectDate = value
			End Set
		End Property
		
		' read-write access to ProjectIsActive
		Public Property ProjectIsActive() As Boolean
		
			Get
				Return m_DataRow.ProjectIsActive
			End Get
			Set
				m_DataRow.ProjectIsActive = value
			End Set
		End Property
	End Class
End Namespace
