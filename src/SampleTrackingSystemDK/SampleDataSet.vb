' Gives the Sample table a typed DataSet with a single SampleDataTable, whose sixteen columns, in
' order, are what the adapter selects, sorts by and saves. SampleRow wraps each column in a typed
' property that reads and writes it by name. Columns given a default can be left unset on a new
' row; the others must be set before they are read.
Namespace SampleTrackingSystemDK
	''' <summary>
	''' Typed DataSet of the Sample table in db/schema.sql. New rows take negative temporary keys until
	''' Update gives them the keys that the database generated; columns that a caller may leave unset
	''' carry the defaults of the schema.
	''' </summary>
	Public Class SampleDataSet
		Inherits DataSet

		''' <summary>
		''' Added in the constructor; the adapter fills and saves it through the Sample property.
		''' </summary>
		Private ReadOnly m_Sample As New SampleDataTable

		Public Sub New()
			Tables.Add(m_Sample)
		End Sub

		Public ReadOnly Property Sample() As SampleDataTable
			Get
				Return m_Sample
			End Get
		End Property

		Public Class SampleDataTable
			Inherits TypedDataTable(Of SampleRow)

			Public Sub New()
				MyBase.New("Sample")
				' SampleID is Long here while ProjectID and UserID are Integer; as the first
				' column it is what pages sort by, and new rows take -1, -2, ... until saved.
				SetKey(Columns.Add("SampleID", GetType(Long)))
				Columns.Add("SampleNo", GetType(String))
				Columns.Add("SampleName", GetType(String))
				' A sample saved without a parent set gets 0, which FillBySampleParentID(ds, 0)
				' then matches.
				Columns.Add("SampleParentID", GetType(Long)).DefaultValue = 0L
				Columns.Add("SampleBarCode", GetType(String))
				' Loaded through a cast to timestamp so it fits this Date column, and saved with
				' DbType.Date.
				Columns.Add("SampleDate", GetType(Date))
				Columns.Add("SampleLocation", GetType(String))
				' The notes and the five custom fields default to "", so their getters return a
				' string on a new row rather than meeting DBNull.
				Columns.Add("SampleNotes", GetType(String)).DefaultValue = ""
				' ProjectID and UserID have no default, so their getters throw on a new row until
				' they are set.
				Columns.Add("ProjectID", GetType(Integer))
				Columns.Add("UserID", GetType(Integer))
				Columns.Add("SampleCustomField1", GetType(String)).DefaultValue = ""
				Columns.Add("SampleCustomField2", GetType(String)).DefaultValue = ""
				Columns.Add("SampleCustomField3", GetType(String)).DefaultValue = ""
				Columns.Add("SampleCustomField4", GetType(String)).DefaultValue = ""
				Columns.Add("SampleCustomField5", GetType(String)).DefaultValue = ""
				' The adapter saves this as its fifteenth value parameter, @v14, because the key
				' is left out of the numbering.
				Columns.Add("IsActive", GetType(Boolean)).DefaultValue = True
			End Sub

			Public Function NewSampleRow() As SampleRow
				' A detached row with the defaults above filled in and the next negative SampleID;
				' AddSampleRow puts it in the table so Update inserts it.
				Return CType(NewRow(), SampleRow)
			End Function

			Public Sub AddSampleRow(row As SampleRow)
				Rows.Add(row)
			End Sub

			' Searches the loaded rows only.
			Public Function FindBySampleID(sampleID As Long) As SampleRow
				' Takes a Long, matching the key column; returns Nothing when no loaded row has
				' that key.
				Return CType(Rows.Find(sampleID), SampleRow)
			End Function

			''' <summary>
			''' Makes NewRow and Fill create SampleRow objects, which the casts in NewSampleRow,
			''' FindBySampleID and TypedDataTable rely on.
			''' </summary>
			Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
				Return New SampleRow(builder)
			End Function
		End Class

		Public Class SampleRow
			Inherits DataRow

			Friend Sub New(builder As DataRowBuilder)
				MyBase.New(builder)
			End Sub

			Public Property SampleID() As Long
				Get
					Return CType(Me("SampleID"), Long)
				End Get
				Set(value As Long)
					Me("SampleID") = value
				End Set
			End Property

			Public Property SampleNo() As String
				Get
					Return CType(Me("SampleNo"), String)
				End Get
				Set(value As String)
					Me("SampleNo") = value
				End Set
			End Property

			Public Property SampleName() As String
				Get
					Return CType(Me("SampleName"), String)
				End Get
				Set(value As String)
					Me("SampleName") = value
				End Set
			End Property

			Public Property SampleParentID() As Long
				Get
					' Returns 0, not a missing value, for a new row whose parent was never set.
					Return CType(Me("SampleParentID"), Long)
				End Get
				Set(value As Long)
					Me("SampleParentID") = value
				End Set
			End Property

			Public Property SampleBarCode() As String
				Get
					Return CType(Me("SampleBarCode"), String)
				End Get
				Set(value As String)
					Me("SampleBarCode") = value
				End Set
			End Property

			Public Property SampleDate() As Date
				Get
					' Throws InvalidCastException while the date is DBNull.
					Return CType(Me("SampleDate"), Date)
				End Get
				Set(value As Date)
					Me("SampleDate") = value
				End Set
			End Property

			Public Property SampleLocation() As String
				Get
					Return CType(Me("SampleLocation"), String)
				End Get
				Set(value As String)
					Me("SampleLocation") = value
				End Set
			End Property

			Public Property SampleNotes() As String
				Get
					Return CType(Me("SampleNotes"), String)
				End Get
				Set(value As String)
					Me("SampleNotes") = value
				End Set
			End Property

			Public Property ProjectID() As Integer
				Get
					Return CType(Me("ProjectID"), Integer)
				End Get
				Set(value As Integer)
					Me("ProjectID") = value
				End Set
			End Property

			Public Property UserID() As Integer
				Get
					Return CType(Me("UserID"), Integer)
				End Get
				Set(value As Integer)
					Me("UserID") = value
				End Set
			End Property

			Public Property SampleCustomField1() As String
				Get
					Return CType(Me("SampleCustomField1"), String)
				End Get
				Set(value As String)
					Me("SampleCustomField1") = value
				End Set
			End Property

			Public Property SampleCustomField2() As String
				Get
					Return CType(Me("SampleCustomField2"), String)
				End Get
				Set(value As String)
					Me("SampleCustomField2") = value
				End Set
			End Property

			Public Property SampleCustomField3() As String
				Get
					Return CType(Me("SampleCustomField3"), String)
				End Get
				Set(value As String)
					Me("SampleCustomField3") = value
				End Set
			End Property

			Public Property SampleCustomField4() As String
				Get
					Return CType(Me("SampleCustomField4"), String)
				End Get
				Set(value As String)
					Me("SampleCustomField4") = value
				End Set
			End Property

			Public Property SampleCustomField5() As String
				Get
					Return CType(Me("SampleCustomField5"), String)
				End Get
				Set(value As String)
					Me("SampleCustomField5") = value
				End Set
			End Property

			Public Property IsActive() As Boolean
				Get
					Return CType(Me("IsActive"), Boolean)
				End Get
				Set(value As Boolean)
					Me("IsActive") = value
				End Set
			End Property
		End Class
	End Class
End Namespace
