Namespace SampleTrackingSystemDK
	''' <summary>
	''' What the PostgreSQL adapters share. Each reads one table or view of db/schema.sql into a
	''' typed table, selecting the columns that the typed table has; the table adapters also save
	''' a typed table back. A fill adds to what the table holds and clears nothing.
	''' </summary>
	Friend MustInherit Class PostgresDataAdapter

		Private ReadOnly m_ConnectionString As String
		Private ReadOnly m_Source As String

		Protected Sub New(connectionString As String, source As String)
			m_ConnectionString = connectionString
			m_Source = SqlCondition.Quote(source)
		End Sub

		' Loads the rows that meet the condition and returns how many it loaded.
		Protected Function FillWhere(table As DataTable, where As SqlCondition) As Integer
			Return Fill(table, where, "")
		End Function

		' Loads maxRows of the rows that meet the condition, from the zero-based row startRow.
		Protected Function FillPageWhere(table As DataTable, where As SqlCondition, startRow As Integer, maxRows As Integer) As Integer
			Return Fill(table, where, " LIMIT " & where.Bind(maxRows) & " OFFSET " & where.Bind(startRow))
		End Function

		Private Function Fill(table As DataTable, where As SqlCondition, page As String) As Integer
			Dim columns As New List(Of String)
			Dim order As New List(Of String)
			For Each column As DataColumn In table.Columns
				Dim name As String = SqlCondition.Quote(column.ColumnName)
				' Npgsql reads a date column as DateOnly, which a Date column of a DataTable refuses.
				columns.Add(If(column.DataType Is GetType(Date), name & "::timestamp AS " & name, name))
				order.Add(CStr(columns.Count))
			Next
			' Ordered by every column from the first, the key where there is one, so pages are stable.
			Dim sql As String = "SELECT " & String.Join(", ", columns) & " FROM " & m_Source & where.ToString() &
				" ORDER BY " & String.Join(", ", order) & page
			Using connection As New NpgsqlConnection(m_ConnectionString), adapter As New NpgsqlDataAdapter(where.CreateCommand(sql, connection))
				Return adapter.Fill(table)
			End Using
		End Function

		Protected Function CountWhere(where As SqlCondition) As Integer
			Using connection As New NpgsqlConnection(m_ConnectionString), command As NpgsqlCommand = where.CreateCommand("SELECT COUNT(*) FROM " & m_Source & where.ToString(), connection)
				connection.Open()
				Return CInt(command.ExecuteScalar())
			End Using
		End Function

		' Inserts the table's new rows, saves its changed ones and deletes its deleted ones, gives
		' each inserted row the key that the database generated, and returns how many rows it saved.
		Protected Function UpdateTable(table As DataTable) As Integer
			Dim key As DataColumn = table.PrimaryKey(0)
			Dim names As New List(Of String)
			Dim values As New List(Of String)
			Dim assignments As New List(Of String)
			Dim parameters As New List(Of DataColumn)
			For Each column As DataColumn In table.Columns
				If column Is key Then Continue For
				names.Add(SqlCondition.Quote(column.ColumnName))
				values.Add("@v" & parameters.Count)
				assignments.Add(names.Last() & " = " & values.Last())
				parameters.Add(column)
			Next
			Dim keyCondition As String = " WHERE " & SqlCondition.Quote(key.ColumnName) & " = @key"
			Using connection As New NpgsqlConnection(m_ConnectionString), adapter As New NpgsqlDataAdapter()
				adapter.InsertCommand = New NpgsqlCommand("INSERT INTO " & m_Source & " (" & String.Join(", ", names) & ") VALUES (" &
					String.Join(", ", values) & ") RETURNING " & SqlCondition.Quote(key.ColumnName), connection)
				adapter.InsertCommand.UpdatedRowSource = UpdateRowSource.FirstReturnedRecord
				adapter.UpdateCommand = New NpgsqlCommand("UPDATE " & m_Source & " SET " & String.Join(", ", assignments) & keyCondition, connection)
				adapter.DeleteCommand = New NpgsqlCommand("DELETE FROM " & m_Source & keyCondition, connection)
				For Each command As NpgsqlCommand In {adapter.InsertCommand, adapter.UpdateCommand}
					For i As Integer = 0 To parameters.Count - 1
						Dim parameter As New NpgsqlParameter() With {.ParameterName = "v" & i, .SourceColumn = parameters(i).ColumnName}
						If parameters(i).DataType Is GetType(Date) Then parameter.DbType = DbType.Date
						command.Parameters.Add(parameter)
					Next
				Next
				For Each command As NpgsqlCommand In {adapter.UpdateCommand, adapter.DeleteCommand}
					command.Parameters.Add(New NpgsqlParameter() With {.ParameterName = "key", .SourceColumn = key.ColumnName, .SourceVersion = DataRowVersion.Original})
				Next
				Return adapter.Update(table)
			End Using
		End Function
	End Class
End Namespace
