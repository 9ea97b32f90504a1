' Builds each adapter the data kit needs, one new instance per call, all on the same connection
' string, so callers never share an adapter. The string is fixed when the factory is created, and
' each adapter opens its own connection only for a single fill, count or update. Only the
' interface types leave this class, since the adapter classes themselves are Friend.
Namespace SampleTrackingSystemDK
	''' <summary>
	''' The default provider: a new PostgreSQL adapter on each call, on the database that the
	''' environment variable SAMPLETRACKING_CONNECTION names, else on the local one that db/setup.sh
	''' creates.
	''' </summary>
	Public Class SimpleDataAdapterFactory
		Implements IDataAdapterFactory

		''' <summary>
		''' Read once, when the factory is constructed, so changing the variable later does not
		''' affect this factory; the local database is used only when the variable is not set.
		''' </summary>
		Private ReadOnly m_ConnectionString As String = If(Environment.GetEnvironmentVariable("SAMPLETRACKING_CONNECTION"),
			"Host=localhost;Database=sampletracking;Username=sampletracking;Password=sampletracking")

		''' <summary>
		''' The adapter holds only the connection string and the quoted table name, so it can be
		''' dropped after use.
		''' </summary>
		Public Function GetProjectDataAdapter() As IProjectDataAdapter Implements IDataAdapterFactory.GetProjectDataAdapter
			Return New ProjectDataAdapter(m_ConnectionString)
		End Function

		Public Function GetSampleDataAdapter() As ISampleDataAdapter Implements IDataAdapterFactory.GetSampleDataAdapter
			Return New SampleDataAdapter(m_ConnectionString)
		End Function

		Public Function GetUserDataAdapter() As IUserDataAdapter Implements IDataAdapterFactory.GetUserDataAdapter
			Return New UserDataAdapter(m_ConnectionString)
		End Function

		Public Function GetvwProjectDataAdapter() As IvwProjectDataAdapter Implements IDataAdapterFactory.GetvwProjectDataAdapter
			Return New vwProjectDataAdapter(m_ConnectionString)
		End Function

		Public Function GetvwProjectCheckDataAdapter() As IvwProjectCheckDataAdapter Implements IDataAdapterFactory.GetvwProjectCheckDataAdapter
			Return New vwProjectCheckDataAdapter(m_ConnectionString)
		End Function

		''' <summary>
		''' View adapters get the same connection string as the table adapters.
		''' </summary>
		Public Function GetvwSampleDataAdapter() As IvwSampleDataAdapter Implements IDataAdapterFactory.GetvwSampleDataAdapter
			Return New vwSampleDataAdapter(m_ConnectionString)
		End Function

		Public Function GetvwSampleByProjectIDDataAdapter() As IvwSampleByProjectIDDataAdapter Implements IDataAdapterFactory.GetvwSampleByProjectIDDataAdapter
			Return New vwSampleByProjectIDDataAdapter(m_ConnectionString)
		End Function

		Public Function GetvwSampleCheckDataAdapter() As IvwSampleCheckDataAdapter Implements IDataAdapterFactory.GetvwSampleCheckDataAdapter
			Return New vwSampleCheckDataAdapter(m_ConnectionString)
		End Function

		Public Function GetvwUserDataAdapter() As IvwUserDataAdapter Implements IDataAdapterFactory.GetvwUserDataAdapter
			Return New vwUserDataAdapter(m_ConnectionString)
		End Function

		Public Function GetvwUserCheckDataAdapter() As IvwUserCheckDataAdapter Implements IDataAdapterFactory.GetvwUserCheckDataAdapter
			Return New vwUserCheckDataAdapter(m_ConnectionString)
		End Function
	End Class
End Namespace
