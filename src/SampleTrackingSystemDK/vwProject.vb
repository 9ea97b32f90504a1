' Wraps one row of the project view data set as an object, so each property reads or writes that
' row's column directly, with no copy or check in between. The data set it reports is the row's
' owning set, or a new one when the object is built empty.
Namespace SampleTrackingSystemDK
Public Class vwProject

#Region " Member Variables "

    Private m_DataRow As vwProjectDataSet.ProjectRow
    Private m_DataSet As vwProjectDataSet

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Shares the given row, so edits made here change that row in place and show in any collection
    ''' over its table.
    ''' </summary>
    Public Sub New(ByVal dataRow As vwProjectDataSet.ProjectRow)
        m_DataRow = dataRow
        m_DataSet = CType(dataRow.Table.DataSet, vwProjectDataSet)
    End Sub

    Public Sub New()
        m_DataSet = New vwProjectDataSet
        ' The row is created from the Project table but not added to it, so it stays detached
        ' until a collection adds it.
        m_DataRow = m_DataSet.Project.NewProjectRow()
    End Sub

#End Region

#Region " Public Methods "

    Public ReadOnly Property vwProjectDataSet() As vwProjectDataSet
        Get
            Return m_DataSet
        End Get
    End Property

    Public ReadOnly Property ProjectRow() As vwProjectDataSet.ProjectRow
        Get
            Return m_DataRow
        End Get
    End Property

#End Region


    Public Sub Remove()
        ' Deletes the shared row itself, so the change is seen by every wrapper and collection
        ' over it.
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

    Public Property ProjectDate() As Date
        Get
            Return m_DataRow.ProjectDate
        End Get
        Set(ByVal Value As Date)
            m_DataRow.ProjectDate = Value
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
