' LINQ to SQL entity classes for three tables: feature groups, which nest through UnderGroupCode,
' features that each belong to one group, and navigator bar buttons that may belong to a navigator
' group. Every column or reference change raises PropertyChanging before the field is written and
' PropertyChanged after it, so a DataContext can track the edit. The two ends of each association
' are kept in step. The child's reference setter removes the child from its old parent's set, adds
' it to the new one and copies the key. The parent's EntitySet attach and detach callbacks route
' through that same setter. Once a reference is loaded or assigned, its raw key column can no
' longer be set directly.
Option Explicit On

Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.ComponentModel


<Table(Name:="dbo.tFeatureGroups")> _
Public Class tFeatureGroup
	Implements INotifyPropertyChanging, INotifyPropertyChanged

	''' <summary>
	''' One shared args instance is reused for every PropertyChanging raise. Its empty property name
	''' means listeners are not told which member is about to change.
	''' </summary>
	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

	Private _FeatureGroupCode As String

	Private _Description As String

	Private _UnderGroupCode As String

	''' <summary>
	''' Child groups are those whose UnderGroupCode equals this group's FeatureGroupCode, the other
	''' end of the association declared on tFeatureGroup below.
	''' </summary>
	Private _tFeatureGroups As EntitySet(Of tFeatureGroup)

	Private _tFeatures As EntitySet(Of tFeature)

	Private _tFeatureGroup As EntityRef(Of tFeatureGroup)

	Public Sub New()
		MyBase.New()
		' The callbacks run when an entity is added to or removed from the set, which lets the
		' child's own reference and key follow the collection edit.
		Me._tFeatureGroups = New EntitySet(Of tFeatureGroup)(AddressOf Me.attach_tFeatureGroups, AddressOf Me.detach_tFeatureGroups)
		Me._tFeatures = New EntitySet(Of tFeature)(AddressOf Me.attach_tFeatures, AddressOf Me.detach_tFeatures)
		Me._tFeatureGroup = New EntityRef(Of tFeatureGroup)
	End Sub

	<Column(Storage:="_FeatureGroupCode", DbType:="NChar(9) NOT NULL", CanBeNull:=False, IsPrimaryKey:=true)> _
	Public Property FeatureGroupCode() As String
		Get
			Return Me._FeatureGroupCode
		End Get
		Set
			' String.Equals compares by value and treats two Nothings as equal, so assigning the
			' current value raises no events. Nothing and an empty string still count as
			' different.
			If String.Equals(Me._FeatureGroupCode, value) = false Then
				Me.SendPropertyChanging
				Me._FeatureGroupCode = value
				Me.SendPropertyChanged("FeatureGroupCode")
			End If
		End Set
	End Property

	<Column(Storage:="_Description", DbType:="NVarChar(50)")> _
	Public Property Description() As String
		Get
			Return Me._Description
		End Get
		Set
			If String.Equals(Me._Description, value) = false Then
				Me.SendPropertyChanging
				Me._Description = value
				Me.SendPropertyChanged("Description")
			End If
		End Set
	End Property

	''' <summary>
	''' This column is nullable. A group whose UnderGroupCode is Nothing has no parent row.
	''' </summary>
	<Column(Storage:="_UnderGroupCode", DbType:="NChar(9)")> _
	Public Property UnderGroupCode() As String
		Get
			Return Me._UnderGroupCode
		End Get
		Set
			If String.Equals(Me._UnderGroupCode, value) = false Then
				' After the parent reference has been loaded or assigned, the key can only change
				' through the tFeatureGroup property, so key and reference never disagree. For
				' example, after g.tFeatureGroup = p, setting g.UnderGroupCode to a different code
				' throws ForeignKeyReferenceAlreadyHasValueException.
				If Me._tFeatureGroup.HasLoadedOrAssignedValue Then
					Throw New ForeignKeyReferenceAlreadyHasValueException
				End If
				Me.SendPropertyChanging
				Me._UnderGroupCode = value
				Me.SendPropertyChanged("UnderGroupCode")
			End If
		End Set
	End Property

	''' <summary>
	''' This has the same association name as the tFeatureGroup property, so the two are the parent
	''' and child ends of one self-relation.
	''' </summary>
	<Association(Name:="tFeatureGroup_tFeatureGroup", Storage:="_tFeatureGroups", ThisKey:="FeatureGroupCode", OtherKey:="UnderGroupCode")> _
	Public Property tFeatureGroups() As EntitySet(Of tFeatureGroup)
		Get
			Return Me._tFeatureGroups
		End Get
		Set
			' Assign replaces the contents of the existing EntitySet instead of swapping the
			' instance, so the callbacks wired in the constructor stay attached.
			Me._tFeatureGroups.Assign(value)
		End Set
	End Property

	<Association(Name:="tFeatureGroup_tFeature", Storage:="_tFeatures", ThisKey:="FeatureGroupCode", OtherKey:="FeatureGroupCode")> _
	Public Property tFeatures() As EntitySet(Of tFeature)
		Get
			Return Me._tFeatures
		End Get
		Set
			Me._tFeatures.Assign(value)
		End Set
	End Property

	<Association(Name:="tFeatureGroup_tFeatureGroup", Storage:="_tFeatureGroup", ThisKey:="UnderGroupCode", OtherKey:="FeatureGroupCode", IsForeignKey:=true)> _
	Public Property tFeatureGroup() As tFeatureGroup
		Get
			Return Me._tFeatureGroup.Entity
		End Get
		Set
			Dim previousValue As tFeatureGroup = Me._tFeatureGroup.Entity
			' The OrElse also lets the body run when the reference was never loaded or assigned.
			' Assigning Nothing then still marks the reference as assigned and clears the key.
			If ((Object.Equals(previousValue, value) = false) _
						OrElse (Me._tFeatureGroup.HasLoadedOrAssignedValue = false)) Then
				Me.SendPropertyChanging
				' The reference is cleared before the Remove call. Remove triggers
				' detach_tFeatureGroups, which sets this property to Nothing again, and that
				' nested call then sees previous and new values both Nothing on an assigned
				' reference, so it returns without recursing.
				If (Not (previousValue) Is Nothing) Then
					Me._tFeatureGroup.Entity = Nothing
					previousValue.tFeatureGroups.Remove(Me)
				End If
				' The entity is stored before the Add call for the same reason. When
				' attach_tFeatureGroups sets entity.tFeatureGroup = value, the nested setter finds
				' the value unchanged and stops.
				Me._tFeatureGroup.Entity = value
				If (Not (value) Is Nothing) Then
					value.tFeatureGroups.Add(Me)
					' The key is written to the field, not through UnderGroupCode, because that
					' setter would throw now that the reference is assigned. No UnderGroupCode
					' change event is raised here.
					Me._UnderGroupCode = value.FeatureGroupCode
				Else
					Me._UnderGroupCode = Nothing
				End If
				Me.SendPropertyChanged("tFeatureGroup")
			End If
		End Set
	End Property

	Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging
	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Both helpers are Overridable, so a subclass can intercept notifications. Callers invoke this
    ''' one before mutating and SendPropertyChanged after.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If (Not (PropertyChangingEvent) Is Nothing) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
        If (Not (PropertyChangedEvent) Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub

    ''' <summary>
    ''' Adding a child to this set hands the work to the child's tFeatureGroup setter. That setter
    ''' detaches the child from any previous parent and copies this group's code into its
    ''' UnderGroupCode.
    ''' </summary>
    Private Sub attach_tFeatureGroups(ByVal entity As tFeatureGroup)
        Me.SendPropertyChanging
        entity.tFeatureGroup = Me
    End Sub

    ''' <summary>
    ''' Removing a child from the set clears its parent reference, which in turn sets its
    ''' UnderGroupCode to Nothing.
    ''' </summary>
    Private Sub detach_tFeatureGroups(ByVal entity As tFeatureGroup)
        Me.SendPropertyChanging
        entity.tFeatureGroup = Nothing
    End Sub

    ''' <summary>
    ''' This is the same hand-off for features: the feature's tFeatureGroup setter updates its
    ''' FeatureGroupCode and its membership in the old group's set.
    ''' </summary>
    Private Sub attach_tFeatures(ByVal entity As tFeature)
        Me.SendPropertyChanging
        entity.tFeatureGroup = Me
    End Sub

    Private Sub detach_tFeatures(ByVal entity As tFeature)
        Me.SendPropertyChanging
        entity.tFeatureGroup = Nothing
    End Sub
End Class

''' <summary>
''' Each feature is keyed by FeatureName and must belong to exactly one feature group, since its
''' group key column is NOT NULL.
''' </summary>
<Table(Name:="dbo.tFeatures")> _
Public Class tFeature
	Implements INotifyPropertyChanging, INotifyPropertyChanged

	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

	Private _FeatureName As string

	Private _Description As string

	Private _FeatureGroupCode As string

	Private _tFeatureGroup As EntityRef(Of tFeatureGroup)

	''' <summary>
	''' This set holds the AllowUseFeature rows whose FeatureName matches this feature's
	''' FeatureName.
	''' </summary>
	Private _AllowUseFeatures As EntitySet(Of AllowUseFeature)

    Public Sub New()
        MyBase.New()
		Me._AllowUseFeatures = New EntitySet(Of AllowUseFeature)(AddressOf Me.attach_AllowUseFeatures, AddressOf Me.detach_AllowUseFeatures)
		Me._tFeatureGroup = New EntityRef(Of tFeatureGroup)
    End Sub

	<Column(Storage:="_FeatureName", DbType:="NVarChar(30) NOT NULL", CanBeNull:=false, IsPrimaryKey:=true)> _
	Public Property FeatureName() As String
		Get
			Return Me._FeatureName
		End Get
		Set
			If String.Equals(Me._FeatureName, value) = false Then
				Me.SendPropertyChanging
				Me._FeatureName = value
				Me.SendPropertyChanged("FeatureName")
			End If
		End Set
	End Property

	<Column(Storage:="_Description", DbType:="NVarChar(100)")> _
	Public Property Description() As String
		Get
			Return Me._Description
		End Get
		Set
			If String.Equals(Me._Description, value) = false Then
				Me.SendPropertyChanging
				Me._Description = value
				Me.SendPropertyChanged("Description")
			End If
		End Set
	End Property

	''' <summary>
	''' The column is NOT NULL, yet the tFeatureGroup setter may store Nothing here. DeleteOnNull on
	''' that association makes LINQ to SQL delete such an orphaned feature on submit instead of
	''' saving a null key.
	''' </summary>
	<Column(Storage:="_FeatureGroupCode", DbType:="NChar(9) NOT NULL", CanBeNull:=false)> _
	Public Property FeatureGroupCode() As String
		Get
			Return Me._FeatureGroupCode
		End Get
		Set
			If String.Equals(Me._FeatureGroupCode, value) = false Then
				' As with UnderGroupCode, the key is locked once the group reference is loaded or
				' assigned, and must then be changed through tFeatureGroup.
				If Me._tFeatureGroup.HasLoadedOrAssignedValue Then
					Throw New ForeignKeyReferenceAlreadyHasValueException
				End If
				Me.SendPropertyChanging
				Me._FeatureGroupCode = value
				Me.SendPropertyChanged("FeatureGroupCode")
			End If
		End Set
	End Property

	<Association(Name:="tFeature_AllowUseFeature", Storage:="_AllowUseFeatures", ThisKey:="FeatureName", OtherKey:="FeatureName")> _
	Public Property AllowUseFeatures() As EntitySet(Of AllowUseFeature)
		Get
			Return Me._AllowUseFeatures
		End Get
		Set
			Me._AllowUseFeatures.Assign(value)
		End Set
	End Property

	''' <summary>
	''' DeleteOnNull means that setting this reference to Nothing, or removing the feature from its
	''' group's tFeatures set, schedules the feature for deletion.
	''' </summary>
	<Association(Name:="tFeatureGroup_tFeature", Storage:="_tFeatureGroup", ThisKey:="FeatureGroupCode", OtherKey:="FeatureGroupCode", IsForeignKey:=true, DeleteRule:="CASCADE", DeleteOnNull:=true)> _
	Public Property tFeatureGroup() As tFeatureGroup
		Get
			Return Me._tFeatureGroup.Entity
		End Get
		Set
			Dim previousValue As tFeatureGroup = Me._tFeatureGroup.Entity
			If ((Object.Equals(previousValue, value) = false) _
						OrElse (Me._tFeatureGroup.HasLoadedOrAssignedValue = false)) Then
				Me.SendPropertyChanging
				If (Not (previousValue) Is Nothing) Then
					Me._tFeatureGroup.Entity = Nothing
					' The reference is cleared first, so the detach_tFeatures call this Remove
					' triggers finds nothing to change and returns.
					previousValue.tFeatures.Remove(Me)
				End If
				Me._tFeatureGroup.Entity = value
				If (Not (value) Is Nothing) Then
					' The entity is set before the Add call, so the attach callback's nested
					' assignment sees an unchanged value and stops.
					value.tFeatures.Add(Me)
					Me._FeatureGroupCode = value.FeatureGroupCode
				Else
					Me._FeatureGroupCode = Nothing
				End If
				Me.SendPropertyChanged("tFeatureGroup")
			End If
		End Set
	End Property

	Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging
	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub SendPropertyChanging()
        If (Not (PropertyChangingEvent) Is Nothing) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
        If (Not (PropertyChangedEvent) Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub

    ''' <summary>
    ''' Adding an AllowUseFeature row here sets its tFeature reference to this feature, which keeps
    ''' that row's side of the association in step.
    ''' </summary>
    Private Sub attach_AllowUseFeatures(ByVal entity As AllowUseFeature)
        Me.SendPropertyChanging
        entity.tFeature = Me
    End Sub

    Private Sub detach_AllowUseFeatures(ByVal entity As AllowUseFeature)
        Me.SendPropertyChanging
        entity.tFeature = Nothing
    End Sub
End Class

''' <summary>
''' Each navigator bar button is keyed by ButtonName and may belong to a navigator group through the
''' nullable NavigatorGroupCode.
''' </summary>
<Table(Name:="dbo.tNavigatorBarButtons")> _
Public Class tNavigatorBarButton
	Implements INotifyPropertyChanging, INotifyPropertyChanged

	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

	Private _ButtonName As String

	Private _Description As String

	Private _NavigatorGroupCode As String

	Private _tNavigatorGroup As EntityRef(Of tNavigatorGroup)

	''' <summary>
	''' This set holds the AllowUseNavigatorBarButton rows that share this button's ButtonName.
	''' </summary>
	Private _AllowUseNavigatorBarButtons As EntitySet(Of AllowUseNavigatorBarButton)

    Public Sub New()
        MyBase.New()
		Me._AllowUseNavigatorBarButtons = New EntitySet(Of AllowUseNavigatorBarButton)(AddressOf Me.attach_AllowUseNavigatorBarButtons, AddressOf Me.detach_AllowUseNavigatorBarButtons)
		Me._tNavigatorGroup = New EntityRef(Of tNavigatorGroup)
    End Sub

	<Column(Storage:="_ButtonName", DbType:="NVarChar(30) NOT NULL", CanBeNull:=false, IsPrimaryKey:=true)> _
	Public Property ButtonName() As String
		Get
			Return Me._ButtonName
		End Get
		Set
			If String.Equals(Me._ButtonName, value) = false Then
				Me.SendPropertyChanging
				Me._ButtonName = value
				Me.SendPropertyChanged("ButtonName")
			End If
		End Set
	End Property

	<Column(Storage:="_Description", DbType:="NVarChar(100)")> _
	Public Property Description() As String
		Get
			Return Me._Description
		End Get
		Set
			If String.Equals(Me._Description, value) = false Then
				Me.SendPropertyChanging
				Me._Description = value
				Me.SendPropertyChanged("Description")
			End If
		End Set
	End Property

	<Column(Storage:="_NavigatorGroupCode", DbType:="NChar(9)")> _
	Public Property NavigatorGroupCode() As String
		Get
			Return Me._NavigatorGroupCode
		End Get
		Set
			If String.Equals(Me._NavigatorGroupCode, value) = false Then
				' The key is locked once tNavigatorGroup is loaded or assigned, so group changes
				' must go through that property.
				If Me._tNavigatorGroup.HasLoadedOrAssignedValue Then
					Throw New ForeignKeyReferenceAlreadyHasValueException
				End If
				Me.SendPropertyChanging
				Me._NavigatorGroupCode = value
				Me.SendPropertyChanged("NavigatorGroupCode")
			End If
		End Set
	End Property

	<Association(Name:="tNavigatorBarButton_AllowUseNavigatorBarButton", Storage:="_AllowUseNavigatorBarButtons", ThisKey:="ButtonName", OtherKey:="ButtonName")> _
	Public Property AllowUseNavigatorBarButtons() As EntitySet(Of AllowUseNavigatorBarButton)
		Get
			Return Me._AllowUseNavigatorBarButtons
		End Get
		Set
			Me._AllowUseNavigatorBarButtons.Assign(value)
		End Set
	End Property

	''' <summary>
	''' This association has no DeleteOnNull. Setting the group to Nothing keeps the button and
	''' saves a null NavigatorGroupCode, which the nullable column allows.
	''' </summary>
	<Association(Name:="tNavigatorGroup_tNavigatorBarButton", Storage:="_tNavigatorGroup", ThisKey:="NavigatorGroupCode", OtherKey:="NavigatorGroupCode", IsForeignKey:=true, DeleteRule:="CASCADE")> _
	Public Property tNavigatorGroup() As tNavigatorGroup
		Get
			Return Me._tNavigatorGroup.Entity
		End Get
		Set
			Dim previousValue As tNavigatorGroup = Me._tNavigatorGroup.Entity
			If ((Object.Equals(previousValue, value) = false) _
						OrElse (Me._tNavigatorGroup.HasLoadedOrAssignedValue = false)) Then
				Me.SendPropertyChanging
				' The clear-then-Remove and set-then-Add order below stops the navigator group's
				' own set callbacks from re-entering this setter.
				If (Not (previousValue) Is Nothing) Then
					Me._tNavigatorGroup.Entity = Nothing
					previousValue.tNavigatorBarButtons.Remove(Me)
				End If
				Me._tNavigatorGroup.Entity = value
				If (Not (value) Is Nothing) Then
					value.tNavigatorBarButtons.Add(Me)
					' The key is copied into the field directly, because the NavigatorGroupCode
					' setter would throw once the reference is assigned.
					Me._NavigatorGroupCode = value.NavigatorGroupCode
				Else
					Me._NavigatorGroupCode = Nothing
				End If
				Me.SendPropertyChanged("tNavigatorGroup")
			End If
		End Set
	End Property

	Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging
	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub SendPropertyChanging()
        If (Not (PropertyChangingEvent) Is Nothing) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
        If (Not (PropertyChangedEvent) Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub

    ''' <summary>
    ''' Adding a row to AllowUseNavigatorBarButtons points its tNavigatorBarButton at this button.
    ''' Removing a row clears that reference.
    ''' </summary>
    Private Sub attach_AllowUseNavigatorBarButtons(ByVal entity As AllowUseNavigatorBarButton)
        Me.SendPropertyChanging
        entity.tNavigatorBarButton = Me
    End Sub

    Private Sub detach_AllowUseNavigatorBarButtons(ByVal entity As AllowUseNavigatorBarButton)
        Me.SendPropertyChanging
        entity.tNavigatorBarButton = Nothing
    End Sub
End Class
