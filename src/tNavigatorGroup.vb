' Maps dbo.tNavigatorGroups to a LINQ to SQL entity that forms a tree of navigator groups.
' UnderGroupCode holds the parent's NavigatorGroupCode, tNavigatorGroup holds the parent object
' and tNavigatorGroups holds the children. tNavigatorBarButtons holds the buttons that belong to
' the group. The parent setter and the children set's attach and detach callbacks call into each
' other, so editing either side updates the parent reference, the children set and the
' UnderGroupCode key together.
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.tNavigatorGroups")> _
Public Class tNavigatorGroup
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged

    Private Shared emptyChangingEventArgs As System.ComponentModel.PropertyChangingEventArgs = New System.ComponentModel.PropertyChangingEventArgs(String.Empty)

    Private _NavigatorGroupCode As String
    Private _Description As String
    Private _UnderGroupCode As String
    Private _tNavigatorBarButtons As EntitySet(Of tNavigatorBarButton)
    Private _tNavigatorGroups As EntitySet(Of tNavigatorGroup)
    ''' <summary>
    ''' Reference to the parent group; Nothing with HasLoadedOrAssignedValue false means the parent
    ''' has been neither loaded nor assigned yet.
    ''' </summary>
    Private _tNavigatorGroup As EntityRef(Of tNavigatorGroup)

    Public Sub New()
        MyBase.New()
        Me._tNavigatorBarButtons = New EntitySet(Of tNavigatorBarButton)(AddressOf Me.attach_tNavigatorBarButtons, AddressOf Me.detach_tNavigatorBarButtons)
        Me._tNavigatorGroups = New EntitySet(Of tNavigatorGroup)(AddressOf Me.attach_tNavigatorGroups, AddressOf Me.detach_tNavigatorGroups)
        Me._tNavigatorGroup = Nothing
    End Sub

    ''' <summary>
    ''' Primary key supplied by the caller, not generated; children copy it into their
    ''' UnderGroupCode and buttons match on it.
    ''' </summary>
    <Column(Storage:="_NavigatorGroupCode", DbType:="NChar(9) NOT NULL", CanBeNull:=False, IsPrimaryKey:=True)> _
    Public Property NavigatorGroupCode() As String
        Get
            Return Me._NavigatorGroupCode
        End Get
        Set(value As String)
            If (String.Equals(Me._NavigatorGroupCode, value) = False) Then
                Me.SendPropertyChanging()
                Me._NavigatorGroupCode = value
                Me.SendPropertyChanged("NavigatorGroupCode")
            End If
        End Set
    End Property

    <Column(Storage:="_Description", DbType:="NVarChar(50)")> _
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

    ''' <summary>
    ''' Nullable: a group with no UnderGroupCode sits at the top of the tree.
    ''' </summary>
    <Column(Storage:="_UnderGroupCode", DbType:="NChar(9)")> _
    Public Property UnderGroupCode() As String
        Get
            Return Me._UnderGroupCode
        End Get
        Set(value As String)
            If (String.Equals(Me._UnderGroupCode, value) = False) Then
                ' Once a parent entity is loaded or assigned, the key may not be edited on its own
                ' because it would disagree with the parent reference; change the parent through
                ' the tNavigatorGroup property, which updates this key itself.
                If Me._tNavigatorGroup.HasLoadedOrAssignedValue Then
                    Throw New ForeignKeyReferenceAlreadyHasValueException()
                End If
                Me.SendPropertyChanging()
                Me._UnderGroupCode = value
                Me.SendPropertyChanged("UnderGroupCode")
            End If
        End Set
    End Property

    <Association(Name:="tNavigatorGroup_tNavigatorBarButton", Storage:="_tNavigatorBarButtons", ThisKey:="NavigatorGroupCode", OtherKey:="NavigatorGroupCode")> _
    Public Property tNavigatorBarButtons() As EntitySet(Of tNavigatorBarButton)
        Get
            Return Me._tNavigatorBarButtons
        End Get
        Set(value As EntitySet(Of tNavigatorBarButton))
            Me._tNavigatorBarButtons.Assign(value)
        End Set
    End Property

    <Association(Name:="tNavigatorGroup_tNavigatorGroup", Storage:="_tNavigatorGroups", ThisKey:="NavigatorGroupCode", OtherKey:="UnderGroupCode")> _
    Public Property tNavigatorGroups() As EntitySet(Of tNavigatorGroup)
        Get
            Return Me._tNavigatorGroups
        End Get
        Set(value As EntitySet(Of tNavigatorGroup))
            Me._tNavigatorGroups.Assign(value)
        End Set
    End Property

    <Association(Name:="tNavigatorGroup_tNavigatorGroup", Storage:="_tNavigatorGroup", ThisKey:="UnderGroupCode", OtherKey:="NavigatorGroupCode", IsForeignKey:=True)> _
    Public Property tNavigatorGroup() As tNavigatorGroup
        Get
            Return Me._tNavigatorGroup.Entity
        End Get
        Set(value As tNavigatorGroup)
            Dim previousValue As tNavigatorGroup = Me._tNavigatorGroup.Entity
            ' The HasLoadedOrAssignedValue test lets a first assignment of Nothing still run,
            ' which marks the reference as assigned even though its value stays the same.
            If ((Object.Equals(previousValue, value) = False) _
                        OrElse (Me._tNavigatorGroup.HasLoadedOrAssignedValue = False)) Then
                Me.SendPropertyChanging()
                If (Not (previousValue) Is Nothing) Then
                    ' The reference is cleared before Remove because Remove calls the old parent's
                    ' detach_tNavigatorGroups, which sets this property to Nothing again; with the
                    ' previous value already Nothing and the reference assigned, that nested call
                    ' returns at once instead of recursing.
                    Me._tNavigatorGroup.Entity = Nothing
                    previousValue.tNavigatorGroups.Remove(Me)
                End If
                ' Likewise the new parent is stored before Add, so the attach_tNavigatorGroups
                ' call that Add triggers sets this property to the same value and returns at once.
                Me._tNavigatorGroup.Entity = value
                If (Not (value) Is Nothing) Then
                    value.tNavigatorGroups.Add(Me)
                    ' The key is written straight to the field, bypassing the UnderGroupCode
                    ' setter, whose guard would throw now that the reference is assigned; for a
                    ' parent coded G01, this group's UnderGroupCode becomes G01.
                    Me._UnderGroupCode = value.NavigatorGroupCode
                Else
                    ' Removing the parent turns this into a top-level group with no
                    ' UnderGroupCode.
                    Me._UnderGroupCode = Nothing
                End If
                Me.SendPropertyChanged("tNavigatorGroup")
            End If
        End Set
    End Property

    Public Event PropertyChanging As System.ComponentModel.PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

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
    ''' Adding a button to this set raises PropertyChanging on this group, then points the button's
    ''' tNavigatorGroup here.
    ''' </summary>
    Private Sub attach_tNavigatorBarButtons(entity As tNavigatorBarButton)
        Me.SendPropertyChanging()
        entity.tNavigatorGroup = Me
    End Sub

    Private Sub detach_tNavigatorBarButtons(entity As tNavigatorBarButton)
        Me.SendPropertyChanging()
        entity.tNavigatorGroup = Nothing
    End Sub

    ''' <summary>
    ''' Adding a child group runs the child's tNavigatorGroup setter, which moves it from any
    ''' previous parent and copies this NavigatorGroupCode into its UnderGroupCode.
    ''' </summary>
    Private Sub attach_tNavigatorGroups(entity As tNavigatorGroup)
        Me.SendPropertyChanging()
        entity.tNavigatorGroup = Me
    End Sub

    Private Sub detach_tNavigatorGroups(entity As tNavigatorGroup)
        Me.SendPropertyChanging()
        entity.tNavigatorGroup = Nothing
    End Sub
End Class
