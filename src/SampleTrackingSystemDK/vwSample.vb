' Exposes one row of the sample view data set as an object whose properties read and write the
' row's columns directly, including the project columns that sit on the same row. Because nothing
' is copied, a change made here is at once visible to any collection over the row's table, and
' Remove marks that same row for deletion. Building it without a row gives a fresh data set and a
' detached row.
Namespace SampleTrackingSystemDK
Public Class vwSample

#Region " Member Variables "

    Private m_DataRow As vwSampleDataSet.SampleRow
    Private m_DataSet As vwSampleDataSet

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Keeps the given row and takes the typed data set that owns its table.
    ''' </summary>
    Public Sub New(ByVal dataRow As vwSampleDataSet.SampleRow)
        m_DataRow = dataRow
        m_DataSet = CType(dataRow.Table.DataSet, vwSampleDataSet)
    End Sub

    Public Sub New()
        ' The new row is not added to the Sample table, so it stays detached until a collection
        ' adds it.
        m_DataSet = New vwSampleDataSet
        m_DataRow = m_DataSet.Sample.NewSampleRow()
    End Sub

#End Region

#Region " Public Methods "

    Public ReadOnly Property vwSampleDataSet() As vwSampleDataSet
        Get
            Return m_DataSet
        End Get
    End Property

    Public ReadOnly Property SampleRow() As vwSampleDataSet.SampleRow
        Get
            Return m_DataRow
        End Get
    End Property

#End Region


    Public Sub Remove()
        ' Deletes the shared row, so the table and every wrapper over it see the change.
        m_DataRow.Delete()
    End Sub

    ''' <summary>
    ''' Held as a 64-bit value, as is SampleParentID.
    ''' </summary>
    Public Property SampleID() As Int64
        Get
            Return m_DataRow.SampleID
        End Get
        Set(ByVal Value As Int64)
            m_DataRow.SampleID = Value
        End Set
    End Property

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

    ''' <summary>
    ''' Another sample's identifier stored on this row; setting it changes only this row's column.
    ''' </summary>
    Public Property SampleParentID() As Int64
        Get
            Return m_DataRow.SampleParentID
        End Get
        Set(ByVal Value As Int64)
            m_DataRow.SampleParentID = Value
        End Set
    End Property

	Public Property SampleBarCode() as String
		Get
			Return m_DataRow.SampleBarCode
		End Get
		Set(ByVal Value as String)
			m_DataRow.SampleBarCode = Value                 
		End Set
	End Property

	Public Property SampleDate() as Date
		Get
			Return m_DataRow.SampleDate
		End Get
		Set(ByVal Value as Date)
			m_DataRow.SampleDate = Value                 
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

	Public Property SampleNotes() as String
		Get
			Return m_DataRow.SampleNotes
		End Get
		Set(ByVal Value as String)
			m_DataRow.SampleNotes = Value                 
		End Set
	End Property

    ''' <summary>
    ''' A project column carried on the sample row; writing it changes this row only, not any
    ''' project row elsewhere.
    ''' </summary>
    Public Property ProjectName() As String
        Get
            Return m_DataRow.ProjectName
        End Get
        Set(ByVal Value As String)
            m_DataRow.ProjectName = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this changes only the project column on this sample row; ProjectName is not updated
    ''' with it.
    ''' </summary>
    Public Property ProjectID() As Int32
        Get
            Return m_DataRow.ProjectID
        End Get
        Set(ByVal Value As Int32)
            m_DataRow.ProjectID = Value
        End Set
    End Property

	Public Property IsActive() as Boolean
		Get
			Return m_DataRow.IsActive
		End Get
		Set(ByVal Value as Boolean)
			m_DataRow.IsActive = Value                 
		End Set
	End Property

End Class
End Namespace
