Imports Microsoft.VisualBasic
Imports System

Namespace SampleTrackingSystemDK
	''' <summary>
	''' Wraps one SampleRow; every property reads or writes that row directly, so edits stay pending
	''' until Update.
	''' </summary>
	Public Class Sample
				
		' Private reference to the DataRow
		Private m_DataRow As SampleDataSet.SampleRow
		
		' containing SampleDataSet
		Private m_DataSet As SampleDataSet
		
		' initialize the object with an existing DataRow
		Public Sub New(dataRow As SampleDataSet.SampleRow)
			MyBase.New
			' The row is shared, not copied, so edits here show through any collection over the
			' same table.
			m_DataRow = dataRow
			m_DataSet = CType(dataRow.Table.DataSet, SampleDataSet)
		End Sub
		
		' default constructor
		Public Sub New()
			MyBase.New
			m_DataSet = New SampleDataSet()
			' The new row is detached and joins the table only when Update adds it.
			m_DataRow = m_DataSet.Sample.NewSampleRow()
		End Sub
		
		' returns the containing dataset
		Public ReadOnly Property SampleDataSet() As SampleDataSet
		
			Get
				Return m_DataSet
			End Get
		End Property
		
		' returns the underlying DataRow
		Public ReadOnly Property SampleRow() As SampleDataSet.SampleRow
		
			Get
				Return m_DataRow
			End Get
		End Property
		
		' load the object from the Database
		Public Sub Fill(_SampleID As Long)
			
			' create a new instance of the typed DataSet
			m_DataSet = New SampleDataSet()
			
			' get the DataAdapter from the factory
			' and fill this object's DataSet
			DataAdapterFactoryProxy.Instance.GetSampleDataAdapter().Fill(m_DataSet, _SampleID)
			
			' extract our DataRow from the DataSet
			m_DataRow = m_DataSet.Sample(0)
			
		End Sub
		
		' save the object to the Database
		Public Sub Update()
			
			' if this row is newly created (i.e. not in the table)
			' then add it to the table now
			If (m_DataRow.RowState = DataRowState.Detached) Then
				' A row from New() or NewSample is detached; adding it here lets the adapter
				' insert it.
				m_DataSet.Sample.AddSampleRow(m_DataRow)
			End If
			
			' get the DataAdapter from the factory
			' and update the whole DataSet
			DataAdapterFactoryProxy.Instance.GetSampleDataAdapter().Update(m_DataSet)
			
			' after successful update get the updated row (important for getting new identity)
			Dim index As Integer = m_DataSet.Sample.Rows.IndexOf(m_DataRow)
			If (index >= 0) Then
				' The row keeps its own place, which need not be the first, as for a row of a
				' collection. Skipped once an accepted delete has taken the row out of the table.
				m_DataRow = m_DataSet.Sample(index)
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
		
		' read-only access to SampleID
		Public ReadOnly Property SampleID() As Long
		
			Get
				Return m_DataRow.SampleID
			End Get
		End Property
		
		' read-write access to SampleNo
		Public Property SampleNo() As String
		
			Get
				Return m_DataRow.SampleNo
			End Get
			Set
				m_DataRow.SampleNo = value
			End Set
		End Property
		
		' read-write access to SampleName
		Public Property SampleName() As String
		
			Get
				Return m_DataRow.SampleName
			End Get
			Set
				m_DataRow.SampleName = value
			End Set
		End Property
		
		' read-write access to SampleParentID
		Public Property SampleParentID() As Long
		
			Get
				' Same Long type as SampleID; SampleCollection filters on this value by parent.
				Return m_DataRow.SampleParentID
			End Get
			Set
				m_DataRow.SampleParentID = value
			End Set
		End Property
		
		' read-write access to SampleBarCode
		Public Property SampleBarCode() As String
		
			Get
				Return m_DataRow.SampleBarCode
			End Get
			Set
				m_DataRow.SampleBarCode = value
			End Set
		End Property
		
		' read-write access to SampleDate
		Public Property SampleDate() As DateTime
		
			Get
				Return m_DataRow.SampleDate
			End Get
			Set
				m_DataRow.SampleDate = value
			End Set
		End Property
		
		' read-write access to SampleLocation
		Public Property SampleLocation() As String
		
			Get
				Return m_DataRow.SampleLocation
			End Get
			Set
				m_DataRow.SampleLocation = value
			End Set
		End Property
		
		' read-write access to SampleNotes
		Public Property SampleNotes() As String
		
			Get
				Return m_DataRow.SampleNotes
			End Get
			Set
				m_DataRow.SampleNotes = value
			End Set
		End Property
		
		' read-write access to ProjectID
		Public Property ProjectID() As Integer
		
			Get
				' SampleCollection filters on this value by project.
				Return m_DataRow.ProjectID
			End Get
			Set
				m_DataRow.ProjectID = value
			End Set
		End Property
		
		' read-write access to UserID
		Public Property UserID() As Integer
		
			Get
				' SampleCollection filters on this value by user.
				Return m_DataRow.UserID
			End Get
			Set
				m_DataRow.UserID = value
			End Set
		End Property
		
		' read-write access to SampleCustomField1
		Public Property SampleCustomField1() As String
		
			Get
				Return m_DataRow.SampleCustomField1
			End Get
			Set
				m_DataRow.SampleCustomField1 = value
			End Set
		End Property
		
		' read-write access to SampleCustomField2
		Public Property SampleCustomField2() As String
		
			Get
				Return m_DataRow.SampleCustomField2
			End Get
			Set
				m_DataRow.SampleCustomField2 = value
			End Set
		End Property
		
		' read-write access to SampleCustomField3
		Public Property SampleCustomField3() As String
		
			Get
				Return m_DataRow.SampleCustomField3
			End Get
			Set
				m_DataRow.SampleCustomField3 = value
			End Set
		End Property
		
		' read-write access to SampleCustomField4
		Public Property SampleCustomField4() As String
		
			Get
				Return m_DataRow.SampleCustomField4
			End Get
			Set
				m_DataRow.SampleCustomField4 = value
			End Set
		End Property
		
		' read-write access to SampleCustomField5
		Public Property SampleCustomField5() As String
		
			Get
				Return m_DataRow.SampleCustomField5
			End Get
			Set
				m_DataRow.SampleCustomField5 = value
			End Set
		End Property
		
		' read-write access to IsActive
		Public Property IsActive() As Boolean
		
			Get
				Return m_DataRow.IsActive
			End Get
			Set
				m_DataRow.IsActive = value
			End Set
		End Property
	End Class
End Namespace
