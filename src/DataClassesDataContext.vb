''' <summary>
''' The LINQ to SQL context of the product's database. Tables without a property here are reached
''' through GetTable(Of T).
''' </summary>
<Global.System.Data.Linq.Mapping.DatabaseAttribute(Name:="UiPath Conductor")> _
Partial Public Class DataClassesDataContext
    Inherits Global.System.Data.Linq.DataContext

    ''' <summary>
    ''' Built once and shared by every context, so the mapping read from the entity classes'
    ''' attributes is reused instead of rebuilt for each new context.
    ''' </summary>
    Private Shared mappingSource As Global.System.Data.Linq.Mapping.MappingSource = New Global.System.Data.Linq.Mapping.AttributeMappingSource()

    ''' <summary>
    ''' The string is passed to DataContext as its connection, and the shared mapping source
    ''' supplies the table and column mapping.
    ''' </summary>
    Public Sub New(connection As String)
        MyBase.New(connection, mappingSource)
    End Sub

    ''' <summary>
    ''' Each call asks GetTable for the context's table of that entity type. Queries on it run only
    ''' when they are enumerated.
    ''' </summary>
    Public ReadOnly Property EventLogs() As Global.System.Data.Linq.Table(Of EventLog)
        Get
            Return Me.GetTable(Of EventLog)()
        End Get
    End Property

    Public ReadOnly Property tCompanyProfiles() As Global.System.Data.Linq.Table(Of tCompanyProfile)
        Get
            Return Me.GetTable(Of tCompanyProfile)()
        End Get
    End Property

    Public ReadOnly Property Users() As Global.System.Data.Linq.Table(Of User)
        Get
            Return Me.GetTable(Of User)()
        End Get
    End Property

    Public ReadOnly Property MessageLogs() As Global.System.Data.Linq.Table(Of MessageLog)
        Get
            Return Me.GetTable(Of MessageLog)()
        End Get
    End Property
End Class
