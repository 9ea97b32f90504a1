' The tests share one database, the one that db/setup.sh made, so they run one at a time and
' each empties the tables it counts on.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Saves and removes records through the library's own wrappers and collections.
''' </summary>
Friend Module Records

	Public Sub EmptyTables()
		Dim samples As New SampleCollection()
		samples.Fill()
		samples.Clear()
		samples.Update()
		Dim projects As New ProjectCollection()
		projects.Fill()
		projects.Clear()
		projects.Update()
		Dim users As New UserCollection()
		users.Fill()
		users.Clear()
		users.Update()
	End Sub

	Public Function SaveProject(projectNo As String, projectName As String, Optional isActive As Boolean = True) As Project
		Dim project As New Project() With {.ProjectNo = projectNo, .ProjectName = projectName, .ProjectDate = New Date(2026, 3, 1), .ProjectIsActive = isActive}
		project.Update()
		Return project
	End Function

	Public Function SaveUser(userNo As String, userName As String, Optional isActive As Boolean = True) As User
		Dim user As New User() With {.UserNo = userNo, .UserName = userName, .UserPassword = "secret", .UserIsActive = isActive}
		user.Update()
		Return user
	End Function

	' Leaves the optional fields unset.
	Public Function SaveSample(sampleNo As String, sampleName As String, project As Project, user As User, sampleDate As Date, Optional location As String = "Shelf 1") As Sample
		Dim sample As New Sample() With {.SampleNo = sampleNo, .SampleName = sampleName, .SampleBarCode = "B" & sampleNo, .SampleDate = sampleDate,
			.SampleLocation = location, .ProjectID = project.ProjectID, .UserID = user.UserID}
		sample.Update()
		Return sample
	End Function

	' Adds two new rows through the list interface, checks that Clear leaves none, and gives the
	' index that Add returned for the second.
	Public Function AddTwoThenClear(list As IList, newItem As Func(Of Object)) As Integer
		list.Add(newItem())
		Dim index As Integer = list.Add(newItem())
		list.Clear()
		Assert.Equal(0, list.Count)
		Return index
	End Function
End Module
