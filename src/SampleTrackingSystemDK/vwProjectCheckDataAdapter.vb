Namespace SampleTrackingSystemDK
	''' <summary>
	''' Searches the view vwProjectCheck for the projects whose ProjectNo equals the given number and
	''' whose ProjectIsActive equals the flag. A Filter that is not empty is one more SQL condition,
	''' joined to the search with AND.
	''' </summary>
	Public Interface IvwProjectCheckDataAdapter
		Property Filter() As String
		Function Fill(dataSet As vwProjectCheckDataSet, strProjectNo As String, blnIsActive As Boolean) As Integer
		Function FillPage(dataSet As vwProjectCheckDataSet, strProjectNo As String, blnIsActive As Boolean, startRow As Integer, maxRows As Integer) As Integer
		Function GetRecordCount(strProjectNo As String, blnIsActive As Boolean) As Integer
	End Interface

	Friend Class vwProjectCheckDataAdapter
		Inherits PostgresDataAdapter
		Implements IvwProjectCheckDataAdapter

		Public Sub New(connectionString As String)
			MyBase.New(connectionString, "vwProjectCheck")
		End Sub

		Public Property Filter() As String Implements IvwProjectCheckDataAdapter.Filter

		Private Function Search(strProjectNo As String, blnIsActive As Boolean) As SqlCondition
			Return New SqlCondition().EqualText("ProjectNo", strProjectNo).Equal("ProjectIsActive", blnIsActive).Filter(Filter)
		End Function

		Public Function Fill(dataSet As vwProjectCheckDataSet, strProjectNo As String, blnIsActive As Boolean) As Integer Implements IvwProjectCheckDataAdapter.Fill
			Return FillWhere(dataSet.Project, Search(strProjectNo, blnIsActive))
		End Function

		Public Function FillPage(dataSet As vwProjectCheckDataSet, strProjectNo As String, blnIsActive As Boolean, startRow As Integer, maxRows As Integer) As Integer Implements IvwProjectCheckDataAdapter.FillPage
			Return FillPageWhere(dataSet.Project, Search(strProjectNo, blnIsActive), startRow, maxRows)
		End Function

		Public Function GetRecordCount(strProjectNo As String, blnIsActive As Boolean) As Integer Implements IvwProjectCheckDataAdapter.GetRecordCount
			Return CountWhere(Search(strProjectNo, blnIsActive))
		End Function
	End Class
End Namespace
