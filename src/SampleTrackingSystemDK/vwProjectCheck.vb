' Wraps a single row of the project check data set so its columns can be read and set as
' properties; every property goes straight to the row, so there is no local copy to fall out of
' step. The object either shares an existing row with its table or owns a fresh, detached row in a
' new data set.
Namespace SampleTrackingSystemDK
Public Class vwProjectCheck

#Region " Member Variables "

    Private m_DataRow As vwProjectCheckDataSet.ProjectRow
    Private m_DataSet As vwProjectCheckDataSet

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Shares the caller's row and takes its table's data set.
    ''' </summary>
    Public Sub New(ByVal dataRow As vwProjectCheckDataSet.ProjectRow)
        m_DataRow = dataRow
        m_DataSet = CType(dataRow.Table.DataSet, vwProjectCheckDataSet)
    End Sub

    Public Sub New()
        m_DataSet = New vwProjectCheckDataSet
        ' The new row is not yet in the Project table; adding it is left to a collection's Add or
        ' Insert.
        m_DataRow = m_DataSet.Project.NewProjectRow()
    End Sub

#End Region

#Region " Public Methods "

    Public ReadOnly Property vwProjectCheckDataSet() As vwProjectCheckDataSet
        Get
            Return m_DataSet
        End Get
    End Property

    Public ReadOnly Property ProjectRow() As vwProjectCheckDataSet.ProjectRow
        Get
            Return m_DataRow
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Delete acts on the shared row, which is also what the collection's Remove calls.
    ''' </summary>
    Public Sub Remove()
        m_DataRow.Delete()
    End Sub

    Public Property ProjectID() As Int32
        Get
            Return m_DataRow.ProjectID
        End Get
        Set(ByVal Value As Int32)
            m_DataRow.ProjectID = Value
        End Set
    End Property

    Public Property ProjectNo() As String
        Get
            Return m_DataRow.ProjectNo
        End Get
        Set(ByVal Value As String)
            m_DataRow.ProjectNo = Value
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


    Public Property ProjectIsActive() As Boolean
        Get
            Return m_DataRow.ProjectIsActive
        End Get
        Set(ByVal Value As Boolean)
            m_DataRow.ProjectIsActive = Value
        End Set
    End Property

End Class
End Namespace
