''' <summary>
''' Uses the data kit as a program would, on the database that db/setup.sh made: saves a project, a
''' user and a few samples, then searches them through the lookup views.
''' </summary>
Module Program

	''' <summary>
	''' Needs a reachable database with the schema in place, since each step below saves or reads
	''' through it.
	''' </summary>
	Sub Main()
		' The number carries the current time to the second, so runs at least a second apart save
		' projects with different numbers.
		Dim project As New Project() With {.ProjectNo = "EX-" & Date.Now.ToString("yyyyMMddHHmmss"), .ProjectName = "River survey",
			.ProjectDate = Date.Today, .ProjectIsActive = True}
		' Runs before the user and samples are built, since their numbers and the samples'
		' ProjectID are taken from project.ProjectID.
		project.Update()
		' For a project whose key is 42 the user number is "U-42".
		Dim user As New User() With {.UserNo = "U-" & project.ProjectID, .UserName = "Ann Lee", .UserPassword = "secret", .UserIsActive = True}
		' Saved before the samples, whose UserID is read from it.
		user.Update()
		Console.WriteLine("Saved project {0} ({1}) and user {2} ({3}).", project.ProjectNo, project.ProjectID, user.UserName, user.UserID)

		' The sample numbers carry the project's key, so every run saves new ones.
		Dim prefix As String = "S-" & project.ProjectID & "-"
		' Indexed by the loop counter i, 0 to 2, so each sample gets its own location.
		Dim locations() As String = {"Shelf 1", "Freezer", "Shelf 2"}
		For i As Integer = 0 To 2
			' For project 42 the loop saves S-42-1, S-42-2 and S-42-3, with bar codes BS-42-1 and
			' so on, dated today, 7 and 14 days ago.
			Dim sample As New Sample() With {.SampleNo = prefix & (i + 1), .SampleName = "Water sample " & (i + 1), .SampleBarCode = "B" & prefix & (i + 1),
				.SampleDate = Date.Today.AddDays(-7 * i), .SampleLocation = locations(i), .ProjectID = project.ProjectID, .UserID = user.UserID}
			sample.Update()
			Console.WriteLine("Saved sample {0} ({1}), dated {2:yyyy-MM-dd}.", sample.SampleNo, sample.SampleID, sample.SampleDate)
		Next

		Dim found As New vwSampleCollection()
		' Of the three samples only the first two are dated within the ten days before today, and
		' of those only the first is on a shelf.
		found.Fill(prefix, "Water", "River", "Shelf", Date.Today.AddDays(-10), Date.Today)
		Console.WriteLine("vwSampleCollection: samples {0}*, on a shelf, of the last 10 days: {1}", prefix, found.Count)
		For Each sample As vwSample In found
			Console.WriteLine("  {0} {1} at {2}, {3:yyyy-MM-dd}, project {4}", sample.SampleNo, sample.SampleName, sample.SampleLocation, sample.SampleDate, sample.ProjectName)
		Next

		Dim ofProject As New vwSampleByProjectIDCollection()
		ofProject.Fill(project.ProjectID)
		Console.WriteLine("vwSampleByProjectIDCollection: samples of project {0}: {1}", project.ProjectID, ofProject.Count)
		For Each sample As vwSampleByProjectID In ofProject
			Console.WriteLine("  {0} {1} at {2}", sample.SampleNo, sample.SampleName, sample.SampleLocation)
		Next

		Dim projects As New ProjectCollection()
		' Asks for five projects from row 0; projects saved by earlier runs count too, so the
		' total printed can exceed five.
		projects.FillPage(0, 5)
		Console.WriteLine("ProjectCollection: first page of 5, of {0} projects:", projects.GetRecordCount())
		For Each listed As Project In projects
			Console.WriteLine("  {0} {1} {2}", listed.ProjectID, listed.ProjectNo, listed.ProjectName)
		Next

		Dim check As New vwSampleCheckCollection()
		' Sample number 1 was saved above, while 9 never is, since the loop stops at 3.
		Console.WriteLine("vwSampleCheckCollection: {0}1 is taken: {1}", prefix, check.Fill(prefix & "1") > 0)
		Console.WriteLine("vwSampleCheckCollection: {0}9 is taken: {1}", prefix, check.Fill(prefix & "9") > 0)
	End Sub
End Module
