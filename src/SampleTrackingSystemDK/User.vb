Imports Microsoft.VisualBasic
Imports System

Namespace SampleTrackingSystemDK
	''' <summary>
	''' Wraps one UserRow; every property reads or writes that row directly, so edits stay pending
	''' until Update.
	''' </summary>
	Public Class User
				
		' Private reference to the DataRow
		Private m_DataRow As UserDataSet.UserRow
		
		' containing UserDataSet
		Private m_DataSet As UserDataSet
		
		' initialize the object with an existing DataRow
		Public Sub New(dataRow As UserDataSet.UserRow)
			MyBase.New
			' The row is shared, not copied, so edits here show through any other holder of the
			' same row.
			m_DataRow = dataRow
			m_DataSet = CType(dataRow.Table.DataSet, UserDataSet)
		End Sub
		
		' default constructor
		Public Sub New()
			MyBase.New
			m_DataSet = New UserDataSet()
			' The new row is detached and joins the table only when Update adds it.
			m_DataRow = m_DataSet.User.NewUserRow()
		End Sub
		
		' returns the containing dataset
		Public ReadOnly Property UserDataSet() As UserDataSet
		
			Get
				Return m_DataSet
			End Get
		End Property
		
		' returns the underlying DataRow
		Public ReadOnly Property UserRow() As UserDataSet.UserRow
		
			Get
				Return m_DataRow
			End Get
		End Property
		
		' load the object from the Database
		Public Sub Fill(_UserID As Integer)
			
			' create a new instance of the typed DataSet
			m_DataSet = New UserDataSet()
			
			' get the DataAdapter from the factory
			' and fill this object's DataSet
			DataAdapterFactoryProxy.Instance.GetUserDataAdapter().Fill(m_DataSet, _UserID)
			
			' extract our DataRow from the DataSet
			m_DataRow = m_DataSet.User(0)
			
		End Sub
		
		' save the object to the Database
		Public Sub Update()
			
			' if this row is newly created (i.e. not in the table)
			' then add it to the table now
			If (m_DataRow.RowState = DataRowState.Detached) Then
				' A row from New() is detached; adding it here lets the adapter insert it.
				m_DataSet.User.AddUserRow(m_DataRow)
			End If
			
			' get the DataAdapter from the factory
			' and update the whole DataSet
			DataAdapterFactoryProxy.Instance.GetUserDataAdapter().Update(m_DataSet)
			
			' after successful update get the updated row (important for getting new identity)
			Dim index As Integer = m_DataSet.User.Rows.IndexOf(m_DataRow)
			If (index >= 0) Then
				' The row keeps its own place, which need not be the first, as for a row of a
				' collection. Skipped once an accepted delete has taken the row out of the table.
				m_DataRow = m_DataSet.User(index)
			End If
		End Sub
		
		' delete the object from the database
		Public Sub Delete()
			
			' make sure that we are not already in deleted state
			If (m_DataRow.RowState = DataRowState.Detached) Then
				' A never-saved row is detached, so deleting it does nothing; the same holds once
				' an accepted delete has removed the row.
				Return
			End If
			
			' mark the desired row as deleted and update
			m_DataRow.Delete()
			' Update saves the whole DataSet, so other pending edits in it are written too.
			Update()
			
		End Sub
		
		' read-only access to UserID
		Public ReadOnly Property UserID() As Integer
		
			Get
				Return m_DataRow.UserID
			End Get
		End Property
		
		' read-write access to UserNo
		Public Property UserNo() As String
		
			Get
				Return m_DataRow.UserNo
			End Get
			Set
				m_DataRow.UserNo = value
			End Set
		End Property
		
		' read-write access to UserName
		Public Property UserName() As String
		
			Get
				Return m_DataRow.UserName
			End Get
			Set
				m_DataRow.UserName = value
			End Set
		End Property
		
		' read-write access to UserPassword
		Public Property UserPassword() As String
		
			Get
				Return m_DataRow.UserPassword
			End Get
			Set
				m_DataRow.UserPassword = value
			End Set
		End Property
		
		' read-write access to UserIsActive
		Public Property UserIsActive() As Boolean
		
			Get
				Return m_DataRow.UserIsActive
			End Get
			Set
				m_DataRow.UserIsActive = value
			End Set
		End Property
	End Class
End Namespace
