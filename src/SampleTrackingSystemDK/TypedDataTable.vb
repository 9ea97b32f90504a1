Namespace SampleTrackingSystemDK
	''' <summary>
	''' What the tables of the typed DataSets share: the count, the typed row by index, For Each over
	''' the rows and the key. Each table adds its columns and its New…Row and Add…Row.
	''' </summary>
	Public MustInherit Class TypedDataTable(Of TRow As DataRow)
		Inherits DataTable
		Implements IEnumerable

		Protected Sub New(tableName As String)
			MyBase.New(tableName)
		End Sub

		Public ReadOnly Property Count() As Integer
			Get
				Return Rows.Count
			End Get
		End Property

		Default Public ReadOnly Property Item(index As Integer) As TRow
			Get
				Return CType(Rows(index), TRow)
			End Get
		End Property

		Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
			Return Rows.GetEnumerator()
		End Function

		' Makes the column the primary key. New rows take the temporary keys -1, -2, ... so that
		' several can wait for Update, which replaces them with the keys the database generated.
		Protected Sub SetKey(column As DataColumn)
			column.AutoIncrement = True
			column.AutoIncrementSeed = -1
			column.AutoIncrementStep = -1
			PrimaryKey = New DataColumn() {column}
		End Sub

		Protected Overrides Function GetRowType() As Type
			Return GetType(TRow)
		End Function
	End Class
End Namespace
