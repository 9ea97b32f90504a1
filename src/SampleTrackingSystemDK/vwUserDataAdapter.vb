Namespace SampleTrackingSystemDK
	''' <summary>
	''' Searches the view vwUser for the users: UserName and UserNo contain the given texts,
	''' UserIsActive equals the flag. A Filter that is not empty is one more SQL condition, joined to
	''' the search with AND.
	''' </summary>
	Public Interface IvwUserDataAdapter
		''' <summary>
		''' vwUserCollection assigns Filter just before each Fill, FillPage or GetRecordCount call,
		''' because the value stays on the adapter between calls.
		''' </summary>
		Property Filter() As String
		Function Fill(dataSet As vwUserDataSet, strUserName As String, strUserNo As String, blnUserIsActive As Boolean) As Integer
		Function FillPage(dataSet As vwUserDataSet, strUserName As String, strUserNo As String, blnUserIsActive As Boolean, startRow As Integer, maxRows As Integer) As Integer
		Function GetRecordCount(strUserName As String, strUserNo As String, blnUserIsActive As Boolean) As Integer
	End Interface

	''' <summary>
	''' Friend, so code outside the assembly reaches it only as IvwUserDataAdapter. vwUserCollection
	''' gets it from DataAdapterFactoryProxy.Instance.
	''' </summary>
	Friend Class vwUserDataAdapter
		Inherits PostgresDataAdapter
		Implements IvwUserDataAdapter

		Public Sub New(connectionString As String)
			' Passes the view name vwUser to the base class, along with the connection string.
			MyBase.New(connectionString, "vwUser")
		End Sub

		Public Property Filter() As String Implements IvwUserDataAdapter.Filter

		''' <summary>
		''' Fill, FillPage and GetRecordCount all build their WHERE clause here. This keeps the
		''' count and the pages over the same rows. The UserIsActive condition is added on every
		''' call with the flag given.
		''' </summary>
		Private Function Search(strUserName As String, strUserNo As String, blnUserIsActive As Boolean) As SqlCondition
			Return New SqlCondition().Contains("UserName", strUserName).Contains("UserNo", strUserNo).Equal("UserIsActive", blnUserIsActive).Filter(Filter)
		End Function

		Public Function Fill(dataSet As vwUserDataSet, strUserName As String, strUserNo As String, blnUserIsActive As Boolean) As Integer Implements IvwUserDataAdapter.Fill
			' Loads the matches into the User table of the dataset passed in. FillWhere's result
			' is returned unchanged.
			Return FillWhere(dataSet.User, Search(strUserName, strUserNo, blnUserIsActive))
		End Function

		Public Function FillPage(dataSet As vwUserDataSet, strUserName As String, strUserNo As String, blnUserIsActive As Boolean, startRow As Integer, maxRows As Integer) As Integer Implements IvwUserDataAdapter.FillPage
			' startRow and maxRows pass through unchanged. For example, 45 matches with maxRows 20
			' give pages at startRow 0, 20 and 40, and the last page holds 5 rows.
			Return FillPageWhere(dataSet.User, Search(strUserName, strUserNo, blnUserIsActive), startRow, maxRows)
		End Function

		Public Function GetRecordCount(strUserName As String, strUserNo As String, blnUserIsActive As Boolean) As Integer Implements IvwUserDataAdapter.GetRecordCount
			' Counts with the same condition the pages use, so this total tells how many pages
			' exist.
			Return CountWhere(Search(strUserName, strUserNo, blnUserIsActive))
		End Function
	End Class
End Namespace
