Namespace SampleTrackingSystemDK
	''' <summary>
	''' Searches the view vwSampleByProjectID for the samples of one project, with its name. A Filter
	''' that is not empty is one more SQL condition, joined to the search with AND.
	''' </summary>
	Public Interface IvwSampleByProjectIDDataAdapter
		''' <summary>
		''' Kept on the adapter instance and read each time Search runs, so it applies to every
		''' later call on that instance until it is changed.
		''' </summary>
		Property Filter() As String
		Function Fill(dataSet As vwSampleByProjectIDDataSet, intProjectID As Integer) As Integer
		Function FillPage(dataSet As vwSampleByProjectIDDataSet, intProjectID As Integer, startRow As Integer, maxRows As Integer) As Integer
		Function GetRecordCount(intProjectID As Integer) As Integer
	End Interface

	''' <summary>
	''' Friend, so callers outside the assembly use it through IvwSampleByProjectIDDataAdapter.
	''' </summary>
	Friend Class vwSampleByProjectIDDataAdapter
		Inherits PostgresDataAdapter
		Implements IvwSampleByProjectIDDataAdapter

		Public Sub New(connectionString As String)
			MyBase.New(connectionString, "vwSampleByProjectID")
		End Sub

		Public Property Filter() As String Implements IvwSampleByProjectIDDataAdapter.Filter

		Private Function Search(intProjectID As Integer) As SqlCondition
			' The only condition of its own is ProjectID equality. With intProjectID 7, only rows
			' whose ProjectID is 7 load, further narrowed by Filter when it is set.
			Return New SqlCondition().Equal("ProjectID", intProjectID).Filter(Filter)
		End Function

		Public Function Fill(dataSet As vwSampleByProjectIDDataSet, intProjectID As Integer) As Integer Implements IvwSampleByProjectIDDataAdapter.Fill
			' Loads into the dataset's Sample table.
			Return FillWhere(dataSet.Sample, Search(intProjectID))
		End Function

		Public Function FillPage(dataSet As vwSampleByProjectIDDataSet, intProjectID As Integer, startRow As Integer, maxRows As Integer) As Integer Implements IvwSampleByProjectIDDataAdapter.FillPage
			Return FillPageWhere(dataSet.Sample, Search(intProjectID), startRow, maxRows)
		End Function

		Public Function GetRecordCount(intProjectID As Integer) As Integer Implements IvwSampleByProjectIDDataAdapter.GetRecordCount
			' Uses the same Search as Fill and FillPage, so the count matches the rows those calls
			' load.
			Return CountWhere(Search(intProjectID))
		End Function
	End Class
End Namespace
