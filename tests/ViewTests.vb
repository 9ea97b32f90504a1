''' <summary>
''' The lookup views searched through their collections, on records saved through Project, User
''' and Sample.
''' </summary>
Public Class ViewTests

	''' <summary>
	''' xUnit builds a new ViewTests for each test, so each test starts with empty tables.
	''' </summary>
	Public Sub New()
		EmptyTables()
	End Sub

	<Fact>
	Public Sub ProjectSearchMatchesTextsAndFlagPagesAndFilters()
		SaveProject("P-100", "Soil survey")
		SaveProject("P-200", "Soil depth")
		SaveProject("P-300", "Water")
		SaveProject("P-400", "Soil archive", False)

		' "P-" matches every number, and "Soil" matches three names, but P-400 was saved inactive,
		' which leaves P-100 and P-200.
		Assert.Equal(2, New vwProjectCollection().Fill("P-", "Soil", True))
		' Both an empty string and Nothing add no text condition, so the count is the three active
		' projects out of four.
		Assert.Equal(3, New vwProjectCollection().Fill("", Nothing, True))
		Assert.Equal(1, New vwProjectCollection().Fill("P-4", "", False))

		Dim page As New vwProjectCollection()
		Assert.Equal(2, page.GetRecordCount("", "Soil", True))
		' Starting at row 1 over the two active Soil matches leaves one row, and that row is
		' P-200.
		Assert.Equal(1, page.FillPage("", "Soil", True, 1, 5))
		Assert.Equal("P-200", page(0).ProjectNo)

		' Filter is an extra condition written with double-quoted column names. Dropping P-100
		' leaves Soil depth as the only match.
		Dim filtered As New vwProjectCollection() With {.Filter = """ProjectNo"" <> 'P-100'"}
		Assert.Equal(1, filtered.Fill("", "Soil", True))
		Assert.Equal("Soil depth", filtered(0).ProjectName)
	End Sub

	<Fact>
	Public Sub ProjectNumberCheckFindsATakenNumberOnly()
		SaveProject("P-100", "Soil")

		Dim taken As New vwProjectCheckCollection()
		Assert.Equal(1, taken.Fill("P-100", True))
		Assert.Equal("Soil", taken(0).ProjectName)
		' "P-10" finds nothing although it begins "P-100", so the check matches the whole number.
		Assert.Equal(0, New vwProjectCheckCollection().Fill("P-10", True))
		' The only P-100 is active, so asking with False counts nothing. The flag must match as
		' well as the number.
		Assert.Equal(0, New vwProjectCheckCollection().GetRecordCount("P-100", False))
	End Sub

	<Fact>
	Public Sub SampleSearchKeepsTheDateRangeWithBothEnds()
		Dim soil As Project = SaveProject("P-1", "Soil")
		Dim water As Project = SaveProject("P-2", "Water")
		Dim ann As User = SaveUser("U-1", "Ann")
		SaveSample("S-1", "Core", soil, ann, New Date(2026, 3, 1))
		SaveSample("S-2", "Core", soil, ann, New Date(2026, 3, 31))
		SaveSample("S-3", "Core", soil, ann, New Date(2026, 4, 1))
		SaveSample("S-4", "Core", water, ann, New Date(2026, 3, 15))
		SaveSample("S-5", "Jar", soil, ann, New Date(2026, 3, 15), "Freezer")

		Dim march As New vwSampleCollection()
		' Both ends of the range are kept. S-1 on 3/1 and S-2 on 3/31 match, S-3 falls in April,
		' S-4 belongs to water, and S-5 is in the Freezer.
		Assert.Equal(2, march.Fill("S-", "Core", "Soil", "Shelf", New Date(2026, 3, 1), New Date(2026, 3, 31)))
		Assert.Equal("S-1", march(0).SampleNo)
		Assert.Equal("S-2", march(1).SampleNo)
		Assert.Equal("Soil", march(1).ProjectName)
		' With empty texts, every sample dated in March counts: S-1, S-2, S-4 and S-5.
		Assert.Equal(4, New vwSampleCollection().GetRecordCount("", "", "", "", New Date(2026, 3, 1), New Date(2026, 3, 31)))
		' The range now reaches 4/1, but only S-5 is in the Freezer; S-3 is on Shelf 1.
		Assert.Equal(1, New vwSampleCollection().Fill("", "", "", "Freezer", New Date(2026, 3, 1), New Date(2026, 4, 1)))

		' The count and the pages both apply the Filter.
		Dim filtered As New vwSampleCollection() With {.Filter = """SampleNo"" <> 'S-1'"}
		' The filter removes S-1 from the four March samples, leaving 3.
		Assert.Equal(3, filtered.GetRecordCount("", "", "", "", New Date(2026, 3, 1), New Date(2026, 3, 31)))
		Assert.Equal(3, filtered.Fill("", "", "", "", New Date(2026, 3, 1), New Date(2026, 3, 31)))
	End Sub

	<Fact>
	Public Sub SamplesOfOneProjectLeaveOutOtherProjects()
		Dim soil As Project = SaveProject("P-1", "Soil")
		Dim water As Project = SaveProject("P-2", "Water")
		Dim ann As User = SaveUser("U-1", "Ann")
		SaveSample("S-1", "Core", soil, ann, New Date(2026, 3, 1))
		SaveSample("S-2", "Slice", soil, ann, New Date(2026, 3, 2))
		SaveSample("S-3", "Jar", water, ann, New Date(2026, 3, 3))

		Dim samples As New vwSampleByProjectIDCollection()
		Assert.Equal(2, samples.GetRecordCount(soil.ProjectID))
		Assert.Equal(2, samples.Fill(soil.ProjectID))
		Assert.All(samples.Cast(Of vwSampleByProjectID)(), Sub(s) Assert.Equal("Soil", s.ProjectName))
		' Soil has two samples, so a page starting at row 1 holds one.
		Assert.Equal(1, New vwSampleByProjectIDCollection().FillPage(soil.ProjectID, 1, 5))
	End Sub

	<Fact>
	Public Sub SampleNumberCheckFindsATakenNumberOnly()
		SaveSample("S-1", "Core", SaveProject("P-1", "Soil"), SaveUser("U-1", "Ann"), New Date(2026, 3, 1))

		Dim taken As New vwSampleCheckCollection()
		Assert.Equal(1, taken.Fill("S-1"))
		Assert.Equal("Soil", taken(0).ProjectName)
		Assert.Equal(0, New vwSampleCheckCollection().GetRecordCount("S-2"))
	End Sub

	<Fact>
	Public Sub UserSearchLeavesOutInactiveUsers()
		SaveUser("U-1", "Ann Lee")
		SaveUser("U-2", "Ann Roe", False)
		SaveUser("U-3", "Bob Lee")

		Dim active As New vwUserCollection()
		' Both Anns match the name, but Ann Roe is inactive.
		Assert.Equal(1, active.Fill("Ann", "", True))
		Assert.Equal("U-1", active(0).UserNo)
		' Nothing puts no condition on the name, and "U-" matches U-1 and U-3, the two active
		' users.
		Assert.Equal(2, New vwUserCollection().GetRecordCount(Nothing, "U-", True))
		' Ann Lee and Bob Lee match "Lee", so starting at row 1 leaves one.
		Assert.Equal(1, New vwUserCollection().FillPage("Lee", "", True, 1, 5))
	End Sub

	<Fact>
	Public Sub UserNumberCheckFindsATakenNumberOnly()
		SaveUser("U-1", "Ann")
		SaveUser("U-2", "Bob", False)

		Dim taken As New vwUserCheckCollection()
		Assert.Equal(1, taken.Fill("U-1", True))
		Assert.Equal("Ann", taken(0).UserName)
		' U-2 exists but is inactive, so the check with True counts nothing.
		Assert.Equal(0, New vwUserCheckCollection().GetRecordCount("U-2", True))
		Assert.Equal(0, New vwUserCheckCollection().Fill("U-9", True))
	End Sub

	<Fact>
	Public Sub ViewListsGiveTheIndexOfAnAddedRowAndClearRowsNotYetAccepted()
		Dim projects As New vwProjectCollection()
		' Each row comes from the view's own table but is only attached when added. Add returns
		' the zero-based index, so the second add returns 1.
		Assert.Equal(1, AddTwoThenClear(projects, Function() New vwProject(projects.ProjectDataTable.NewProjectRow())))
		Dim projectChecks As New vwProjectCheckCollection()
		AddTwoThenClear(projectChecks, Function() New vwProjectCheck(projectChecks.ProjectDataTable.NewProjectRow()))
		Dim samples As New vwSampleCollection()
		AddTwoThenClear(samples, Function() New vwSample(samples.SampleDataTable.NewSampleRow()))
		Dim projectSamples As New vwSampleByProjectIDCollection()
		Assert.Equal(1, AddTwoThenClear(projectSamples, Function() New vwSampleByProjectID(projectSamples.SampleDataTable.NewSampleRow())))
		Dim sampleChecks As New vwSampleCheckCollection()
		Assert.Equal(1, AddTwoThenClear(sampleChecks, Function() New vwSampleCheck(sampleChecks.SampleDataTable.NewSampleRow())))
		Dim userChecks As New vwUserCheckCollection()
		Assert.Equal(1, AddTwoThenClear(userChecks, Function() New vwUserCheck(userChecks.UserDataTable.NewUserRow())))
	End Sub
End Class
