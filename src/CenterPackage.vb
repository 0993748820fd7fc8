' Maps one row of the dbo.CenterPackages table to an object that LINQ to SQL can load, track and
' save. Each scalar setter compares the new value with the stored field. Only when they differ
' does it raise PropertyChanging before the write and PropertyChanged after it, which is how a
' DataContext learns the row needs an update. Three child collections are linked through
' PackageAutoID, and their attach and detach callbacks keep each child's CenterPackage reference
' pointing at this object.
Option Strict On

Imports System.ComponentModel
Imports System.Data.Linq.Mapping
Imports System.Data.Linq

<Table(Name:="dbo.CenterPackages")> _
Public Class CenterPackage
    Implements System.ComponentModel.INotifyPropertyChanging
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' One shared instance with an empty property name serves every PropertyChanging notification,
    ''' so listeners learn only that something on this object is about to change, not which
    ''' property.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Private _PackageAutoID As Long

    Private _PackageName As String

    Private _DeployDateTime As Date

    Private _PackageFile As Binary

    Private _PackageSize As Long

    Private _CompanyCode As String

    Private _ProcessDailySchedules As EntitySet(Of ProcessDailySchedule)

    Private _ProcessMontlySchedules As EntitySet(Of ProcessMontlySchedule)

    Private _ProcessQueues As EntitySet(Of ProcessQueue)

    Public Sub New()
        MyBase.New()
        ' Each set gets attach and detach callbacks, so adding a child sets its back-reference to
        ' this package and removing it clears that reference; without them the two sides of the
        ' association would disagree.
        Me._ProcessDailySchedules = New EntitySet(Of ProcessDailySchedule)(AddressOf Me.attach_ProcessDailySchedules, AddressOf Me.detach_ProcessDailySchedules)
        Me._ProcessMontlySchedules = New EntitySet(Of ProcessMontlySchedule)(AddressOf Me.attach_ProcessMontlySchedules, AddressOf Me.detach_ProcessMontlySchedules)
        Me._ProcessQueues = New EntitySet(Of ProcessQueue)(AddressOf Me.attach_ProcessQueues, AddressOf Me.detach_ProcessQueues)
    End Sub

    ''' <summary>
    ''' The database IDENTITY column fills this key; AutoSync.OnInsert makes LINQ to SQL read the
    ''' new value back after an insert, so it stays zero until then.
    ''' </summary>
    <Column(Storage:="_PackageAutoID", AutoSync:=AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property PackageAutoID() As Long
        Get
            Return Me._PackageAutoID
        End Get
        Set(ByVal value As Long)
            ' Skipping equal values keeps a repeated assignment from raising events and marking
            ' the entity as modified.
            If ((Me._PackageAutoID = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._PackageAutoID = value
                Me.SendPropertyChanged("PackageAutoID")
            End If
        End Set
    End Property

    <Column(Storage:="_PackageName", DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> _
    Public Property PackageName() As String
        Get
            Return Me._PackageName
        End Get
        Set(ByVal value As String)
            ' Shared String.Equals tolerates Nothing on either side; Nothing and an empty string
            ' compare unequal, so going from Nothing to "" still counts as a change.
            If (String.Equals(Me._PackageName, value) = False) Then
                Me.SendPropertyChanging()
                Me._PackageName = value
                Me.SendPropertyChanged("PackageName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The default Date value, in year 1, lies before the SQL DateTime range, which begins in 1753,
    ''' so this must be set before the row is inserted.
    ''' </summary>
    <Column(Storage:="_DeployDateTime", DbType:="DateTime NOT NULL")> _
    Public Property DeployDateTime() As Date
        Get
            Return Me._DeployDateTime
        End Get
        Set(ByVal value As Date)
            If (Me._DeployDateTime <> value) Then
                Me.SendPropertyChanging()
                Me._DeployDateTime = value
                Me.SendPropertyChanged("DeployDateTime")
            End If
        End Set
    End Property

    ''' <summary>
    ''' UpdateCheck.Never leaves this potentially large column out of the optimistic concurrency
    ''' check in UPDATE statements, so a concurrent change to the stored file is not detected as a
    ''' conflict.
    ''' </summary>
    <Column(Storage:="_PackageFile", DbType:="VarBinary(MAX) NOT NULL", CanBeNull:=False, UpdateCheck:=UpdateCheck.Never)> _
    Public Property PackageFile() As Binary
        Get
            Return Me._PackageFile
        End Get
        Set(ByVal value As Binary)
            ' Object.Equals handles Nothing on either side and otherwise defers to the Binary
            ' instance's own equality.
            If (Object.Equals(Me._PackageFile, value) = False) Then
                Me.SendPropertyChanging()
                Me._PackageFile = value
                Me.SendPropertyChanged("PackageFile")
            End If
        End Set
    End Property

    <Column(Storage:="_PackageSize", DbType:="BigInt NOT NULL")> _
    Public Property PackageSize() As Long
        Get
            Return Me._PackageSize
        End Get
        Set(ByVal value As Long)
            If ((Me._PackageSize = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._PackageSize = value
                Me.SendPropertyChanged("PackageSize")
            End If
        End Set
    End Property

    <Column(Storage:="_CompanyCode", DbType:="NVarChar(20) NOT NULL", CanBeNull:=False)> _
    Public Property CompanyCode() As String
        Get
            Return Me._CompanyCode
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._CompanyCode, value) = False) Then
                Me.SendPropertyChanging()
                Me._CompanyCode = value
                Me.SendPropertyChanged("CompanyCode")
            End If
        End Set
    End Property

    <Association(Name:="CenterPackage_ProcessDailySchedule", Storage:="_ProcessDailySchedules", ThisKey:="PackageAutoID", OtherKey:="PackageAutoID")> _
    Public Property ProcessDailySchedules() As EntitySet(Of ProcessDailySchedule)
        Get
            Return Me._ProcessDailySchedules
        End Get
        Set(ByVal value As EntitySet(Of ProcessDailySchedule))
            ' Assign replaces the contents of the existing set, not the set object, so the
            ' callbacks wired in the constructor keep firing for the new members.
            Me._ProcessDailySchedules.Assign(value)
        End Set
    End Property

    <Association(Name:="CenterPackage_ProcessMontlySchedule", Storage:="_ProcessMontlySchedules", ThisKey:="PackageAutoID", OtherKey:="PackageAutoID")> _
    Public Property ProcessMontlySchedules() As EntitySet(Of ProcessMontlySchedule)
        Get
            Return Me._ProcessMontlySchedules
        End Get
        Set(ByVal value As EntitySet(Of ProcessMontlySchedule))
            Me._ProcessMontlySchedules.Assign(value)
        End Set
    End Property

    <Association(Name:="CenterPackage_ProcessQueue", Storage:="_ProcessQueues", ThisKey:="PackageAutoID", OtherKey:="PackageAutoID")> _
    Public Property ProcessQueues() As EntitySet(Of ProcessQueue)
        Get
            Return Me._ProcessQueues
        End Get
        Set(ByVal value As EntitySet(Of ProcessQueue))
            Me._ProcessQueues.Assign(value)
        End Set
    End Property

    Public Event PropertyChanging As PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Must run before a field is overwritten so a tracking DataContext can record the original
    ''' values; raising it after the write would lose them.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If (Not (Me.PropertyChangingEvent Is Nothing)) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Unlike the changing notification, this carries the property name, so bound listeners can
    ''' refresh just that property.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As [String])
        If (Not (Me.PropertyChangedEvent Is Nothing)) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If

    End Sub

    Private Sub attach_ProcessDailySchedules(ByVal entity As ProcessDailySchedule)
        ' The package is reported as changing before the child's reference is pointed at it; the
        ' other attach callbacks follow the same order.
        Me.SendPropertyChanging()
        entity.CenterPackage = Me
    End Sub

    Private Sub detach_ProcessDailySchedules(ByVal entity As ProcessDailySchedule)
        Me.SendPropertyChanging()
        ' Clearing the reference leaves the removed child without a parent package.
        entity.CenterPackage = Nothing
    End Sub

    Private Sub attach_ProcessMontlySchedules(ByVal entity As ProcessMontlySchedule)
        Me.SendPropertyChanging()
        entity.CenterPackage = Me
    End Sub

    Private Sub detach_ProcessMontlySchedules(ByVal entity As ProcessMontlySchedule)
        Me.SendPropertyChanging()
        entity.CenterPackage = Nothing
    End Sub

    Private Sub attach_ProcessQueues(ByVal entity As ProcessQueue)
        Me.SendPropertyChanging()
        entity.CenterPackage = Me
    End Sub

    Private Sub detach_ProcessQueues(ByVal entity As ProcessQueue)
        Me.SendPropertyChanging()
        entity.CenterPackage = Nothing
    End Sub

End Class
