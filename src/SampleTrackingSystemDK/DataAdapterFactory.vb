Namespace SampleTrackingSystemDK
	''' <summary>
	''' Holds the provider that DataAdapterFactoryProxy hands out. One set before the proxy is first
	''' used is kept; otherwise the proxy installs SimpleDataAdapterFactory.
	''' </summary>
	Public Class DataAdapterFactory
		Public Shared Property Provider() As IDataAdapterFactory
	End Class
End Namespace
