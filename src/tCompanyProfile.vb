' Maps one row of dbo.tCompanyProfiles for LINQ to SQL: a database-generated key, a required
' company code and name, an optional address and a required expiry date. Each setter raises
' PropertyChanging, stores the value and raises PropertyChanged, but only when the value actually
' differs. It uses the same two Send helpers and shared nameless changing args as
' ProcessSelection.
Imports System.Data.Linq.Mapping
Imports System.ComponentModel

''' <summary>
''' Table : dbo.tCompanyProfiles
''' </summary>
<Table(Name:="dbo.tCompanyProfiles")> _
Public Class tCompanyProfile
    Implements INotifyPropertyChanging, INotifyPropertyChanged

#Region "Private Variable"

    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Private _AutoID As Long

    Private _CompanyCode As String

    Private _CompanyName As String

    Private _CompanyAddress As String

    ''' <summary>
    ''' A Date field never holds Nothing, so a new object starts at Date.MinValue until this is set.
    ''' </summary>
    Private _ExpiryDate As Date
#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' As in ProcessSelection, the database generates the identity value on insert and it is copied
    ''' back into _AutoID through the Storage field.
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
    ''' Has the same NVarChar(20) NOT NULL definition as ProcessSelection.CompanyCode; the setter
    ''' treats Nothing and "" as different values.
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

    <Column(Storage:="_CompanyName", DbType:="NVarChar(200) NOT NULL", CanBeNull:=False)> _
    Public Property CompanyName() As String
        Get
            Return Me._CompanyName
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._CompanyName, value) = False) Then
                Me.SendPropertyChanging()
                Me._CompanyName = value
                Me.SendPropertyChanged("CompanyName")
            End If
        End Set
    End Property

    <Column(Storage:="_CompanyAddress", DbType:="NVarChar(200)")> _
    Public Property CompanyAddress() As String
        Get
            Return Me._CompanyAddress
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._CompanyAddress, value) = False) Then
                Me.SendPropertyChanging()
                Me._CompanyAddress = value
                Me.SendPropertyChanged("CompanyAddress")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Date column type keeps only the calendar day, so any time of day assigned here is
    ''' dropped when the row is saved and reads back as midnight.
    ''' </summary>
    <Column(Storage:="_ExpiryDate", DbType:="Date NOT NULL")> _
    Public Property ExpiryDate() As Date
        Get
            Return Me._ExpiryDate
        End Get
        Set(ByVal value As Date)
            ' Date.Compare looks only at ticks and ignores Kind, so the same ticks tagged Local
            ' and Utc count as unchanged. Any tick difference, even within the same day, raises
            ' both events.
            If (Date.Compare(Me._ExpiryDate, value) <> 0) Then
                Me.SendPropertyChanging()
                Me._ExpiryDate = value
                Me.SendPropertyChanged("ExpiryDate")
            End If
        End Set
    End Property
#End Region

    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises the event with the shared nameless args, and only when a handler is attached;
    ''' subclasses may override it.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If ((Not (Me.PropertyChangingEvent) Is Nothing) _
                    = True) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As [String])
        If ((Not (Me.PropertyChangedEvent) Is Nothing) _
                    = True) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub

End Class
