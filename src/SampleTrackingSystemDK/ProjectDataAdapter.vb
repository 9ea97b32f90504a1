' Defines how the Project table is loaded, counted and saved, and implements it on the shared
' PostgreSQL base, which builds its SQL from the typed table's columns. Fills add rows to
' dataSet.Project and clear nothing.
Namespace SampleTrackingSystemDK
	''' <summary>
	''' Loads and saves the Project table.
	''' </summary>
	Public Interface IProjectDataAdapter
		Function Fill(dataSet As ProjectDataSet, projectID As Integer) As Integer
		Function Fill(dataSet As ProjectDataSet) As Integer
		Function FillPage(dataSet As ProjectDataSet, startRow As Integer, maxRows As Integer) As Integer
		Function GetRecordCount() As Integer
		Function Update(dataSet As ProjectDataSet) As Integer
	End Interface

	Friend Class ProjectDataAdapter
		Inherits PostgresDataAdapter
		Implements IProjectDataAdapter

		Public Sub New(connectionString As String)
			MyBase.New(connectionString, "Project")
		End Sub

		''' <summary>
		''' Returns 0 when no project has that key.
		''' </summary>
		Public Function Fill(dataSet As ProjectDataSet, projectID As Integer) As Integer Implements IProjectDataAdapter.Fill
			Return FillWhere(dataSet.Project, New SqlCondition().Equal("ProjectID", projectID))
		End Function

		Public Function Fill(dataSet As ProjectDataSet) As Integer Implements IProjectDataAdapter.Fill
			Return FillWhere(dataSet.Project, New SqlCondition())
		End Function

		Public Function FillPage(dataSet As ProjectDataSet, startRow As Integer, maxRows As Integer) As Integer Implements IProjectDataAdapter.FillPage
			Return FillPageWhere(dataSet.Project, New SqlCondition(), startRow, maxRows)
		End Function

		''' <summary>
		''' Counts every row of the table, whatever page was filled.
		''' </summary>
		Public Function GetRecordCount() As Integer Implements IProjectDataAdapter.GetRecordCount
			Return CountWhere(New SqlCondition())
		End Function

		''' <summary>
		''' New rows are inserted and take their generated ProjectID back through RETURNING, changed
		''' ones are updated and deleted ones removed by their original key; returns the number of
		''' rows saved.
		''' </summary>
		Public Function Update(dataSet As ProjectDataSet) As Integer Implements IProjectDataAdapter.Update
			Return UpdateTable(dataSet.Project)
		End Function
	End Class
End Namespace
