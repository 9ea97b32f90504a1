Namespace SampleTrackingSystemDK
	''' <summary>
	''' Searches the view vwProject for the projects: ProjectNo and ProjectName contain the given texts,
	''' ProjectIsActive equals the flag. A Filter that is not empty is one more SQL condition, joined to
	''' the search with AND.
	''' </summary>
	Public Interface IvwProjectDataAdapter
		''' <summary>
		''' Kept on the adapter instance and read each time a search is built. A value set once
		''' therefore applies to every later Fill, FillPage and GetRecordCount on that instance
		''' until it is changed.
		''' </summary>
		Property Filter() As String
		Function Fill(dataSet As vwProjectDataSet, strProjectNo As String, strProjectName As String, blnIsActive As Boolean) As Integer
		Function FillPage(dataSet As vwProjectDataSet, strProjectNo As String, strProjectName As String, blnIsActive As Boolean, startRow As Integer, maxRows As Integer) As Integer
		Function GetRecordCount(strProjectNo As String, strProjectName As String, blnIsActive As Boolean) As Integer
	End Interface

	''' <summary>
	''' Friend, so code outside the assembly reaches it only through IvwProjectDataAdapter.
	''' </summary>
	Friend Class vwProjectDataAdapter
		Inherits PostgresDataAdapter
		Implements IvwProjectDataAdapter

		Public Sub New(connectionString As String)
			' Passes the base the view name vwProject, the source that every search here reads.
			MyBase.New(connectionString, "vwProject")
		End Sub

		Public Property Filter() As String Implements IvwProjectDataAdapter.Filter

		Private Function Search(strProjectNo As String, strProjectName As String, blnIsActive As Boolean) As SqlCondition
			' Built fresh on each call and takes the Filter value current at that moment. Both
			' text conditions must hold together: with strProjectNo "12", a ProjectNo of "P-1203"
			' passes, but the row still needs ProjectName to contain strProjectName.
			Return New SqlCondition().Contains("ProjectNo", strProjectNo).Contains("ProjectName", strProjectName).Equal("ProjectIsActive", blnIsActive).Filter(Filter)
		End Function

		Public Function Fill(dataSet As vwProjectDataSet, strProjectNo As String, strProjectName As String, blnIsActive As Boolean) As Integer Implements IvwProjectDataAdapter.Fill
			' Loads into the Project table, the only table that vwProjectDataSet holds.
			Return FillWhere(dataSet.Project, Search(strProjectNo, strProjectName, blnIsActive))
		End Function

		Public Function FillPage(dataSet As vwProjectDataSet, strProjectNo As String, strProjectName As String, blnIsActive As Boolean, startRow As Integer, maxRows As Integer) As Integer Implements IvwProjectDataAdapter.FillPage
			' Uses the same Search as GetRecordCount, so a page total computed from that count
			' fits the pages loaded here.
			Return FillPageWhere(dataSet.Project, Search(strProjectNo, strProjectName, blnIsActive), startRow, maxRows)
		End Function

		Public Function GetRecordCount(strProjectNo As String, strProjectName As String, blnIsActive As Boolean) As Integer Implements IvwProjectDataAdapter.GetRecordCount
			Return CountWhere(Search(strProjectNo, strProjectName, blnIsActive))
		End Function
	End Class
End Namespace
