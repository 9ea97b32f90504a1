' Wraps one row of the sample-by-project data set so its sample and project columns can be used as
' properties, each reading or writing the row directly. The object shares the row with its table
' when given one, and otherwise builds a new data set and a detached row of its own.
Namespace SampleTrackingSystemDK
Public Class vwSampleByProjectID

#Region " Member Variables "

    Private m_DataRow As vwSampleByProjectIDDataSet.SampleRow
    Private m_DataSet As vwSampleByProjectIDDataSet

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Shares the caller's row, so edits made here change that row in place.
    ''' </summary>
    Public Sub New(ByVal dataRow As vwSampleByProjectIDDataSet.SampleRow)
        m_DataRow = dataRow
        m_DataSet = CType(dataRow.Table.DataSet, vwSampleByProjectIDDataSet)
    End Sub

    Public Sub New()
        m_DataSet = New vwSampleByProjectIDDataSet
        ' The row is created from the Sample table but not added, so it is detached until a
        ' collection adds it.
        m_DataRow = m_DataSet.Sample.NewSampleRow()
    End Sub

#End Region

#Region " Public Methods "

    Public ReadOnly Property vwSampleByProjectIDDataSet() As vwSampleByProjectIDDataSet
        Get
            Return m_DataSet
        End Get
    End Property

    Public ReadOnly Property SampleRow() As vwSampleByProjectIDDataSet.SampleRow
        Get
            Return m_DataRow
        End Get
    End Property

#End Region


    Public Sub Remove()
        ' Acts on the shared row, so any collection over its table sees the deletion.
        m_DataRow.Delete()
    End Sub

	Public Property SampleNo() as String
		Get
			Return m_DataRow.SampleNo
		End Get
		Set(ByVal Value as String)
			m_DataRow.SampleNo = Value                 
		End Set
	End Property

	Public Property SampleName() as String
		Get
			Return m_DataRow.SampleName
		End Get
		Set(ByVal Value as String)
			m_DataRow.SampleName = Value                 
		End Set
	End Property

	Public Property SampleLocation() as String
		Get
			Return m_DataRow.SampleLocation
		End Get
		Set(ByVal Value as String)
			m_DataRow.SampleLocation = Value                 
		End Set
	End Property

    ''' <summary>
    ''' Setting this changes only the column on this row; ProjectName is not updated with it.
    ''' </summary>
    Public Property ProjectID() As Int32
        Get
            Return m_DataRow.ProjectID
        End Get
        Set(ByVal Value As Int32)
            m_DataRow.ProjectID = Value
        End Set
    End Property

    Public Property ProjectName() As String
        Get
            Return m_DataRow.ProjectName
        End Get
        Set(ByVal Value As String)
            m_DataRow.ProjectName = Value
        End Set
    End Property

End Class
End Namespace
