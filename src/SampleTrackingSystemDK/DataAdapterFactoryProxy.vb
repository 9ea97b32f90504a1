' Supplies the shared data adapter factory, falling back to a SimpleDataAdapterFactory when no
' provider has been set.
Imports Microsoft.VisualBasic

Namespace SampleTrackingSystemDK
	Public Class DataAdapterFactoryProxy

		Shared Sub New()
			' A provider assigned before this class is first touched is kept.
			If DataAdapterFactory.Provider Is Nothing Then
				DataAdapterFactory.Provider = New SimpleDataAdapterFactory
			End If
		End Sub

		Public Shared ReadOnly Property Instance() As IDataAdapterFactory
		
			Get
				Return DataAdapterFactory.Provider
			End Get
		End Property
	End Class
End Namespace
