' Maps each row of the dbo.ProcessResults table to a standalone object with no association, one
' property per column. Every setter compares the new value with the stored one and, only when they
' differ, calls a partial Changing hook, raises PropertyChanging, stores the value, raises
' PropertyChanged and calls the Changed hook. Through these events, listeners such as a change
' tracker see each change before and after it is made.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Linq
Imports System.Data.Linq.Mapping



<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.ProcessResults")>  _
Partial Public Class ProcessResult
    Implements INotifyPropertyChanging, INotifyPropertyChanged
    
    ''' <summary>
    ''' One shared instance with an empty property name serves every PropertyChanging event, so no
    ''' object is created per change and listeners are not told which property is changing.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)
    
    Private _AutoID As Long
    
    Private _ProcessName As String
    
    Private _ProcessVersion As String
    
    Private _ComputerName As String
    
    Private _ProcessStart As Date
    
    Private _ProcessStop As Date
    
    Private _Result As String
    
    Private _CompanyCode As String
    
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
    Partial Private Sub OnProcessNameChanging(value As String)
    End Sub
    Partial Private Sub OnProcessNameChanged()
    End Sub
    Partial Private Sub OnProcessVersionChanging(value As String)
    End Sub
    Partial Private Sub OnProcessVersionChanged()
    End Sub
    Partial Private Sub OnComputerNameChanging(value As String)
    End Sub
    Partial Private Sub OnComputerNameChanged()
    End Sub
    Partial Private Sub OnProcessStartChanging(value As Date)
    End Sub
    Partial Private Sub OnProcessStartChanged()
    End Sub
    Partial Private Sub OnProcessStopChanging(value As Date)
    End Sub
    Partial Private Sub OnProcessStopChanged()
    End Sub
    Partial Private Sub OnResultChanging(value As String)
    End Sub
    Partial Private Sub OnResultChanged()
    End Sub
    Partial Private Sub OnCompanyCodeChanging(value As String)
    End Sub
    Partial Private Sub OnCompanyCodeChanged()
    End Sub
#End Region
    
    Public Sub New()
        MyBase.New
        ' With no association to set up, the constructor only calls the OnCreated hook.
        Me.OnCreated
    End Sub
    
    ''' <summary>
    ''' The database generates this IDENTITY primary key, and AutoSync.OnInsert copies it back after
    ''' the insert, so any earlier value is overwritten.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_AutoID", AutoSync:=AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
    Public Property AutoID() As Long
        Get
            Return Me._AutoID
        End Get
        Set
            ' An unchanged value returns early, so no event is raised and no hook is called.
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
    
    ''' <summary>
    ''' The setter does not check length or Nothing; the 50-character NOT NULL limit is applied only
    ''' by the database when the row is saved.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ProcessName", DbType:="NVarChar(50) NOT NULL", CanBeNull:=false)>  _
    Public Property ProcessName() As String
        Get
            Return Me._ProcessName
        End Get
        Set
            ' String.Equals compares by value and accepts Nothing, so Nothing and an empty string
            ' are treated as different values.
            If (String.Equals(Me._ProcessName, value) = false) Then
                Me.OnProcessNameChanging(value)
                Me.SendPropertyChanging
                Me._ProcessName = value
                Me.SendPropertyChanged("ProcessName")
                Me.OnProcessNameChanged
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ProcessVersion", DbType:="NVarChar(50) NOT NULL", CanBeNull:=false)>  _
    Public Property ProcessVersion() As String
        Get
            Return Me._ProcessVersion
        End Get
        Set
            If (String.Equals(Me._ProcessVersion, value) = false) Then
                Me.OnProcessVersionChanging(value)
                Me.SendPropertyChanging
                Me._ProcessVersion = value
                Me.SendPropertyChanged("ProcessVersion")
                Me.OnProcessVersionChanged
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Unlike most of the other text columns here, this one allows NULL, so Nothing is a valid
    ''' stored value.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ComputerName", DbType:="NVarChar(100)")>  _
    Public Property ComputerName() As String
        Get
            Return Me._ComputerName
        End Get
        Set
            If (String.Equals(Me._ComputerName, value) = false) Then
                Me.OnComputerNameChanging(value)
                Me.SendPropertyChanging
                Me._ComputerName = value
                Me.SendPropertyChanged("ComputerName")
                Me.OnComputerNameChanged
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' As a plain Date, an unset value is Date.MinValue, and the NOT NULL column needs a real value
    ''' before the row is saved.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ProcessStart", DbType:="DateTime NOT NULL")>  _
    Public Property ProcessStart() As Date
        Get
            Return Me._ProcessStart
        End Get
        Set
            If ((Me._ProcessStart = value)  _
                        = false) Then
                Me.OnProcessStartChanging(value)
                Me.SendPropertyChanging
                Me._ProcessStart = value
                Me.SendPropertyChanged("ProcessStart")
                Me.OnProcessStartChanged
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ProcessStop", DbType:="DateTime NOT NULL")>  _
    Public Property ProcessStop() As Date
        Get
            Return Me._ProcessStop
        End Get
        Set
            ' The setter does not compare this value with ProcessStart, so a stop earlier than the
            ' start is stored as given.
            If ((Me._ProcessStop = value)  _
                        = false) Then
                Me.OnProcessStopChanging(value)
                Me.SendPropertyChanging
                Me._ProcessStop = value
                Me.SendPropertyChanged("ProcessStop")
                Me.OnProcessStopChanged
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Limited to 250 characters and NOT NULL in the database, but the setter accepts any string.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_Result", DbType:="NVarChar(250) NOT NULL", CanBeNull:=false)>  _
    Public Property Result() As String
        Get
            Return Me._Result
        End Get
        Set
            If (String.Equals(Me._Result, value) = false) Then
                Me.OnResultChanging(value)
                Me.SendPropertyChanging
                Me._Result = value
                Me.SendPropertyChanged("Result")
                Me.OnResultChanged
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' CanBeNull set to false marks this NOT NULL column as required for the mapping.
    ''' </summary>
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
    
    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging
    
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    
    Protected Overridable Sub SendPropertyChanging()
        ' Nothing is raised while no handler is attached.
        If (Not (Me.PropertyChangingEvent) Is Nothing) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub
    
    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As [String])
        ' A new args object names the changed property each time, unlike the shared empty args
        ' used for PropertyChanging.
        If (Not (Me.PropertyChangedEvent) Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
