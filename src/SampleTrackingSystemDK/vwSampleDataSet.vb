Namespace SampleTrackingSystemDK
	''' <summary>
	''' Typed DataSet of the view vwSample in db/schema.sql, as its collection's search loads it.
	''' </summary>
	Public Class vwSampleDataSet
		Inherits DataSet

		''' <summary>
		''' Created once with the dataset and never replaced, because the field is ReadOnly. Sample
		''' therefore returns this same table instance for the dataset's whole life.
		''' </summary>
		Private ReadOnly m_Sample As New SampleDataTable

		Public Sub New()
			' Registering the table makes its DataSet property point back to this object. A caller
			' that holds only the table needs that link to reach the owning dataset.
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
				' Columns are added in this order, which is the order of each row's ItemArray.
				' Values assigned to a column are converted to its type or rejected. SampleID and
				' SampleParentID are Long, while ProjectID is Integer.
				Columns.Add("SampleID", GetType(Long))
				Columns.Add("SampleNo", GetType(String))
				Columns.Add("SampleName", GetType(String))
				Columns.Add("SampleParentID", GetType(Long))
				Columns.Add("SampleBarCode", GetType(String))
				Columns.Add("SampleDate", GetType(Date))
				Columns.Add("SampleLocation", GetType(String))
				Columns.Add("SampleNotes", GetType(String))
				Columns.Add("ProjectName", GetType(String))
				Columns.Add("ProjectID", GetType(Integer))
				Columns.Add("IsActive", GetType(Boolean))
			End Sub

			Public Function NewSampleRow() As SampleRow
				' NewRow creates the row through NewRowFromBuilder below, so this cast to
				' SampleRow holds. The row stays detached until AddSampleRow adds it. Each column
				' starts as DBNull until a value is set.
				Return CType(NewRow(), SampleRow)
			End Function

			Public Sub AddSampleRow(row As SampleRow)
				Rows.Add(row)
			End Sub

			Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
				' Every row this table makes comes from here, so each entry in Rows can be cast to
				' SampleRow.
				Return New SampleRow(builder)
			End Function
		End Class

		Public Class SampleRow
			Inherits DataRow

			''' <summary>
			''' Friend, so code outside this assembly gets rows only from the table.
			''' </summary>
			Friend Sub New(builder As DataRowBuilder)
				MyBase.New(builder)
			End Sub

			Public Property SampleID() As Long
				Get
					' Each getter casts the stored object with CType. A column still holding
					' DBNull, such as an unset column of a new row, makes the getter throw
					' InvalidCastException instead of returning a default.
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

			Public Property ProjectName() As String
				Get
					Return CType(Me("ProjectName"), String)
				End Get
				Set(value As String)
					Me("ProjectName") = value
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
