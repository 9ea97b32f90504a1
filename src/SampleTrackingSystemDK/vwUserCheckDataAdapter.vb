Namespace SampleTrackingSystemDK
	''' <summary>
	''' Searches the view vwUserCheck for the users whose UserNo equals the given number and whose
	''' UserIsActive equals the flag. A Filter that is not empty is one more SQL condition, joined to
	''' the search with AND.
	''' </summary>
	Public Interface IvwUserCheckDataAdapter
		Property Filter() As String
		Function Fill(dataSet As vwUserCheckDataSet, strUserNo As String, blnUserIsActive As Boolean) As Integer
		Function FillPage(dataSet As vwUserCheckDataSet, strUserNo As String, blnUserIsActive As Boolean, startRow As Integer, maxRows As Integer) As Integer
		Function GetRecordCount(strUserNo As String, blnUserIsActive As Boolean) As Integer
	End Interface

	Friend Class vwUserCheckDataAdapter
		Inherits PostgresDataAdapter
		Implements IvwUserCheckDataAdapter

		Public Sub New(connectionString As String)
			MyBase.New(connectionString, "vwUserCheck")
		End Sub

		Public Property Filter() As String Implements IvwUserCheckDataAdapter.Filter

		Private Function Search(strUserNo As String, blnUserIsActive As Boolean) As SqlCondition
			Return New SqlCondition().EqualText("UserNo", strUserNo).Equal("UserIsActive", blnUserIsActive).Filter(Filter)
		End Function

		Public Function Fill(dataSet As vwUserCheckDataSet, strUserNo As String, blnUserIsActive As Boolean) As Integer Implements IvwUserCheckDataAdapter.Fill
			Return FillWhere(dataSet.User, Search(strUserNo, blnUserIsActive))
		End Function

		Public Function FillPage(dataSet As vwUserCheckDataSet, strUserNo As String, blnUserIsActive As Boolean, startRow As Integer, maxRows As Integer) As Integer Implements IvwUserCheckDataAdapter.FillPage
			Return FillPageWhere(dataSet.User, Search(strUserNo, blnUserIsActive), startRow, maxRows)
		End Function

		Public Function GetRecordCount(strUserNo As String, blnUserIsActive As Boolean) As Integer Implements IvwUserCheckDataAdapter.GetRecordCount
			Return CountWhere(Search(strUserNo, blnUserIsActive))
		End Function
	End Class
End Namespace
