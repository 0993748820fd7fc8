Option Strict On

Imports System.Data.Linq.Mapping
Imports System.Data.Linq
Imports System.ComponentModel

''' <summary>
''' Maps each instance to one row of dbo.Users for LINQ to SQL; the two notification interfaces let
''' a DataContext take a snapshot of a row just before its first change and then track it.
''' </summary>
<Table(Name:="dbo.Users")> _
Public Class User
	Implements INotifyPropertyChanging, INotifyPropertyChanged


#Region "Properties"
	Private _ID As Long

	''' <summary>
	''' The database assigns this identity value. LINQ to SQL leaves it out of the INSERT and,
	''' through AutoSync.OnInsert, reads it back into _ID once SubmitChanges inserts the row, so a
	''' new unsaved User holds 0 here.
	''' </summary>
	<Column(Storage:="_ID", AutoSync:=AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
	Public Property ID() As Long
		Get
			Return Me._ID
		End Get
		Set(ByVal value As Long)
			' Each scalar setter compares before notifying, so assigning an equal value raises no
			' events and does not mark the row as changed.
			If Me._ID <> value Then
				Me.SendPropertyChanging()
				Me._ID = value
				Me.SendPropertyChanged("ID")
			End If
		End Set
	End Property


	Private _Username As String

	''' <summary>
	''' Username and CompanyCode together form the key that links this user to its
	''' UserSpecificPackages rows, so changing either one changes which packages match the user.
	''' </summary>
	<Column(Storage:="_Username", DbType:="NVarChar(20) NOT NULL", CanBeNull:=False)> _
	Public Property Username() As String
		Get
			Return Me._Username
		End Get
		Set(ByVal value As String)
			' The shared String.Equals is ordinal and case-sensitive and treats two Nothing values
			' as equal, so changing only the letter case still counts as a change.
			If Not (String.Equals(Me._Username, value)) Then
				Me.SendPropertyChanging()
				Me._Username = value
				Me.SendPropertyChanged("Username")
			End If
		End Set
	End Property


	Private _Password As String

	<Column(Storage:="_Password", DbType:="NVarChar(20) NOT NULL", CanBeNull:=False)> _
	Public Property Password() As String
		Get
			Return Me._Password
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._Password, value) = False Then
				Me.SendPropertyChanging()
				Me._Password = value
				Me.SendPropertyChanged("Password")
			End If
		End Set
	End Property


	Private _FirstName As String

	<Column(Storage:="_FirstName", DbType:="NVarChar(30) NOT NULL", CanBeNull:=False)> _
	Public Property FirstName() As String
		Get
			Return Me._FirstName
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._FirstName, value) = False Then
				Me.SendPropertyChanging()
				Me._FirstName = value
				Me.SendPropertyChanged("FirstName")
			End If
		End Set
	End Property


	Private _LastName As String

	''' <summary>
	''' This column has no CanBeNull:=False or NOT NULL, so it accepts Nothing, as do the others
	''' below it that lack those settings.
	''' </summary>
	<Column(Storage:="_LastName", DbType:="NVarChar(50)")> _
	Public Property LastName() As String
		Get
			Return Me._LastName
		End Get
		Set(ByVal value As String)
			If Not (String.Equals(Me._LastName, value)) Then
				Me.SendPropertyChanging()
				Me._LastName = value
				Me.SendPropertyChanged("LastName")
			End If
		End Set
	End Property


	Private _Active As System.Nullable(Of Boolean)

	<Column(Storage:="_Active", DbType:="Bit")> _
	Public Property Active() As System.Nullable(Of Boolean)
		Get
			Return Me._Active
		End Get
		Set(ByVal value As System.Nullable(Of Boolean))
			' Nullable Equals treats two empty values as equal and an empty value as unequal to
			' any set value; for example, going from Nothing to False counts as a change.
			If Me._Active.Equals(value) = False Then
				Me.SendPropertyChanging()
				Me._Active = value
				Me.SendPropertyChanged("Active")
			End If
		End Set
	End Property


	Private _BirthDate As System.Nullable(Of System.DateTime)

	<Column(Storage:="_BirthDate", DbType:="DateTime")> _
	Public Property BirthDate() As System.Nullable(Of System.DateTime)
		Get
			Return Me._BirthDate
		End Get
		Set(ByVal value As System.Nullable(Of System.DateTime))
			If Me._BirthDate.Equals(value) = False Then
				Me.SendPropertyChanging()
				Me._BirthDate = value
				Me.SendPropertyChanged("BirthDate")
			End If
		End Set
	End Property


	Private _Email As String

	<Column(Storage:="_Email", DbType:="NVarChar(50)")> _
	Public Property Email() As String
		Get
			Return Me._Email
		End Get
		Set(ByVal value As String)
			If Not (String.Equals(Me._Email, value)) Then
				Me.SendPropertyChanging()
				Me._Email = value
				Me.SendPropertyChanged("Email")
			End If
		End Set
	End Property


	Private _Address As String

	<Column(Storage:="_Address", DbType:="NVarChar(100)")> _
	Public Property Address() As String
		Get
			Return Me._Address
		End Get
		Set(ByVal value As String)
			If Not (String.Equals(Me._Address, value)) Then
				Me.SendPropertyChanging()
				Me._Address = value
				Me.SendPropertyChanged("Address")
			End If
		End Set
	End Property


	Private _PostalCode As String

	<Column(Storage:="_PostalCode", DbType:="NVarChar(15)")> _
	Public Property PostalCode() As String
		Get
			Return Me._PostalCode
		End Get
		Set(ByVal value As String)
			If Not (String.Equals(Me._PostalCode, value)) Then
				Me.SendPropertyChanging()
				Me._PostalCode = value
				Me.SendPropertyChanged("PostalCode")
			End If
		End Set
	End Property


	Private _MobilePhone As String

	<Column(Storage:="_MobilePhone", DbType:="NVarChar(25)")> _
	Public Property MobilePhone() As String
		Get
			Return Me._MobilePhone
		End Get
		Set(ByVal value As String)
			If Not (String.Equals(Me._MobilePhone, value)) Then
				Me.SendPropertyChanging()
				Me._MobilePhone = value
				Me.SendPropertyChanged("MobilePhone")
			End If
		End Set
	End Property


	Private _HomePhone As String

	<Column(Storage:="_HomePhone", DbType:="NVarChar(25)")> _
	Public Property HomePhone() As String
		Get
			Return Me._HomePhone
		End Get
		Set(ByVal value As String)
			If Not (String.Equals(Me._HomePhone, value)) Then
				Me.SendPropertyChanging()
				Me._HomePhone = value
				Me.SendPropertyChanged("HomePhone")
			End If
		End Set
	End Property


	Private _Photo As System.Data.Linq.Binary

	''' <summary>
	''' UpdateCheck.Never keeps this column out of the WHERE clause used for optimistic concurrency
	''' on update, so a different stored image does not cause a change conflict.
	''' </summary>
	<Column(Storage:="_Photo", DbType:="Image", UpdateCheck:=UpdateCheck.Never)> _
	Public Property Photo() As System.Data.Linq.Binary
		Get
			Return Me._Photo
		End Get
		Set(ByVal value As System.Data.Linq.Binary)
			' Object.Equals handles Nothing on either side before it calls the Binary's own
			' Equals.
			If Object.Equals(Me._Photo, value) = False Then
				Me.SendPropertyChanging()
				Me._Photo = value
				Me.SendPropertyChanged("Photo")
			End If
		End Set
	End Property


	Private _Notes As String

	<Column(Storage:="_Notes", DbType:="NVarChar(100)")> _
	Public Property Notes() As String
		Get
			Return Me._Notes
		End Get
		Set(ByVal value As String)
			If Not (String.Equals(Me._Notes, value)) Then
				Me.SendPropertyChanging()
				Me._Notes = value
				Me.SendPropertyChanged("Notes")
			End If
		End Set
	End Property


	Private _GroupCode As Long

	<Column(Storage:="_GroupCode", DbType:="BigInt NOT NULL")> _
	Public Property GroupCode() As Long
		Get
			Return Me._GroupCode
		End Get
		Set(ByVal value As Long)
			' Once a UserGroup object is loaded or assigned, the key must follow that object. A
			' change to the raw code is refused with ForeignKeyReferenceAlreadyHasValueException,
			' and the group must be changed through the UserGroup property instead.
			If Me._GroupCode <> value Then
				If Me._UserGroup.HasLoadedOrAssignedValue Then
					Throw New ForeignKeyReferenceAlreadyHasValueException
				End If
				Me.SendPropertyChanging()
				Me._GroupCode = value
				Me.SendPropertyChanged("GroupCode")
			End If
		End Set
	End Property


	Private _CompanyCode As String

	<Column(Storage:="_CompanyCode", DbType:="NVarChar(20) NOT NULL", CanBeNull:=False)> _
	Public Property CompanyCode() As String
		Get
			Return Me._CompanyCode
		End Get
		Set(ByVal value As String)
			If Not (String.Equals(Me._CompanyCode, value)) Then
				Me.SendPropertyChanging()
				Me._CompanyCode = value
				Me.SendPropertyChanged("CompanyCode")
			End If
		End Set
	End Property


	Private _UserSpecificPackages As EntitySet(Of UserSpecificPackage)

	<Association(Name:="User_UserSpecificPackage", Storage:="_UserSpecificPackages", ThisKey:="Username,CompanyCode", OtherKey:="Username,CompanyCode")> _
	Public Property UserSpecificPackages() As EntitySet(Of UserSpecificPackage)
		Get
			Return Me._UserSpecificPackages
		End Get
		Set(ByVal value As EntitySet(Of UserSpecificPackage))
			' Assign replaces the set's contents with those of value. The set object itself stays
			' the one created in the constructor, so its attach and detach callbacks keep running.
			Me._UserSpecificPackages.Assign(value)
		End Set
	End Property


	Private _UserGroup As EntityRef(Of UserGroup)

	''' <summary>
	''' DeleteOnNull means that a user whose UserGroup is set to Nothing is deleted at
	''' SubmitChanges, rather than saved without a group.
	''' </summary>
	<Association(Name:="UserGroup_User", Storage:="_UserGroup", ThisKey:="GroupCode", OtherKey:="GroupCode", IsForeignKey:=True, DeleteOnNull:=True, DeleteRule:="CASCADE")> _
	Public Property UserGroup() As UserGroup
		Get
			Return Me._UserGroup.Entity
		End Get
		Set(ByVal value As UserGroup)
			Dim previousValue As UserGroup = Me._UserGroup.Entity
			' The second condition lets the very first assignment through even when it equals the
			' current empty reference, so that the reference is recorded as assigned.
			If ((Object.Equals(previousValue, value) = False) _
						OrElse (Me._UserGroup.HasLoadedOrAssignedValue = False)) Then
				Me.SendPropertyChanging()
				If (Not (previousValue) Is Nothing) Then
					' The reference is cleared before Remove, so any reentrant call back into this
					' setter with Nothing sees no change and returns at once.
					Me._UserGroup.Entity = Nothing
					previousValue.Users.Remove(Me)
				End If
				Me._UserGroup.Entity = value
				If (Not (value) Is Nothing) Then
					value.Users.Add(Me)
					' The key field is written directly because the GroupCode setter would now
					' throw, since the reference is assigned. For example, assigning a group whose
					' GroupCode is 7 leaves GroupCode at 7.
					Me._GroupCode = value.GroupCode
				Else
					' Nothing converts to 0 for a Long, so a user without a group reads GroupCode
					' 0.
					Me._GroupCode = Nothing
				End If
				Me.SendPropertyChanged("UserGroup")
			End If
		End Set
	End Property
#End Region


#Region "Notify Property Changed"
	Public Event PropertyChanging As System.ComponentModel.PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

	''' <summary>
	''' One shared instance with an empty property name serves every changing notification, which
	''' saves an allocation per set. Listeners cannot tell from it which property is about to
	''' change.
	''' </summary>
	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New System.ComponentModel.PropertyChangingEventArgs(String.Empty)

	Protected Overridable Sub SendPropertyChanging()
		' Checking the backing delegate skips the raise when no handler is attached.
		If Not (Me.PropertyChangingEvent Is Nothing) Then
			RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
		End If
	End Sub

	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
		If Not (Me.PropertyChangedEvent Is Nothing) Then
			' A fresh args object carries the specific property name, so handlers can tell which
			' column changed.
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End If
	End Sub
#End Region


	Public Sub New()
		MyBase.New()
		' The callbacks run whenever a package is added to or removed from this set, and they keep
		' each package's User reference pointing back here.
		Me._UserSpecificPackages = New EntitySet(Of UserSpecificPackage)(AddressOf Me.attach_UserSpecificPackages, AddressOf Me.detach_UserSpecificPackages)
		' The default EntityRef has no loaded or assigned value, and the GroupCode and UserGroup
		' setters rely on that starting state.
		Me._UserGroup = CType(Nothing, EntityRef(Of UserGroup))

	End Sub


#Region "Access Methods For Associations"
	Private Sub attach_UserSpecificPackages(ByVal entity As UserSpecificPackage)
		' Raising changing first lets a tracking DataContext record this user as modified before
		' the package's back reference is altered.
		Me.SendPropertyChanging()
		entity.User = Me
	End Sub


	Private Sub detach_UserSpecificPackages(ByVal entity As UserSpecificPackage)
		Me.SendPropertyChanging()
		' Clearing the package's User when it leaves the set keeps both ends of the association
		' consistent.
		entity.User = Nothing
	End Sub
#End Region
End Class
