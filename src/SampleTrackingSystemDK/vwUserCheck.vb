' Wraps one typed User row of vwUserCheckDataSet, and each property reads or writes the same-named
' column of the row directly, with no checks here. A wrapper over a row taken from
' vwUserCheckCollection shares that row, so its edits show in the collection's table.
Option Strict On
Option Explicit On 

Imports System
Imports System.Data
Imports System.ComponentModel
Imports SampleTrackingSystemDK.SampleTrackingSystemDKBusinessFramework
Imports SampleTrackingSystemDK

Namespace SampleTrackingSystemDK


	Public Class vwUserCheck

    
        Private m_DataRow As vwUserCheckDataSet.UserRow
        Private m_DataSet As vwUserCheckDataSet
    
    
		''' <summary>
		''' Takes the data set from the row's own table so row and set belong together.
		''' </summary>
		Public Sub New(ByVal dataRow As vwUserCheckDataSet.UserRow)
			MyBase.New()
			Me.m_DataRow = dataRow
			Me.m_DataSet = CType(Me.m_DataRow.Table.DataSet,vwUserCheckDataSet)
		End Sub
    
		''' <summary>
		''' Starts a separate data set with a new User row not yet added to it.
		''' </summary>
		Public Sub New()
			MyBase.New()
			Me.m_DataSet = New vwUserCheckDataSet()
			Me.m_DataRow = Me.m_DataSet.User.NewUserRow()
		End Sub
    
    
		Public ReadOnly Property vwUserCheckDataSet() As vwUserCheckDataSet
			Get
				Return Me.m_DataSet
			End Get
		End Property
    
		Public ReadOnly Property UserRow() As vwUserCheckDataSet.UserRow
			Get
				Return Me.m_DataRow
			End Get
		End Property
    
		''' <summary>
		''' Delete acts on the shared row: a loaded row stays in its table marked Deleted, and an
		''' unaccepted added one leaves it at once.
		''' </summary>
		Public Sub Remove()
			Me.m_DataRow.Delete()
		End Sub
    
		
		Public Property UserID() As Integer
			Get
				Return Me.m_DataRow.UserID
			End Get
			Set(ByVal Value As Integer)
				Me.m_DataRow.UserID = Value
			End Set
		End Property
		
		Public Property UserNo() As String
			Get
				Return Me.m_DataRow.UserNo
			End Get
			Set(ByVal Value As String)
				Me.m_DataRow.UserNo = Value
			End Set
		End Property
		
		Public Property UserName() As String
			Get
				Return Me.m_DataRow.UserName
			End Get
			Set(ByVal Value As String)
				Me.m_DataRow.UserName = Value
			End Set
		End Property
		
		Public Property UserPassword() As String
			Get
				Return Me.m_DataRow.UserPassword
			End Get
			Set(ByVal Value As String)
				Me.m_DataRow.UserPassword = Value
			End Set
		End Property
		
		Public Property UserIsActive() As Boolean
			Get
				Return Me.m_DataRow.UserIsActive
			End Get
			Set(ByVal Value As Boolean)
				Me.m_DataRow.UserIsActive = Value
			End Set
		End Property
		


	End Class
    
    
    
End Namespace
