' Maps each row of the dbo.ProcessQueues table to an object whose properties wrap private fields,
' and which is tied to a single CenterPackage through the PackageAutoID foreign key. Every
' property setter follows one order: skip if the value is unchanged, call the partial Changing
' hook, raise PropertyChanging, store the value, raise PropertyChanged, then call the Changed
' hook. The CenterPackage property keeps both sides of the link consistent by moving this object
' between the packages' ProcessQueues collections and copying the package key into _PackageAutoID.
Option Strict Off
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Linq
Imports System.Data.Linq.Mapping



<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.ProcessQueues")>  _
Partial Public Class ProcessQueue
    Implements INotifyPropertyChanging, INotifyPropertyChanged
    
    ''' <summary>
    ''' A single shared instance with an empty property name serves every PropertyChanging event, so
    ''' raising it allocates nothing; listeners learn only that some value is about to change.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)
    
    Private _AutoID As Long
    
    Private _PackageAutoID As Long
    
    Private _Parameter As String
    
    Private _CreateDateTime As Date
    
    Private _UseMaxTime As Integer
    
    Private _ProcessByComputerName As String
    
    Private _ProcessStartDateTime As System.Nullable(Of Date)
    
    Private _CompanyCode As String
    
    ''' <summary>
    ''' Holds the loaded or assigned CenterPackage; its HasLoadedOrAssignedValue flag decides
    ''' whether PackageAutoID may still be set directly.
    ''' </summary>
    Private _CenterPackage As EntityRef(Of CenterPackage)
    
#Region "Extensibility Method Definitions"
    Partial Private Sub OnLoaded()
    End Sub
    Partial Private Sub OnValidate(action As System.Data.Linq.ChangeAction)
    End Sub
    Partial Private Sub OnCreated()
    End Sub
    Partial Private Sub OnAutoIDChanging(value As Long)
    End Sub
    Partial Private Sub OnAutoIDChanged()
    End Sub
    Partial Private Sub OnPackageAutoIDChanging(value As Long)
    End Sub
    Partial Private Sub OnPackageAutoIDChanged()
    End Sub
    Partial Private Sub OnParameterChanging(value As String)
    End Sub
    Partial Private Sub OnParameterChanged()
    End Sub
    Partial Private Sub OnCreateDateTimeChanging(value As Date)
    End Sub
    Partial Private Sub OnCreateDateTimeChanged()
    End Sub
    Partial Private Sub OnUseMaxTimeChanging(value As Integer)
    End Sub
    Partial Private Sub OnUseMaxTimeChanged()
    End Sub
    Partial Private Sub OnProcessByComputerNameChanging(value As String)
    End Sub
    Partial Private Sub OnProcessByComputerNameChanged()
    End Sub
    Partial Private Sub OnProcessStartDateTimeChanging(value As System.Nullable(Of Date))
    End Sub
    Partial Private Sub OnProcessStartDateTimeChanged()
    End Sub
    Partial Private Sub OnCompanyCodeChanging(value As String)
    End Sub
    Partial Private Sub OnCompanyCodeChanged()
    End Sub
#End Region
    
    Public Sub New()
        MyBase.New
        ' The EntityRef must exist before either the CenterPackage accessors or the PackageAutoID
        ' setter read it, so it is created before the OnCreated hook runs.
        Me._CenterPackage = New EntityRef(Of CenterPackage)()
        Me.OnCreated
    End Sub
    
    ''' <summary>
    ''' The database assigns this IDENTITY key, and AutoSync.OnInsert reads it back into the object
    ''' after the insert, so a value set before insert is not what gets stored.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_AutoID", AutoSync:=AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
    Public Property AutoID() As Long
        Get
            Return Me._AutoID
        End Get
        Set
            ' PropertyChanging is raised before the field is overwritten, so a listener can still
            ' read the old value; assigning an equal value raises nothing and calls no hook.
            If ((Me._AutoID = value)  _
                        = false) Then
                Me.OnAutoIDChanging(value)
                Me.SendPropertyChanging
                Me._AutoID = value
                Me.SendPropertyChanged("AutoID")
                Me.OnAutoIDChanged
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_PackageAutoID", DbType:="BigInt NOT NULL")>  _
    Public Property PackageAutoID() As Long
        Get
            Return Me._PackageAutoID
        End Get
        Set
            If ((Me._PackageAutoID = value)  _
                        = false) Then
                ' Once a package is loaded or assigned, changing the key here would leave it out
                ' of step with that package, so a different value throws; assigning the same value
                ' is still a silent no-op, and the link is changed through CenterPackage instead.
                If Me._CenterPackage.HasLoadedOrAssignedValue Then
                    Throw New ForeignKeyReferenceAlreadyHasValueException
                End If
                Me.OnPackageAutoIDChanging(value)
                Me.SendPropertyChanging
                Me._PackageAutoID = value
                Me.SendPropertyChanged("PackageAutoID")
                Me.OnPackageAutoIDChanged
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_Parameter", DbType:="NVarChar(MAX)")>  _
    Public Property Parameter() As String
        Get
            Return Me._Parameter
        End Get
        Set
            ' The shared String.Equals accepts Nothing on either side, so Nothing and an empty
            ' string count as different and switching between them raises both events.
            If (String.Equals(Me._Parameter, value) = false) Then
                Me.OnParameterChanging(value)
                Me.SendPropertyChanging
                Me._Parameter = value
                Me.SendPropertyChanged("Parameter")
                Me.OnParameterChanged
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' A Date that is never set holds Date.MinValue, and this column is NOT NULL, so it needs a
    ''' real value before insert.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_CreateDateTime", DbType:="DateTime NOT NULL")>  _
    Public Property CreateDateTime() As Date
        Get
            Return Me._CreateDateTime
        End Get
        Set
            If ((Me._CreateDateTime = value)  _
                        = false) Then
                Me.OnCreateDateTimeChanging(value)
                Me.SendPropertyChanging
                Me._CreateDateTime = value
                Me.SendPropertyChanged("CreateDateTime")
                Me.OnCreateDateTimeChanged
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_UseMaxTime", DbType:="Int NOT NULL")>  _
    Public Property UseMaxTime() As Integer
        Get
            Return Me._UseMaxTime
        End Get
        Set
            If ((Me._UseMaxTime = value)  _
                        = false) Then
                Me.OnUseMaxTimeChanging(value)
                Me.SendPropertyChanging
                Me._UseMaxTime = value
                Me.SendPropertyChanged("UseMaxTime")
                Me.OnUseMaxTimeChanged
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ProcessByComputerName", DbType:="NVarChar(100)")>  _
    Public Property ProcessByComputerName() As String
        Get
            Return Me._ProcessByComputerName
        End Get
        Set
            If (String.Equals(Me._ProcessByComputerName, value) = false) Then
                Me.OnProcessByComputerNameChanging(value)
                Me.SendPropertyChanging
                Me._ProcessByComputerName = value
                Me.SendPropertyChanged("ProcessByComputerName")
                Me.OnProcessByComputerNameChanged
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ProcessStartDateTime", DbType:="DateTime")>  _
    Public Property ProcessStartDateTime() As System.Nullable(Of Date)
        Get
            Return Me._ProcessStartDateTime
        End Get
        Set
            ' Nullable Equals treats two Nothing values as equal, but Nothing against any date as
            ' a change.
            If (Me._ProcessStartDateTime.Equals(value) = false) Then
                Me.OnProcessStartDateTimeChanging(value)
                Me.SendPropertyChanging
                Me._ProcessStartDateTime = value
                Me.SendPropertyChanged("ProcessStartDateTime")
                Me.OnProcessStartDateTimeChanged
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_CompanyCode", DbType:="NVarChar(20) NOT NULL", CanBeNull:=false)>  _
    Public Property CompanyCode() As String
        Get
            Return Me._CompanyCode
        End Get
        Set
            If (String.Equals(Me._CompanyCode, value) = false) Then
                Me.OnCompanyCodeChanging(value)
                Me.SendPropertyChanging
                Me._CompanyCode = value
                Me.SendPropertyChanged("CompanyCode")
                Me.OnCompanyCodeChanged
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' With DeleteOnNull, setting this reference to Nothing marks the row for deletion when changes
    ''' are submitted, rather than leaving a row with no package.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="CenterPackage_ProcessQueue", Storage:="_CenterPackage", ThisKey:="PackageAutoID", OtherKey:="PackageAutoID", IsForeignKey:=true, DeleteOnNull:=true, DeleteRule:="CASCADE")>  _
    Public Property CenterPackage() As CenterPackage
        Get
            Return Me._CenterPackage.Entity
        End Get
        Set
            Dim previousValue As CenterPackage = Me._CenterPackage.Entity
            ' The setter also runs when the values are equal but nothing has been loaded or
            ' assigned yet, so even a first assignment of Nothing marks the reference as assigned.
            If ((Object.Equals(previousValue, value) = false)  _
                        OrElse (Me._CenterPackage.HasLoadedOrAssignedValue = false)) Then
                Me.SendPropertyChanging
                If ((previousValue Is Nothing)  _
                            = false) Then
                    ' The reference is cleared before the Remove call, so any code that reads
                    ' CenterPackage during that removal already sees Nothing.
                    Me._CenterPackage.Entity = Nothing
                    previousValue.ProcessQueues.Remove(Me)
                End If
                Me._CenterPackage.Entity = value
                If ((value Is Nothing)  _
                            = false) Then
                    value.ProcessQueues.Add(Me)
                    ' Writing the field directly avoids the PackageAutoID setter, which would
                    ' throw now that the reference is assigned; for example, a package whose
                    ' PackageAutoID is 42 leaves 42 here, and Nothing leaves 0.
                    Me._PackageAutoID = value.PackageAutoID
                Else
                    Me._PackageAutoID = CType(0,Long)
                End If
                Me.SendPropertyChanged("CenterPackage")
            End If
        End Set
    End Property
    
    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging
    
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    
    Protected Overridable Sub SendPropertyChanging()
        ' When no handler is attached, nothing is raised.
        If (Not (Me.PropertyChangingEvent) Is Nothing) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub
    
    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As [String])
        If (Not (Me.PropertyChangedEvent) Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
