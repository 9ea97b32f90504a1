Namespace SampleTrackingSystemDK
	''' <summary>
	''' Searches the view vwSample for the samples with their project's name: SampleNo, SampleName,
	''' ProjectName and SampleLocation contain the given texts, SampleDate lies from the start date to
	''' the end date, both included. A Filter that is not empty is one more SQL condition, joined to
	''' the search with AND.
	''' </summary>
	Public Interface IvwSampleDataAdapter
		''' <summary>
		''' Kept on the adapter instance and read each time Search runs, so it affects every later
		''' call on that instance until it is changed.
		''' </summary>
		Property Filter() As String
		Function Fill(dataSet As vwSampleDataSet, strSampleNo As String, strSampleName As String, strProjectName As String, strSampleLocation As String, dtStartDate As Date, dtEndDate As Date) As Integer
		Function FillPage(dataSet As vwSampleDataSet, strSampleNo As String, strSampleName As String, strProjectName As String, strSampleLocation As String, dtStartDate As Date, dtEndDate As Date, startRow As Integer, maxRows As Integer) As Integer
		Function GetRecordCount(strSampleNo As String, strSampleName As String, strProjectName As String, strSampleLocation As String, dtStartDate As Date, dtEndDate As Date) As Integer
	End Interface

	''' <summary>
	''' Friend, so callers outside the assembly use it only through IvwSampleDataAdapter.
	''' </summary>
	Friend Class vwSampleDataAdapter
		Inherits PostgresDataAdapter
		Implements IvwSampleDataAdapter

		Public Sub New(connectionString As String)
			' Passes the base the view name vwSample, the source every search here reads.
			MyBase.New(connectionString, "vwSample")
		End Sub

		Public Property Filter() As String Implements IvwSampleDataAdapter.Filter

		Private Function Search(strSampleNo As String, strSampleName As String, strProjectName As String, strSampleLocation As String, dtStartDate As Date, dtEndDate As Date) As SqlCondition
			' All five conditions must hold at once, and Filter is added after them. Both date
			' bounds are included, so a start date later than the end date leaves no date that can
			' pass, and the search returns no rows.
			Return New SqlCondition().Contains("SampleNo", strSampleNo).Contains("SampleName", strSampleName).Contains("ProjectName", strProjectName) _
				.Contains("SampleLocation", strSampleLocation).Between("SampleDate", dtStartDate, dtEndDate).Filter(Filter)
		End Function

		Public Function Fill(dataSet As vwSampleDataSet, strSampleNo As String, strSampleName As String, strProjectName As String, strSampleLocation As String, dtStartDate As Date, dtEndDate As Date) As Integer Implements IvwSampleDataAdapter.Fill
			' Loads into the dataset's Sample table, using the conditions Search built for this
			' call.
			Return FillWhere(dataSet.Sample, Search(strSampleNo, strSampleName, strProjectName, strSampleLocation, dtStartDate, dtEndDate))
		End Function

		Public Function FillPage(dataSet As vwSampleDataSet, strSampleNo As String, strSampleName As String, strProjectName As String, strSampleLocation As String, dtStartDate As Date, dtEndDate As Date, startRow As Integer, maxRows As Integer) As Integer Implements IvwSampleDataAdapter.FillPage
			' Uses the same Search as GetRecordCount, so a page total computed from that count
			' matches the pages loaded here.
			Return FillPageWhere(dataSet.Sample, Search(strSampleNo, strSampleName, strProjectName, strSampleLocation, dtStartDate, dtEndDate), startRow, maxRows)
		End Function

		Public Function GetRecordCount(strSampleNo As String, strSampleName As String, strProjectName As String, strSampleLocation As String, dtStartDate As Date, dtEndDate As Date) As Integer Implements IvwSampleDataAdapter.GetRecordCount
			' The count uses the Filter in place at this call, so Filter must have the same value
			' as for the Fill or FillPage calls it is meant to match.
			Return CountWhere(Search(strSampleNo, strSampleName, strProjectName, strSampleLocation, dtStartDate, dtEndDate))
		End Function
	End Class
End Namespace
