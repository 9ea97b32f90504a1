Namespace SampleTrackingSystemDK
	''' <summary>
	''' Searches the view vwSampleCheck for the samples whose SampleNo equals the given number, with
	''' their project's name. A Filter that is not empty is one more SQL condition, joined to the search
	''' with AND.
	''' </summary>
	Public Interface IvwSampleCheckDataAdapter
		Property Filter() As String
		Function Fill(dataSet As vwSampleCheckDataSet, strSampleNo As String) As Integer
		Function FillPage(dataSet As vwSampleCheckDataSet, strSampleNo As String, startRow As Integer, maxRows As Integer) As Integer
		Function GetRecordCount(strSampleNo As String) As Integer
	End Interface

	Friend Class vwSampleCheckDataAdapter
		Inherits PostgresDataAdapter
		Implements IvwSampleCheckDataAdapter

		Public Sub New(connectionString As String)
			MyBase.New(connectionString, "vwSampleCheck")
		End Sub

		Public Property Filter() As String Implements IvwSampleCheckDataAdapter.Filter

		Private Function Search(strSampleNo As String) As SqlCondition
			Return New SqlCondition().EqualText("SampleNo", strSampleNo).Filter(Filter)
		End Function

		Public Function Fill(dataSet As vwSampleCheckDataSet, strSampleNo As String) As Integer Implements IvwSampleCheckDataAdapter.Fill
			Return FillWhere(dataSet.Sample, Search(strSampleNo))
		End Function

		Public Function FillPage(dataSet As vwSampleCheckDataSet, strSampleNo As String, startRow As Integer, maxRows As Integer) As Integer Implements IvwSampleCheckDataAdapter.FillPage
			Return FillPageWhere(dataSet.Sample, Search(strSampleNo), startRow, maxRows)
		End Function

		Public Function GetRecordCount(strSampleNo As String) As Integer Implements IvwSampleCheckDataAdapter.GetRecordCount
			Return CountWhere(Search(strSampleNo))
		End Function
	End Class
End Namespace
