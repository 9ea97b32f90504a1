' Declares one getter per table or view, each returning the interface that loads it, so callers
' never name a concrete adapter class. SimpleDataAdapterFactory implements it by building a new
' PostgreSQL adapter on every call.
Namespace SampleTrackingSystemDK
	''' <summary>
	''' Hands out the adapters that the wrappers and collections load and save through.
	''' </summary>
	Public Interface IDataAdapterFactory
		Function GetProjectDataAdapter() As IProjectDataAdapter
		Function GetSampleDataAdapter() As ISampleDataAdapter
		Function GetUserDataAdapter() As IUserDataAdapter
		Function GetvwProjectDataAdapter() As IvwProjectDataAdapter
		Function GetvwProjectCheckDataAdapter() As IvwProjectCheckDataAdapter
		Function GetvwSampleDataAdapter() As IvwSampleDataAdapter
		Function GetvwSampleByProjectIDDataAdapter() As IvwSampleByProjectIDDataAdapter
		Function GetvwSampleCheckDataAdapter() As IvwSampleCheckDataAdapter
		Function GetvwUserDataAdapter() As IvwUserDataAdapter
		Function GetvwUserCheckDataAdapter() As IvwUserCheckDataAdapter
	End Interface
End Namespace
