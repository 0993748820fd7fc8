' Maps two tables as LINQ to SQL entities whose setters raise PropertyChanging before a field
' changes and PropertyChanged after it, so a DataContext can track edits and submit only what
' changed. UserSpecificPackage has a composite key of Username, PackageAutoID and CompanyCode. Two
' of those key parts, Username and CompanyCode, also form a foreign key to User through an
' EntityRef. Its User property keeps both sides of that link in step and copies the key values
' over. ProcessSecureSetting stands alone with a database-generated identity key. Every setter
' compares first, so assigning an unchanged value raises no events.
Imports System.Data.Linq.Mapping
Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Linq.Expressions

''' <summary>
''' Rows are identified by all three IsPrimaryKey columns together, so two rows may share a Username
''' and CompanyCode as long as PackageAutoID differs.
''' </summary>
<Table(Name:="dbo.UserSpecificPackages")> _
Public Class UserSpecificPackage
    Implements INotifyPropertyChanging, INotifyPropertyChanged

    ''' <summary>
    ''' One shared instance with an empty property name is reused for every PropertyChanging event,
    ''' so signalling a pending change allocates nothing.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Private _Username As String

    Private _PackageAutoID As Long

    Private _PackageName As String

    Private _CompanyCode As String

    ''' <summary>
    ''' Holds the related User once it has been loaded or assigned; Username and CompanyCode must
    ''' always match this entity's keys.
    ''' </summary>
    Private _User As EntityRef(Of User)

    Public Sub New()
        MyBase.New()
        ' A fresh EntityRef reports HasLoadedOrAssignedValue as False, which is what allows the
        ' key setters to run before any User is attached.
        Me._User = New EntityRef(Of User)()
    End Sub

    <Column(Storage:="_Username", DbType:="NVarChar(20) NOT NULL", CanBeNull:=False, IsPrimaryKey:=True)> _
    Public Property Username() As String
        Get
            Return Me._Username
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._Username, value) = False) Then
                ' Once a User is attached, the key fields are owned by the association, so
                ' changing Username directly would leave the key and the reference disagreeing;
                ' change the User property instead.
                If Me._User.HasLoadedOrAssignedValue Then
                    Throw New ForeignKeyReferenceAlreadyHasValueException()
                End If
                Me.SendPropertyChanging()
                Me._Username = value
                Me.SendPropertyChanged("Username")
            End If
        End Set
    End Property

    ''' <summary>
    ''' PackageAutoID is part of the key but not of the foreign key and is not database-generated,
    ''' so the caller must set it before insert.
    ''' </summary>
    <Column(Storage:="_PackageAutoID", DbType:="BigInt NOT NULL", IsPrimaryKey:=True)> _
    Public Property PackageAutoID() As Long
        Get
            Return Me._PackageAutoID
        End Get
        Set(ByVal value As Long)
            If ((Me._PackageAutoID = value) = False) Then
                Me.SendPropertyChanging()
                Me._PackageAutoID = value
                Me.SendPropertyChanged("PackageAutoID")
            End If
        End Set
    End Property

    <Column(Storage:="_PackageName", DbType:="NVarChar(100)")> _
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

    <Column(Storage:="_CompanyCode", DbType:="NVarChar(20) NOT NULL", CanBeNull:=False, IsPrimaryKey:=True)> _
    Public Property CompanyCode() As String
        Get
            Return Me._CompanyCode
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._CompanyCode, value) = False) Then
                ' Same guard as Username: CompanyCode is half of the foreign key, so it cannot be
                ' changed while a User is attached.
                If Me._User.HasLoadedOrAssignedValue Then
                    Throw New ForeignKeyReferenceAlreadyHasValueException()
                End If
                Me.SendPropertyChanging()
                Me._CompanyCode = value
                Me.SendPropertyChanged("CompanyCode")
            End If
        End Set
    End Property

    ''' <summary>
    ''' DeleteOnNull True means that setting User to Nothing marks this row for deletion on submit,
    ''' not just for an update with empty keys.
    ''' </summary>
    <Association(Name:="User_UserSpecificPackage", Storage:="_User", ThisKey:="Username,CompanyCode", OtherKey:="Username,CompanyCode", IsForeignKey:=True, DeleteRule:="CASCADE", DeleteOnNull:=True)> _
    Public Property User() As User
        Get
            Return Me._User.Entity
        End Get
        Set(ByVal value As User)
            Dim previousValue As User = Me._User.Entity
            ' The second test lets the first assignment through even when the value equals the
            ' current one, such as Nothing onto an unloaded reference, so the EntityRef becomes
            ' marked as assigned.
            If ((Object.Equals(previousValue, value) = False) _
                        OrElse (Me._User.HasLoadedOrAssignedValue = False)) Then
                Me.SendPropertyChanging()
                ' The reference is cleared before the old owner's collection is updated, so this
                ' row is already detached from the old User by the time that collection changes.
                If (Not (previousValue) Is Nothing) Then
                    Me._User.Entity = Nothing
                    previousValue.UserSpecificPackages.Remove(Me)
                End If
                Me._User.Entity = value
                If (Not (value) Is Nothing) Then
                    value.UserSpecificPackages.Add(Me)
                    ' Keys are written to the fields rather than through Username and CompanyCode,
                    ' because those setters would throw now that _User holds a value.
                    Me._Username = value.Username
                    Me._CompanyCode = value.CompanyCode
                Else
                    ' Clearing both keys together leaves the row with no partial foreign key once
                    ' the User is removed.
                    Me._Username = Nothing
                    Me._CompanyCode = Nothing
                End If
                Me.SendPropertyChanged("User")
            End If
        End Set
    End Property

    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Must run before a field is written so that a tracking DataContext can record the original
    ''' value first.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If (Not (Me.PropertyChangingEvent) Is Nothing) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Raised after the write with the property name, so listeners read the new value.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As [String])
        If (Not (Me.PropertyChangedEvent) Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

''' <summary>
''' Stand-alone entity with no associations; every column except HandleBy is required.
''' </summary>
<Table(Name:="dbo.ProcessSecureSettings")> _
Public Class ProcessSecureSetting
    Implements INotifyPropertyChanging, INotifyPropertyChanged

    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Private _AutoID As Long

    Private _ProcessName As String

    Private _VariableName As String

    Private _VariableValue As String

    Private _CompanyCode As String

    Private _HandleBy As String

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' IsDbGenerated with AutoSync.OnInsert means the database assigns AutoID and the value is read
    ''' back into this object after insert, so any value set before inserting is not used.
    ''' </summary>
    <Column(Storage:="_AutoID", AutoSync:=AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property AutoID() As Long
        Get
            Return Me._AutoID
        End Get
        Set(ByVal value As Long)
            If ((Me._AutoID = value) = False) Then
                Me.SendPropertyChanging()
                Me._AutoID = value
                Me.SendPropertyChanged("AutoID")
            End If
        End Set
    End Property

    <Column(Storage:="_ProcessName", DbType:="NVarChar(150) NOT NULL", CanBeNull:=False)> _
    Public Property ProcessName() As String
        Get
            Return Me._ProcessName
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._ProcessName, value) = False) Then
                Me.SendPropertyChanging()
                Me._ProcessName = value
                Me.SendPropertyChanged("ProcessName")
            End If
        End Set
    End Property

    <Column(Storage:="_VariableName", DbType:="NVarChar(50) NOT NULL", CanBeNull:=False)> _
    Public Property VariableName() As String
        Get
            Return Me._VariableName
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._VariableName, value) = False) Then
                Me.SendPropertyChanging()
                Me._VariableName = value
                Me.SendPropertyChanged("VariableName")
            End If
        End Set
    End Property

    <Column(Storage:="_VariableValue", DbType:="NVarChar(250) NOT NULL", CanBeNull:=False)> _
    Public Property VariableValue() As String
        Get
            Return Me._VariableValue
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._VariableValue, value) = False) Then
                Me.SendPropertyChanging()
                Me._VariableValue = value
                Me.SendPropertyChanged("VariableValue")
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

    ''' <summary>
    ''' HandleBy is the only column here that allows NULL.
    ''' </summary>
    <Column(Storage:="_HandleBy", DbType:="NVarChar(20)")> _
    Public Property HandleBy() As String
        Get
            Return Me._HandleBy
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._HandleBy, value) = False) Then
                Me.SendPropertyChanging()
                Me._HandleBy = value
                Me.SendPropertyChanged("HandleBy")
            End If
        End Set
    End Property

    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Same notification pair as UserSpecificPackage, raised only when a setter detects a real
    ''' change.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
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
