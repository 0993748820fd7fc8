' Maps one row of dbo.EventLogs to a LINQ to SQL entity holding an application name and version, a
' user, a computer, a description and a company code, along with a creation time. Every setter
' compares first and, only on a real difference, raises PropertyChanging, stores the value and
' raises PropertyChanged, which lets a DataContext track edits. Only AutoID and CompanyCode map to
' NOT NULL columns; every other column accepts Nothing.
Option Strict On

Imports System.ComponentModel
Imports System.Data.Linq.Mapping
Imports System.Data.Linq

<Table(Name:="dbo.EventLogs")> _
Public Class EventLog
    Implements System.ComponentModel.INotifyPropertyChanging
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Shared across all instances; its empty property name tells listeners only that some value on
    ''' this entity is about to change.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Private _AutoID As Long

    Private _CreateDateTime As Nullable(Of Date)

    Private _ApplicationName As String

    Private _ApplicationVersion As String

    Private _Username As String

    Private _ComputerName As String

    Private _LogDescription As String

    Private _CompanyCode As String

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The database generates this identity key, and AutoSync.OnInsert copies it back into the
    ''' field after insert; before that it stays zero.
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

    ''' <summary>
    ''' SmallDateTime stores only to the minute, so a time set as 10:15:40 comes back from the
    ''' database as 10:16.
    ''' </summary>
    <Column(Storage:="_CreateDateTime", DbType:="SmallDateTime")> _
    Public Property CreateDateTime() As Nullable(Of Date)
        Get
            Return Me._CreateDateTime
        End Get
        Set(ByVal value As Nullable(Of Date))
            ' Nullable Equals treats two empty values as equal and an empty value as unequal to
            ' any date, so clearing a set date counts as a change.
            If (Me._CreateDateTime.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._CreateDateTime = value
                Me.SendPropertyChanged("CreateDateTime")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text longer than the column width, here 50 characters, makes the database reject the row
    ''' when changes are submitted.
    ''' </summary>
    <Column(Storage:="_ApplicationName", DbType:="NVarChar(50)")> _
    Public Property ApplicationName() As String
        Get
            Return Me._ApplicationName
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._ApplicationName, value) = False) Then
                Me.SendPropertyChanging()
                Me._ApplicationName = value
                Me.SendPropertyChanged("ApplicationName")
            End If
        End Set
    End Property

    <Column(Storage:="_ApplicationVersion", DbType:="NVarChar(50)")> _
    Public Property ApplicationVersion() As String
        Get
            Return Me._ApplicationVersion
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._ApplicationVersion, value) = False) Then
                Me.SendPropertyChanging()
                Me._ApplicationVersion = value
                Me.SendPropertyChanged("ApplicationVersion")
            End If
        End Set
    End Property

    <Column(Storage:="_Username", DbType:="NVarChar(50)")> _
    Public Property Username() As String
        Get
            Return Me._Username
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._Username, value) = False) Then
                Me.SendPropertyChanging()
                Me._Username = value
                Me.SendPropertyChanged("Username")
            End If
        End Set
    End Property

    <Column(Storage:="_ComputerName", DbType:="NVarChar(100)")> _
    Public Property ComputerName() As String
        Get
            Return Me._ComputerName
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._ComputerName, value) = False) Then
                Me.SendPropertyChanging()
                Me._ComputerName = value
                Me.SendPropertyChanged("ComputerName")
            End If
        End Set
    End Property

    <Column(Storage:="_LogDescription", DbType:="NVarChar(150)")> _
    Public Property LogDescription() As String
        Get
            Return Me._LogDescription
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._LogDescription, value) = False) Then
                Me.SendPropertyChanging()
                Me._LogDescription = value
                Me.SendPropertyChanged("LogDescription")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The only text column here declared NOT NULL, so an insert fails if it is still Nothing.
    ''' </summary>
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

    Public Event PropertyChanging As PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raised before a field changes so that a DataContext can take its snapshot of the original
    ''' values first.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If (Not (Me.PropertyChangingEvent Is Nothing)) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Builds new arguments on each call because, unlike the changing notification, they carry the
    ''' property's name.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As [String])
        If (Not (Me.PropertyChangedEvent Is Nothing)) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If

    End Sub

End Class
