' Gives the User table a typed DataSet with one UserDataTable whose five columns, in order, are
' what the adapter selects and saves. UserRow exposes each column as a typed property read and
' written by name. Only UserIsActive has a default, and the key is filled in with a negative
' temporary value.
Namespace SampleTrackingSystemDK
	''' <summary>
	''' Typed DataSet of the "User" table in db/schema.sql. New rows take negative temporary keys until
	''' Update gives them the keys that the database generated; columns that a caller may leave unset
	''' carry the defaults of the schema.
	''' </summary>
	Public Class UserDataSet
		Inherits DataSet

		Private ReadOnly m_User As New UserDataTable

		Public Sub New()
			Tables.Add(m_User)
		End Sub

		Public ReadOnly Property User() As UserDataTable
			Get
				Return m_User
			End Get
		End Property

		Public Class UserDataTable
			Inherits TypedDataTable(Of UserRow)

			Public Sub New()
				MyBase.New("User")
				' UserID is the first column, so pages sort by it; unsaved users hold -1, -2, ...
				' until Update sets the generated key.
				SetKey(Columns.Add("UserID", GetType(Integer)))
				Columns.Add("UserNo", GetType(String))
				Columns.Add("UserName", GetType(String))
				' Kept as the string given, with no default, like UserNo and UserName.
				Columns.Add("UserPassword", GetType(String))
				Columns.Add("UserIsActive", GetType(Boolean)).DefaultValue = True
			End Sub

			Public Function NewUserRow() As UserRow
				' Detached until AddUserRow; only rows in the table are inserted by Update.
				Return CType(NewRow(), UserRow)
			End Function

			Public Sub AddUserRow(row As UserRow)
				Rows.Add(row)
			End Sub

			' Searches the loaded rows only.
			Public Function FindByUserID(userID As Integer) As UserRow
				' Returns Nothing when no loaded row has that key; rows still awaiting Update are
				' found by their negative key.
				Return CType(Rows.Find(userID), UserRow)
			End Function

			Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
				Return New UserRow(builder)
			End Function
		End Class

		Public Class UserRow
			Inherits DataRow

			Friend Sub New(builder As DataRowBuilder)
				MyBase.New(builder)
			End Sub

			Public Property UserID() As Integer
				Get
					' Never DBNull on a row made by NewUserRow, because the key column fills
					' itself.
					Return CType(Me("UserID"), Integer)
				End Get
				Set(value As Integer)
					Me("UserID") = value
				End Set
			End Property

			Public Property UserNo() As String
				Get
					Return CType(Me("UserNo"), String)
				End Get
				Set(value As String)
					Me("UserNo") = value
				End Set
			End Property

			Public Property UserName() As String
				Get
					Return CType(Me("UserName"), String)
				End Get
				Set(value As String)
					Me("UserName") = value
				End Set
			End Property

			Public Property UserPassword() As String
				Get
					Return CType(Me("UserPassword"), String)
				End Get
				Set(value As String)
					Me("UserPassword") = value
				End Set
			End Property

			Public Property UserIsActive() As Boolean
				Get
					Return CType(Me("UserIsActive"), Boolean)
				End Get
				Set(value As Boolean)
					Me("UserIsActive") = value
				End Set
			End Property
		End Class
	End Class
End Namespace
