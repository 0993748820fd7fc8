' Maps one row of dbo.ParameterLogs to a LINQ to SQL entity holding parameter text for a named
' package and company, its creation time, and a nullable computer name and time. All setters share
' one pattern: compare, raise PropertyChanging, store, raise PropertyChanged, and do nothing when
' the value is unchanged, so a DataContext sees only real edits. Besides the generated key, every
' column except GetByComputerName and GetDateTime is NOT NULL and must be filled before an insert.
Option Strict On

Imports System.ComponentModel
Imports System.Data.Linq.Mapping
Imports System.Data.Linq

<Table(Name:="dbo.ParameterLogs")> _
Public Class ParameterLog
    Implements System.ComponentModel.INotifyPropertyChanging
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' One shared instance with an empty property name, so listeners are told that this entity is
    ''' changing but not which property.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Private _AutoID As Long

    Private _CompanyCode As String

    Private _PackageName As String

    Private _Parameter As String

    Private _CreateDateTime As Date

    Private _GetByComputerName As String

    Private _GetDateTime As Nullable(Of Date)

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The database IDENTITY fills this key, and AutoSync.OnInsert copies it back after insert;
    ''' until then it holds zero.
    ''' </summary>
    <Column(Storage:="_AutoID", AutoSync:=AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property AutoID() As Long
        Get
            Return Me._AutoID
        End Get
        Set(ByVal value As Long)
            If ((Me._AutoID = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._AutoID = value
                Me.SendPropertyChanged("AutoID")
            End If
        End Set
    End Property

    <Column(Storage:="_CompanyCode", DbType:="NVarChar(20) NOT NULL", CanBeNull:=False)> _
    Public Property CompanyCode() As String
        Get
            Return Me._CompanyCode
        End Get
        Set(ByVal value As String)
            ' Shared String.Equals copes with Nothing on either side, so clearing a set value
            ' still raises both events.
            If (String.Equals(Me._CompanyCode, value) = False) Then
                Me.SendPropertyChanging()
                Me._CompanyCode = value
                Me.SendPropertyChanged("CompanyCode")
            End If
        End Set
    End Property

    <Column(Storage:="_PackageName", DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> _
    Public Property PackageName() As String
        Get
            Return Me._PackageName
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._PackageName, value) = False) Then
                Me.SendPropertyChanging()
                Me._PackageName = value
                Me.SendPropertyChanged("PackageName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' NVarChar(MAX) sets no practical width limit on the parameter text, unlike the 20 and 100
    ''' character limits on CompanyCode and PackageName.
    ''' </summary>
    <Column(Storage:="_Parameter", DbType:="NVarChar(MAX) NOT NULL", CanBeNull:=False)> _
    Public Property Parameter() As String
        Get
            Return Me._Parameter
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._Parameter, value) = False) Then
                Me.SendPropertyChanging()
                Me._Parameter = value
                Me.SendPropertyChanged("Parameter")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The default Date value, in year 1, lies before the SmallDateTime range, which starts in
    ''' 1900, so leaving this unset makes the insert fail.
    ''' </summary>
    <Column(Storage:="_CreateDateTime", DbType:="SmallDateTime NOT NULL")> _
    Public Property CreateDateTime() As Date
        Get
            Return Me._CreateDateTime
        End Get
        Set(ByVal value As Date)
            If (Me._CreateDateTime <> value) Then
                Me.SendPropertyChanging()
                Me._CreateDateTime = value
                Me.SendPropertyChanged("CreateDateTime")
            End If
        End Set
    End Property

    <Column(Storage:="_GetByComputerName", DbType:="NVarChar(50)")> _
    Public Property GetByComputerName() As String
        Get
            Return Me._GetByComputerName
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._GetByComputerName, value) = False) Then
                Me.SendPropertyChanging()
                Me._GetByComputerName = value
                Me.SendPropertyChanged("GetByComputerName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until assigned, and Nothing maps to SQL NULL; SmallDateTime rounds any seconds
    ''' to the nearest minute.
    ''' </summary>
    <Column(Storage:="_GetDateTime", DbType:="SmallDateTime")> _
    Public Property GetDateTime() As Nullable(Of Date)
        Get
            Return Me._GetDateTime
        End Get
        Set(ByVal value As Nullable(Of Date))
            ' Nullable Equals finds two empty values equal, so assigning Nothing to an unset field
            ' raises no events.
            If (Me._GetDateTime.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._GetDateTime = value
                Me.SendPropertyChanged("GetDateTime")
            End If
        End Set
    End Property

    Public Event PropertyChanging As PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raised before the field is written so change tracking can record the original values.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If (Not (Me.PropertyChangingEvent Is Nothing)) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Creates arguments naming the changed property so bound listeners can refresh only that one.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As [String])
        If (Not (Me.PropertyChangedEvent Is Nothing)) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If

    End Sub

End Class
