Namespace SampleTrackingSystemDK
	''' <summary>
	''' Typed DataSet of the view vwProject in db/schema.sql, as its collection's search loads it.
	''' </summary>
	Public Class vwProjectDataSet
		Inherits DataSet

		''' <summary>
		''' Created by the field initializer, so it exists before the constructor adds it, and the
		''' Project property always returns this one table.
		''' </summary>
		Private ReadOnly m_Project As New ProjectDataTable

		Public Sub New()
			' Adding the table makes its DataSet property point to this dataset. The table can
			' have only this one owner.
			Tables.Add(m_Project)
		End Sub

		Public ReadOnly Property Project() As ProjectDataTable
			Get
				Return m_Project
			End Get
		End Property

		Public Class ProjectDataTable
			Inherits TypedDataTable(Of ProjectRow)

			Public Sub New()
				MyBase.New("Project")
				Columns.Add("ProjectID", GetType(Integer))
				Columns.Add("ProjectNo", GetType(String))
				Columns.Add("ProjectName", GetType(String))
				' ProjectDate is the one column here that vwProjectCheckDataSet's Project table
				' lacks.
				Columns.Add("ProjectDate", GetType(Date))
				Columns.Add("ProjectIsActive", GetType(Boolean))
			End Sub

			''' <summary>
			''' The new row is detached and stays out of the table until AddProjectRow adds it.
			''' </summary>
			Public Function NewProjectRow() As ProjectRow
				Return CType(NewRow(), ProjectRow)
			End Function

			Public Sub AddProjectRow(row As ProjectRow)
				' Rows.Add throws for a row that already belongs to a table, including this one.
				Rows.Add(row)
			End Sub

			''' <summary>
			''' DataTable calls this for every row it makes, so every row here is a ProjectRow and
			''' the cast in NewProjectRow holds.
			''' </summary>
			Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
				Return New ProjectRow(builder)
			End Function
		End Class

		Public Class ProjectRow
			Inherits DataRow

			Friend Sub New(builder As DataRowBuilder)
				MyBase.New(builder)
			End Sub

			Public Property ProjectID() As Integer
				Get
					Return CType(Me("ProjectID"), Integer)
				End Get
				Set(value As Integer)
					Me("ProjectID") = value
				End Set
			End Property

			Public Property ProjectNo() As String
				Get
					Return CType(Me("ProjectNo"), String)
				End Get
				Set(value As String)
					Me("ProjectNo") = value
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

			Public Property ProjectDate() As Date
				Get
					' Throws InvalidCastException when the column holds DBNull. Callers can test
					' IsNull("ProjectDate") first.
					Return CType(Me("ProjectDate"), Date)
				End Get
				Set(value As Date)
					Me("ProjectDate") = value
				End Set
			End Property

			Public Property ProjectIsActive() As Boolean
				Get
					Return CType(Me("ProjectIsActive"), Boolean)
				End Get
				Set(value As Boolean)
					Me("ProjectIsActive") = value
				End Set
			End Property
		End Class
	End Class
End Namespace
