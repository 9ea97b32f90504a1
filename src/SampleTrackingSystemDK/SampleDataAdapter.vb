' Defines how the Sample table is loaded, counted and saved, and implements it on the shared
' PostgreSQL base. Each filter comes in three forms, fill all, fill a page and count, built from
' the same SqlCondition so a page and its count cover the same rows. The sample and parent keys
' are Long while the project and user keys are Integer, matching the typed columns of
' SampleDataSet. Fills add to dataSet.Sample and clear nothing.
Namespace SampleTrackingSystemDK
	''' <summary>
	''' Loads and saves the Sample table, all of it or the samples of one parent sample, project or
	''' user.
	''' </summary>
	Public Interface ISampleDataAdapter
		Function Fill(dataSet As SampleDataSet, sampleID As Long) As Integer
		Function Fill(dataSet As SampleDataSet) As Integer
		Function FillPage(dataSet As SampleDataSet, startRow As Integer, maxRows As Integer) As Integer
		Function GetRecordCount() As Integer
		Function FillBySampleParentID(dataSet As SampleDataSet, sampleParentID As Long) As Integer
		Function FillPageBySampleParentID(dataSet As SampleDataSet, sampleParentID As Long, startRow As Integer, maxRows As Integer) As Integer
		Function GetRecordCountBySampleParentID(sampleParentID As Long) As Integer
		Function FillByProjectID(dataSet As SampleDataSet, projectID As Integer) As Integer
		Function FillPageByProjectID(dataSet As SampleDataSet, projectID As Integer, startRow As Integer, maxRows As Integer) As Integer
		Function GetRecordCountByProjectID(projectID As Integer) As Integer
		Function FillByUserID(dataSet As SampleDataSet, userID As Integer) As Integer
		Function FillPageByUserID(dataSet As SampleDataSet, userID As Integer, startRow As Integer, maxRows As Integer) As Integer
		Function GetRecordCountByUserID(userID As Integer) As Integer
		Function Update(dataSet As SampleDataSet) As Integer
	End Interface

	Friend Class SampleDataAdapter
		Inherits PostgresDataAdapter
		Implements ISampleDataAdapter

		Public Sub New(connectionString As String)
			MyBase.New(connectionString, "Sample")
		End Sub

		''' <summary>
		''' Loads the sample with that key and returns 0 when there is none.
		''' </summary>
		Public Function Fill(dataSet As SampleDataSet, sampleID As Long) As Integer Implements ISampleDataAdapter.Fill
			Return FillWhere(dataSet.Sample, New SqlCondition().Equal("SampleID", sampleID))
		End Function

		Public Function Fill(dataSet As SampleDataSet) As Integer Implements ISampleDataAdapter.Fill
			Return FillWhere(dataSet.Sample, New SqlCondition())
		End Function

		''' <summary>
		''' Pages are ordered by SampleID first, the table's first column, so consecutive pages
		''' neither repeat nor skip rows while the table is unchanged.
		''' </summary>
		Public Function FillPage(dataSet As SampleDataSet, startRow As Integer, maxRows As Integer) As Integer Implements ISampleDataAdapter.FillPage
			Return FillPageWhere(dataSet.Sample, New SqlCondition(), startRow, maxRows)
		End Function

		Public Function GetRecordCount() As Integer Implements ISampleDataAdapter.GetRecordCount
			Return CountWhere(New SqlCondition())
		End Function

		''' <summary>
		''' A sample saved through SampleDataSet without a parent set carries 0, the column's
		''' default, so passing 0 loads those samples.
		''' </summary>
		Public Function FillBySampleParentID(dataSet As SampleDataSet, sampleParentID As Long) As Integer Implements ISampleDataAdapter.FillBySampleParentID
			Return FillWhere(dataSet.Sample, New SqlCondition().Equal("SampleParentID", sampleParentID))
		End Function

		Public Function FillPageBySampleParentID(dataSet As SampleDataSet, sampleParentID As Long, startRow As Integer, maxRows As Integer) As Integer Implements ISampleDataAdapter.FillPageBySampleParentID
			Return FillPageWhere(dataSet.Sample, New SqlCondition().Equal("SampleParentID", sampleParentID), startRow, maxRows)
		End Function

		Public Function GetRecordCountBySampleParentID(sampleParentID As Long) As Integer Implements ISampleDataAdapter.GetRecordCountBySampleParentID
			Return CountWhere(New SqlCondition().Equal("SampleParentID", sampleParentID))
		End Function

		Public Function FillByProjectID(dataSet As SampleDataSet, projectID As Integer) As Integer Implements ISampleDataAdapter.FillByProjectID
			Return FillWhere(dataSet.Sample, New SqlCondition().Equal("ProjectID", projectID))
		End Function

		Public Function FillPageByProjectID(dataSet As SampleDataSet, projectID As Integer, startRow As Integer, maxRows As Integer) As Integer Implements ISampleDataAdapter.FillPageByProjectID
			Return FillPageWhere(dataSet.Sample, New SqlCondition().Equal("ProjectID", projectID), startRow, maxRows)
		End Function

		''' <summary>
		''' Counts the same rows FillByProjectID loads, which lets a caller work out the number of
		''' pages: 45 samples at 10 a page make 5 pages.
		''' </summary>
		Public Function GetRecordCountByProjectID(projectID As Integer) As Integer Implements ISampleDataAdapter.GetRecordCountByProjectID
			Return CountWhere(New SqlCondition().Equal("ProjectID", projectID))
		End Function

		''' <summary>
		''' Same condition shape as the project filters, on the sample's UserID.
		''' </summary>
		Public Function FillByUserID(dataSet As SampleDataSet, userID As Integer) As Integer Implements ISampleDataAdapter.FillByUserID
			Return FillWhere(dataSet.Sample, New SqlCondition().Equal("UserID", userID))
		End Function

		Public Function FillPageByUserID(dataSet As SampleDataSet, userID As Integer, startRow As Integer, maxRows As Integer) As Integer Implements ISampleDataAdapter.FillPageByUserID
			Return FillPageWhere(dataSet.Sample, New SqlCondition().Equal("UserID", userID), startRow, maxRows)
		End Function

		Public Function GetRecordCountByUserID(userID As Integer) As Integer Implements ISampleDataAdapter.GetRecordCountByUserID
			Return CountWhere(New SqlCondition().Equal("UserID", userID))
		End Function

		''' <summary>
		''' Writes every non-key column of each new or changed row, the inserted rows taking their
		''' generated SampleID from the database; deleted rows are removed by the SampleID they were
		''' loaded with.
		''' </summary>
		Public Function Update(dataSet As SampleDataSet) As Integer Implements ISampleDataAdapter.Update
			Return UpdateTable(dataSet.Sample)
		End Function
	End Class
End Namespace
