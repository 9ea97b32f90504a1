' Defines how the User table is loaded, counted and saved and implements it on the shared
' PostgreSQL base, with the same fill, page, count and update shape as the project adapter. Fills
' add to dataSet.User and clear nothing.
Namespace SampleTrackingSystemDK
	''' <summary>
	''' Loads and saves the "User" table.
	''' </summary>
	Public Interface IUserDataAdapter
		Function Fill(dataSet As UserDataSet, userID As Integer) As Integer
		Function Fill(dataSet As UserDataSet) As Integer
		Function FillPage(dataSet As UserDataSet, startRow As Integer, maxRows As Integer) As Integer
		Function GetRecordCount() As Integer
		Function Update(dataSet As UserDataSet) As Integer
	End Interface

	Friend Class UserDataAdapter
		Inherits PostgresDataAdapter
		Implements IUserDataAdapter

		Public Sub New(connectionString As String)
			' The base quotes this name in every statement, which matters here because USER is a
			' reserved word in PostgreSQL.
			MyBase.New(connectionString, "User")
		End Sub

		Public Function Fill(dataSet As UserDataSet, userID As Integer) As Integer Implements IUserDataAdapter.Fill
			Return FillWhere(dataSet.User, New SqlCondition().Equal("UserID", userID))
		End Function

		Public Function Fill(dataSet As UserDataSet) As Integer Implements IUserDataAdapter.Fill
			Return FillWhere(dataSet.User, New SqlCondition())
		End Function

		''' <summary>
		''' Sorted by UserID first; FillPage(ds, 0, 20) loads the 20 users with the lowest keys.
		''' </summary>
		Public Function FillPage(dataSet As UserDataSet, startRow As Integer, maxRows As Integer) As Integer Implements IUserDataAdapter.FillPage
			Return FillPageWhere(dataSet.User, New SqlCondition(), startRow, maxRows)
		End Function

		Public Function GetRecordCount() As Integer Implements IUserDataAdapter.GetRecordCount
			Return CountWhere(New SqlCondition())
		End Function

		Public Function Update(dataSet As UserDataSet) As Integer Implements IUserDataAdapter.Update
			Return UpdateTable(dataSet.User)
		End Function
	End Class
End Namespace
