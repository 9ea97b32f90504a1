Namespace SampleTrackingSystemDK
	''' <summary>
	''' The WHERE clause of an adapter's query: conditions joined with AND, each value held as a
	''' parameter (@p0, @p1, ...) of the command that runs it.
	''' </summary>
	Friend Class SqlCondition

		Private ReadOnly m_Conditions As New List(Of String)
		Private ReadOnly m_Values As New List(Of Object)

		' Quotes a name of db/schema.sql, whose tables, views and columns keep their case.
		Public Shared Function Quote(name As String) As String
			Return """" & name & """"
		End Function

		' Holds the value as the next parameter and gives the name that the SQL refers to it by.
		Public Function Bind(value As Object) As String
			m_Values.Add(value)
			Return "@p" & (m_Values.Count - 1)
		End Function

		Public Function Equal(column As String, value As Object) As SqlCondition
			m_Conditions.Add(Quote(column) & " = " & Bind(value))
			Return Me
		End Function

		' An empty or Nothing text puts no condition on the column.
		Public Function EqualText(column As String, text As String) As SqlCondition
			If String.IsNullOrEmpty(text) Then Return Me
			Return Equal(column, text)
		End Function

		' An empty or Nothing text puts no condition on the column.
		Public Function Contains(column As String, text As String) As SqlCondition
			If Not String.IsNullOrEmpty(text) Then
				m_Conditions.Add("strpos(" & Quote(column) & ", " & Bind(text) & ") > 0")
			End If
			Return Me
		End Function

		' The column's date lies from the first date to the last, both included.
		Public Function Between(column As String, first As Date, last As Date) As SqlCondition
			m_Conditions.Add(Quote(column) & " BETWEEN " & Bind(first) & " AND " & Bind(last))
			Return Me
		End Function

		' A caller's own SQL condition, taken as it stands; an empty or Nothing one adds nothing.
		Public Function Filter(sql As String) As SqlCondition
			If Not String.IsNullOrEmpty(sql) Then m_Conditions.Add("(" & sql & ")")
			Return Me
		End Function

		Public Overrides Function ToString() As String
			If m_Conditions.Count = 0 Then Return ""
			Return " WHERE " & String.Join(" AND ", m_Conditions)
		End Function

		' Makes the command that runs the SQL with the values held here; dates go as dates.
		Public Function CreateCommand(sql As String, connection As NpgsqlConnection) As NpgsqlCommand
			Dim command As New NpgsqlCommand(sql, connection)
			For i As Integer = 0 To m_Values.Count - 1
				Dim parameter As NpgsqlParameter = command.Parameters.AddWithValue("p" & i, m_Values(i))
				If TypeOf m_Values(i) Is Date Then parameter.DbType = DbType.Date
			Next
			Return command
		End Function
	End Class
End Namespace
