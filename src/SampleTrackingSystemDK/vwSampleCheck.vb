' Wraps one typed Sample row of vwSampleCheckDataSet as an object with one property per column.
' Each getter reads and each setter writes that row directly, so no copy of the values is kept
' here. A wrapper built over a table's row shares it with vwSampleCheckCollection and anyone else
' holding the row, so a change through one is seen by all. The data set is kept beside the row so
' callers can reach the whole set.
Option Strict On
Option Explicit On 

Imports System
Imports System.Data
Imports System.ComponentModel
Imports SampleTrackingSystemDK.SampleTrackingSystemDKBusinessFramework
Imports SampleTrackingSystemDK

Namespace SampleTrackingSystemDK


	Public Class vwSampleCheck

    
        Private m_DataRow As vwSampleCheckDataSet.SampleRow
        Private m_DataSet As vwSampleCheckDataSet
    
    
		''' <summary>
		''' Reads the data set off the row's own table, so the two fields refer to the same set.
		''' </summary>
		Public Sub New(ByVal dataRow As vwSampleCheckDataSet.SampleRow)
			MyBase.New()
			Me.m_DataRow = dataRow
			Me.m_DataSet = CType(Me.m_DataRow.Table.DataSet,vwSampleCheckDataSet)
		End Sub
    
		''' <summary>
		''' Makes its own data set and a new row from its Sample table that is not yet added to it,
		''' so the row sits in no table's Rows.
		''' </summary>
		Public Sub New()
			MyBase.New()
			Me.m_DataSet = New vwSampleCheckDataSet()
			Me.m_DataRow = Me.m_DataSet.Sample.NewSampleRow()
		End Sub
    
    
		Public ReadOnly Property vwSampleCheckDataSet() As vwSampleCheckDataSet
			Get
				Return Me.m_DataSet
			End Get
		End Property
    
		Public ReadOnly Property SampleRow() As vwSampleCheckDataSet.SampleRow
			Get
				Return Me.m_DataRow
			End Get
		End Property
    
		''' <summary>
		''' A row added but never accepted leaves its table at once, while a loaded row stays in it,
		''' marked Deleted.
		''' </summary>
		Public Sub Remove()
			Me.m_DataRow.Delete()
		End Sub
    
		
		''' <summary>
		''' Every property below passes straight to the same-named column of the row, with no checks
		''' or conversion here.
		''' </summary>
		Public Property SampleID() As Long
			Get
				Return Me.m_DataRow.SampleID
			End Get
			Set(ByVal Value As Long)
				Me.m_DataRow.SampleID = Value
			End Set
		End Property
		
		Public Property SampleNo() As String
			Get
				Return Me.m_DataRow.SampleNo
			End Get
			Set(ByVal Value As String)
				Me.m_DataRow.SampleNo = Value
			End Set
		End Property
		
		Public Property SampleName() As String
			Get
				Return Me.m_DataRow.SampleName
			End Get
			Set(ByVal Value As String)
				Me.m_DataRow.SampleName = Value
			End Set
		End Property
		
		Public Property SampleParentID() As Long
			Get
				Return Me.m_DataRow.SampleParentID
			End Get
			Set(ByVal Value As Long)
				Me.m_DataRow.SampleParentID = Value
			End Set
		End Property
		
		Public Property SampleBarCode() As String
			Get
				Return Me.m_DataRow.SampleBarCode
			End Get
			Set(ByVal Value As String)
				Me.m_DataRow.SampleBarCode = Value
			End Set
		End Property
		
		Public Property SampleDate() As Date
			Get
				Return Me.m_DataRow.SampleDate
			End Get
			Set(ByVal Value As Date)
				Me.m_DataRow.SampleDate = Value
			End Set
		End Property
		
		Public Property SampleLocation() As String
			Get
				Return Me.m_DataRow.SampleLocation
			End Get
			Set(ByVal Value As String)
				Me.m_DataRow.SampleLocation = Value
			End Set
		End Property
		
		Public Property SampleNotes() As String
			Get
				Return Me.m_DataRow.SampleNotes
			End Get
			Set(ByVal Value As String)
				Me.m_DataRow.SampleNotes = Value
			End Set
		End Property
		
		Public Property ProjectName() As String
			Get
				Return Me.m_DataRow.ProjectName
			End Get
			Set(ByVal Value As String)
				Me.m_DataRow.ProjectName = Value
			End Set
		End Property
		
		Public Property ProjectID() As Integer
			Get
				Return Me.m_DataRow.ProjectID
			End Get
			Set(ByVal Value As Integer)
				Me.m_DataRow.ProjectID = Value
			End Set
		End Property
		


	End Class
    
    
    
End Namespace
