''' <summary>
''' Projects, users and samples saved, loaded, paged, counted and deleted through the wrappers and
''' collections on the default adapters.
''' </summary>
Public Class TableTests

	''' <summary>
	''' xUnit builds a new TableTests for each test, so this constructor empties the sample, project
	''' and user tables before every test. EmptyTables clears samples before the projects and users
	''' their ProjectID and UserID point to.
	''' </summary>
	Public Sub New()
		EmptyTables()
	End Sub

	<Fact>
	Public Sub ProjectIsSavedLoadedChangedAndDeleted()
		' SaveProject calls Update on a new wrapper, and this test depends on that Update setting
		' ProjectID to a positive key.
		Dim project As Project = SaveProject("P-1", "Soil")
		Assert.True(project.ProjectID > 0)

		Dim loaded As New Project()
		' Filling a fresh wrapper by key makes the asserts read what the database holds rather
		' than the values still set on project.
		loaded.Fill(project.ProjectID)
		Assert.Equal("Soil", loaded.ProjectName)
		Assert.Equal(New Date(2026, 3, 1), loaded.ProjectDate)
		loaded.ProjectName = "Water"
		loaded.Update()

		Dim changed As New Project()
		' A third wrapper is used so the name is read back from the stored row, not from the
		' wrapper that changed it.
		changed.Fill(project.ProjectID)
		Assert.Equal("Water", changed.ProjectName)
		changed.Delete()
		' The constructor emptied the table, so a count of zero means Delete removed the only
		' project.
		Assert.Equal(0, New ProjectCollection().GetRecordCount())
	End Sub

	<Fact>
	Public Sub UserIsSavedLoadedChangedAndDeleted()
		' Saving the user as inactive makes the False read back on UserIsActive prove the flag is
		' stored, since SaveUser would otherwise save True.
		Dim user As User = SaveUser("U-1", "Ann", False)
		Assert.True(user.UserID > 0)

		Dim loaded As New User()
		loaded.Fill(user.UserID)
		Assert.Equal("Ann", loaded.UserName)
		Assert.False(loaded.UserIsActive)
		loaded.UserPassword = "changed"
		loaded.Update()

		Dim changed As New User()
		changed.Fill(user.UserID)
		Assert.Equal("changed", changed.UserPassword)
		changed.Delete()
		Assert.Equal(0, New UserCollection().GetRecordCount())
	End Sub

	<Fact>
	Public Sub SampleIsSavedWithProjectUserAndParentThenChangedAndDeleted()
		Dim project As Project = SaveProject("P-1", "Soil")
		Dim user As User = SaveUser("U-1", "Ann")
		Dim parent As Sample = SaveSample("S-1", "Core", project, user, New Date(2026, 3, 2))
		' The child sets the optional fields that SaveSample leaves unset, including
		' SampleParentID pointing at parent, so the load below checks that each one round-trips.
		Dim child As New Sample() With {.SampleNo = "S-2", .SampleName = "Slice", .SampleBarCode = "B-2", .SampleDate = New Date(2026, 3, 3),
			.SampleLocation = "Freezer", .SampleNotes = "split", .ProjectID = project.ProjectID, .UserID = user.UserID,
			.SampleParentID = parent.SampleID, .SampleCustomField3 = "pH 6", .IsActive = False}
		child.Update()

		Dim loaded As New Sample()
		loaded.Fill(child.SampleID)
		Assert.Equal(parent.SampleID, loaded.SampleParentID)
		Assert.Equal(project.ProjectID, loaded.ProjectID)
		Assert.Equal(user.UserID, loaded.UserID)
		Assert.Equal(New Date(2026, 3, 3), loaded.SampleDate)
		Assert.Equal("pH 6", loaded.SampleCustomField3)
		Assert.False(loaded.IsActive)
		loaded.SampleLocation = "Shelf 2"
		loaded.Update()

		Dim changed As New Sample()
		changed.Fill(child.SampleID)
		Assert.Equal("Shelf 2", changed.SampleLocation)
		changed.Delete()
		' Only the child pointed at parent, so zero by parent key shows the child is gone while
		' the parent is still loadable below.
		Assert.Equal(0, New SampleCollection().GetRecordCountBySampleParentID(parent.SampleID))

		' The parent was saved with its optional fields unset: they read back as the defaults.
		Dim loadedParent As New Sample()
		loadedParent.Fill(parent.SampleID)
		' SampleParentID is compared with a Long zero, so an unset parent key reads back as 0L.
		Assert.Equal(0L, loadedParent.SampleParentID)
		Assert.Equal("", loadedParent.SampleNotes)
		Assert.Equal("", loadedParent.SampleCustomField5)
		Assert.True(loadedParent.IsActive)
	End Sub

	<Fact>
	Public Sub ProjectListIsAddedPagedFoundAndRemoved()
		' Five new rows wait in one table for one Update, which gives each its own key.
		Dim added As New ProjectCollection()
		For i As Integer = 1 To 5
			Dim project As Project = added.NewProject()
			project.ProjectNo = "P-" & i
			project.ProjectName = "Project " & i
			project.ProjectDate = New Date(2026, 3, i)
			added.Add(project)
		Next
		' Update returns the number of rows it wrote, here five inserts.
		Assert.Equal(5, added.Update())
		' Five distinct positive ProjectID values show each added row received its own key after
		' the single Update.
		Assert.Equal(5, (From p As Project In added Select p.ProjectID Where ProjectID > 0 Distinct).Count())

		Dim paged As New ProjectCollection()
		Assert.Equal(5, paged.GetRecordCount())
		' FillPage takes a start row and a page size and appends to the same collection. Over five
		' rows, starts 0, 2 and 4 with size 2 give 2, 2 and 1 rows, so Count reaches 5.
		Assert.Equal(2, paged.FillPage(0, 2))
		Assert.Equal(2, paged.FillPage(2, 2))
		Assert.Equal(1, paged.FillPage(4, 2))
		Assert.Equal(5, paged.Count)
		Assert.Equal("P-5", paged(4).ProjectNo)

		Dim all As New ProjectCollection()
		Assert.Equal(5, all.Fill())
		' added(2) is the third row added, so its key must find "Project 3" in a separately filled
		' collection.
		Assert.Equal("Project 3", all.FindByProjectID(added(2).ProjectID).ProjectName)
		' A key that no row has makes FindByProjectID return Nothing.
		Assert.Null(all.FindByProjectID(-1))
		all.RemoveAt(0)
		' RemoveAt only marks the row. Update then writes that single deletion and returns 1, and
		' the stored count drops from 5 to 4.
		Assert.Equal(1, all.Update())
		Assert.Equal(4, all.GetRecordCount())
	End Sub

	<Fact>
	Public Sub UserListIsAddedPagedFoundAndRemoved()
		Dim added As New UserCollection()
		For i As Integer = 1 To 5
			Dim user As User = added.NewUser()
			user.UserNo = "U-" & i
			user.UserName = "User " & i
			user.UserPassword = "secret"
			added.Add(user)
		Next
		Assert.Equal(5, added.Update())

		Dim paged As New UserCollection()
		Assert.Equal(5, paged.GetRecordCount())
		Assert.Equal(2, paged.FillPage(0, 2))
		Assert.Equal(2, paged.FillPage(2, 2))
		Assert.Equal(1, paged.FillPage(4, 2))
		Assert.Equal("U-5", paged(4).UserNo)

		Dim all As New UserCollection()
		Assert.Equal(5, all.Fill())
		Assert.Equal("User 3", all.FindByUserID(added(2).UserID).UserName)
		all.RemoveAt(0)
		Assert.Equal(1, all.Update())
		Assert.Equal(4, all.GetRecordCount())
	End Sub

	<Fact>
	Public Sub SampleListsAreFilledPagedAndCountedByParentProjectAndUser()
		' The data splits as follows: soil has S-1 to S-4 and water has S-5. Ann owns S-1 and S-5,
		' and Bob owns S-2 to S-4. S-2 to S-4 are children of S-1.
		Dim soil As Project = SaveProject("P-1", "Soil")
		Dim water As Project = SaveProject("P-2", "Water")
		Dim ann As User = SaveUser("U-1", "Ann")
		Dim bob As User = SaveUser("U-2", "Bob")
		Dim parent As Sample = SaveSample("S-1", "Core", soil, ann, New Date(2026, 3, 1))
		For i As Integer = 2 To 4
			Dim child As Sample = SaveSample("S-" & i, "Slice", soil, bob, New Date(2026, 3, i))
			' SaveSample leaves SampleParentID unset, so each child is given its parent and saved
			' by a second Update.
			child.SampleParentID = parent.SampleID
			child.Update()
		Next
		SaveSample("S-5", "Jar", water, ann, New Date(2026, 3, 5))

		Dim all As New SampleCollection()
		Assert.Equal(5, all.GetRecordCount())
		Assert.Equal(5, all.Fill())
		' Starting at row 3 with size 2 over five samples leaves rows 4 and 5, so the page has 2.
		Assert.Equal(2, New SampleCollection().FillPage(3, 2))

		Dim byParent As New SampleCollection()
		Assert.Equal(3, byParent.GetRecordCountBySampleParentID(parent.SampleID))
		Assert.Equal(3, byParent.FillBySampleParentID(parent.SampleID))
		' The parent has three children; starting at 2 leaves 1.
		Assert.Equal(1, New SampleCollection().FillPageBySampleParentID(parent.SampleID, 2, 2))

		Dim byProject As New SampleCollection()
		Assert.Equal(4, byProject.GetRecordCountByProjectID(soil.ProjectID))
		Assert.Equal(4, byProject.FillByProjectID(soil.ProjectID))
		Assert.All(byProject.Cast(Of Sample)(), Sub(s) Assert.Equal(soil.ProjectID, s.ProjectID))
		Assert.Equal(1, New SampleCollection().FillPageByProjectID(water.ProjectID, 0, 2))

		Dim byUser As New SampleCollection()
		Assert.Equal(3, byUser.GetRecordCountByUserID(bob.UserID))
		Assert.Equal(3, byUser.FillByUserID(bob.UserID))
		Dim page As New SampleCollection()
		' Ann owns S-1 and S-5, so a page of size 5 returns both, and the second is S-5.
		Assert.Equal(2, page.FillPageByUserID(ann.UserID, 0, 5))
		Assert.Equal("S-5", page(1).SampleNo)
	End Sub

	<Fact>
	Public Sub WrappersTakenFromAListKeepTheirOwnRows()
		Dim soil As Project = SaveProject("P-1", "Soil")
		Dim ann As User = SaveUser("U-1", "Ann")
		SaveProject("P-2", "Water")
		SaveUser("U-2", "Bob")
		SaveSample("S-1", "Core", soil, ann, New Date(2026, 3, 1))
		SaveSample("S-2", "Jar", soil, ann, New Date(2026, 3, 2))

		' After Update the wrapper of the second row still reads that row, and after Delete a
		' second Delete removes nothing more.
		Dim projects As New ProjectCollection()
		projects.Fill()
		' Index 1 is the second filled row, which is expected to be P-2.
		Dim water As Project = projects(1)
		water.ProjectName = "Lake"
		water.Update()
		Assert.Equal("P-2", water.ProjectNo)
		water.Delete()
		water.Delete()
		' Only P-1 should remain, since the second Delete on the same wrapper must not remove it.
		Assert.Equal(1, projects.GetRecordCount())

		Dim users As New UserCollection()
		users.Fill()
		Dim bob As User = users(1)
		bob.UserName = "Rob"
		bob.Update()
		Assert.Equal("U-2", bob.UserNo)
		bob.Delete()
		bob.Delete()
		Assert.Equal(1, users.GetRecordCount())

		Dim samples As New SampleCollection()
		samples.Fill()
		Dim jar As Sample = samples(1)
		jar.SampleLocation = "Freezer"
		jar.Update()
		Assert.Equal("S-2", jar.SampleNo)
		jar.Delete()
		jar.Delete()
		Assert.Equal(1, samples.GetRecordCount())
	End Sub

	<Fact>
	Public Sub ListsClearRowsNotYetSavedAndCopyOutWrappers()
		Dim projects As New ProjectCollection()
		AddTwoThenClear(projects, Function() projects.NewProject())
		Dim samples As New SampleCollection()
		AddTwoThenClear(samples, Function() samples.NewSample())
		Dim users As New UserCollection()
		AddTwoThenClear(users, Function() users.NewUser())

		Dim user As User = users.NewUser()
		user.UserNo = "U-1"
		users.Add(user)
		' copy(0) declares a one-element array, because the upper bound is 0, which leaves room
		' for exactly the one added user.
		Dim copy(0) As User
		users.CopyTo(copy, 0)
		Assert.Equal("U-1", copy(0).UserNo)
	End Sub
End Class
