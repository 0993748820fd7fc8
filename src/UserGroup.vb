' Maps one row of dbo.UserGroups to a LINQ to SQL entity and exposes the group's rows in three
' related tables, each joined on GroupCode. Scalar setters follow the same sequence: compare,
' raise PropertyChanging, write the field, then raise PropertyChanged. Each child collection is an
' EntitySet built in the constructor with an attach and a detach callback. Adding an entity to a
' set calls attach, which points the child's UserGroup at this group. Removing it calls detach,
' which clears that reference, so the child's side of the relation follows whatever the caller
' does to the collection.
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.UserGroups")> _
Public Class UserGroup
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Shared and reused for every PropertyChanging raise; its empty property name means listeners
    ''' are not told which member is changing.
    ''' </summary>
    Private Shared emptyChangingEventArgs As Global.System.ComponentModel.PropertyChangingEventArgs = New Global.System.ComponentModel.PropertyChangingEventArgs(String.Empty)

    Private _GroupCode As Long

    Private _GroupName As String

    Private _Description As String

    Private _CompanyCode As String

    ''' <summary>
    ''' Created once in the constructor and never replaced; the property setter copies into it with
    ''' Assign, so the callbacks wired at construction stay in force.
    ''' </summary>
    Private _AllowUseFeatures As EntitySet(Of AllowUseFeature)

    Private _AllowUseNavigatorBarButtons As EntitySet(Of AllowUseNavigatorBarButton)

    Private _Users As EntitySet(Of User)

    Public Sub New()
        MyBase.New()
        ' The callbacks must be wired here, before any entity can be added, or adding a child
        ' would leave its UserGroup reference unset.
        Me._AllowUseFeatures = New EntitySet(Of AllowUseFeature)(New Action(Of AllowUseFeature)(AddressOf Me.attach_AllowUseFeatures), New Action(Of AllowUseFeature)(AddressOf Me.detach_AllowUseFeatures))
        Me._AllowUseNavigatorBarButtons = New EntitySet(Of AllowUseNavigatorBarButton)(New Action(Of AllowUseNavigatorBarButton)(AddressOf Me.attach_AllowUseNavigatorBarButtons), New Action(Of AllowUseNavigatorBarButton)(AddressOf Me.detach_AllowUseNavigatorBarButtons))
        Me._Users = New EntitySet(Of User)(New Action(Of User)(AddressOf Me.attach_Users), New Action(Of User)(AddressOf Me.detach_Users))
    End Sub

    ''' <summary>
    ''' Database identity key, copied back after insert through AutoSync OnInsert; the three child
    ''' associations match their own GroupCode against this value, so an uninserted group still
    ''' reads 0.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_GroupCode", AutoSync:=AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property GroupCode() As Long
        Get
            Return Me._GroupCode
        End Get
        Set(value As Long)
            If ((Me._GroupCode = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._GroupCode = value
                Me.SendPropertyChanged("GroupCode")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_GroupName", DbType:="NVarChar(30) NOT NULL", CanBeNull:=False)> _
    Public Property GroupName() As String
        Get
            Return Me._GroupName
        End Get
        Set(value As String)
            If (String.Equals(Me._GroupName, value) = False) Then
                Me.SendPropertyChanging()
                Me._GroupName = value
                Me.SendPropertyChanged("GroupName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other text columns this one allows NULL, so Nothing is a valid stored value here.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_Description", DbType:="NVarChar(100)")> _
    Public Property Description() As String
        Get
            Return Me._Description
        End Get
        Set(value As String)
            If (String.Equals(Me._Description, value) = False) Then
                Me.SendPropertyChanging()
                Me._Description = value
                Me.SendPropertyChanged("Description")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_CompanyCode", DbType:="NVarChar(20) NOT NULL", CanBeNull:=False)> _
    Public Property CompanyCode() As String
        Get
            Return Me._CompanyCode
        End Get
        Set(value As String)
            If (String.Equals(Me._CompanyCode, value) = False) Then
                Me.SendPropertyChanging()
                Me._CompanyCode = value
                Me.SendPropertyChanged("CompanyCode")
            End If
        End Set
    End Property

    ''' <summary>
    ''' One-to-many link: each AllowUseFeature whose GroupCode equals this group's GroupCode belongs
    ''' to this set.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="UserGroup_AllowUseFeature", Storage:="_AllowUseFeatures", ThisKey:="GroupCode", OtherKey:="GroupCode")> _
    Public Property AllowUseFeatures() As EntitySet(Of AllowUseFeature)
        Get
            Return Me._AllowUseFeatures
        End Get
        Set(value As EntitySet(Of AllowUseFeature))
            ' Assign replaces the contents of the existing set rather than the set object, so the
            ' detach callback runs for entities taken out and the attach callback for entities put
            ' in.
            Me._AllowUseFeatures.Assign(value)
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="UserGroup_AllowUseNavigatorBarButton", Storage:="_AllowUseNavigatorBarButtons", ThisKey:="GroupCode", OtherKey:="GroupCode")> _
    Public Property AllowUseNavigatorBarButtons() As EntitySet(Of AllowUseNavigatorBarButton)
        Get
            Return Me._AllowUseNavigatorBarButtons
        End Get
        Set(value As EntitySet(Of AllowUseNavigatorBarButton))
            Me._AllowUseNavigatorBarButtons.Assign(value)
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="UserGroup_User", Storage:="_Users", ThisKey:="GroupCode", OtherKey:="GroupCode")> _
    Public Property Users() As EntitySet(Of User)
        Get
            Return Me._Users
        End Get
        Set(value As EntitySet(Of User))
            Me._Users.Assign(value)
        End Set
    End Property

    Public Event PropertyChanging As Global.System.ComponentModel.PropertyChangingEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raised by the scalar setters and by every attach and detach callback, always before the
    ''' field or relation is touched.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If ((Me.PropertyChangingEvent Is Nothing) _
                    = False) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    Protected Overridable Sub SendPropertyChanged(propertyName As [String])
        If ((Me.PropertyChangedEvent Is Nothing) _
                    = False) Then
            RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub

    ''' <summary>
    ''' Runs when an AllowUseFeature is added to the set; PropertyChanging is raised on this group
    ''' first, then the child is pointed at this group.
    ''' </summary>
    Private Sub attach_AllowUseFeatures(entity As AllowUseFeature)
        Me.SendPropertyChanging()
        entity.UserGroup = Me
    End Sub

    ''' <summary>
    ''' Runs when a feature is removed from the set and clears the child's reference to this group,
    ''' the reverse of attach_AllowUseFeatures.
    ''' </summary>
    Private Sub detach_AllowUseFeatures(entity As AllowUseFeature)
        Me.SendPropertyChanging()
        entity.UserGroup = Nothing
    End Sub

    ''' <summary>
    ''' Same pattern as attach_AllowUseFeatures, for the navigator bar button set.
    ''' </summary>
    Private Sub attach_AllowUseNavigatorBarButtons(entity As AllowUseNavigatorBarButton)
        Me.SendPropertyChanging()
        entity.UserGroup = Me
    End Sub

    Private Sub detach_AllowUseNavigatorBarButtons(entity As AllowUseNavigatorBarButton)
        Me.SendPropertyChanging()
        entity.UserGroup = Nothing
    End Sub

    ''' <summary>
    ''' Same pattern for Users: adding a user to this set points that user's UserGroup here, and
    ''' removing it clears that reference.
    ''' </summary>
    Private Sub attach_Users(entity As User)
        Me.SendPropertyChanging()
        entity.UserGroup = Me
    End Sub

    Private Sub detach_Users(entity As User)
        Me.SendPropertyChanging()
        entity.UserGroup = Nothing
    End Sub
End Class
