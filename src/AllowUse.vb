''' <summary>
''' Maps one row of dbo.AllowUseFeatures: a feature that the users of a group may use. GroupCode and FeatureName together are its key.
''' </summary>
<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.AllowUseFeatures")> _
Public Class AllowUseFeature
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Every instance of this class shares this one argument object. Its empty property name says
    ''' only that the row is about to change, so SendPropertyChanging needs no parameter.
    ''' </summary>
    Private Shared emptyChangingEventArgs As Global.System.ComponentModel.PropertyChangingEventArgs = New Global.System.ComponentModel.PropertyChangingEventArgs(String.Empty)

    ''' <summary>
    ''' Holds the group half of the key. It is also the foreign key that the UserGroup setter keeps
    ''' in step.
    ''' </summary>
    Private _GroupCode As Long

    Private _FeatureName As String

    ''' <summary>
    ''' EntityRef is a structure that holds either no parent, an assigned parent, or a parent the
    ''' context loads on first read.
    ''' </summary>
    Private _UserGroup As Global.System.Data.Linq.EntityRef(Of UserGroup)

    Private _tFeature As Global.System.Data.Linq.EntityRef(Of tFeature)

    ''' <summary>
    ''' Both references start empty and unloaded. HasLoadedOrAssignedValue therefore stays False,
    ''' and the key properties can still be set directly, until a parent is assigned or loaded.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me._UserGroup = New Global.System.Data.Linq.EntityRef(Of UserGroup)()
        Me._tFeature = New Global.System.Data.Linq.EntityRef(Of tFeature)()
    End Sub

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_GroupCode", DbType:="BigInt NOT NULL", IsPrimaryKey:=True)> _
    Public Property GroupCode() As Long
        Get
            Return Me._GroupCode
        End Get
        Set(value As Long)
            ' Setting the value the field already holds does nothing, and a different value is
            ' refused once a group is loaded or assigned. For example, after UserGroup is set to a
            ' group with GroupCode 7, setting GroupCode to 7 passes silently but setting it to 8
            ' throws.
            If ((Me._GroupCode = value) _
                        = False) Then
                ' HasLoadedOrAssignedValue stays True even when the assigned parent was Nothing,
                ' so a single assignment of Nothing also locks this key.
                If Me._UserGroup.HasLoadedOrAssignedValue Then
                    Throw New Global.System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException()
                End If
                ' The changing event fires before the field is overwritten, so LINQ to SQL change
                ' tracking can record the old value first.
                Me.SendPropertyChanging()
                Me._GroupCode = value
                Me.SendPropertyChanged("GroupCode")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_FeatureName", DbType:="NVarChar(30) NOT NULL", CanBeNull:=False, IsPrimaryKey:=True)> _
    Public Property FeatureName() As String
        Get
            Return Me._FeatureName
        End Get
        Set(value As String)
            ' The shared String.Equals compares ordinally and treats two Nothing values as equal,
            ' so changing "Report" to "report" counts as a change.
            If (String.Equals(Me._FeatureName, value) = False) Then
                If Me._tFeature.HasLoadedOrAssignedValue Then
                    Throw New Global.System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException()
                End If
                Me.SendPropertyChanging()
                Me._FeatureName = value
                Me.SendPropertyChanged("FeatureName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' This side holds the key, matching GroupCode here to GroupCode on UserGroup. DeleteOnNull
    ''' means that clearing the reference marks this permission row for deletion on submit, instead
    ''' of saving it without a group.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="UserGroup_AllowUseFeature", Storage:="_UserGroup", ThisKey:="GroupCode", OtherKey:="GroupCode", IsForeignKey:=True, DeleteOnNull:=True, DeleteRule:="CASCADE")> _
    Public Property UserGroup() As UserGroup
        Get
            Return Me._UserGroup.Entity
        End Get
        Set(value As UserGroup)
            Dim previousValue As UserGroup = Me._UserGroup.Entity
            ' The second test makes a first assignment run even when it equals the current empty
            ' value. The reference then counts as assigned, and a later lazy load cannot replace
            ' it.
            If ((Object.Equals(previousValue, value) = False) _
                        OrElse (Me._UserGroup.HasLoadedOrAssignedValue = False)) Then
                Me.SendPropertyChanging()
                If ((previousValue Is Nothing) _
                            = False) Then
                    ' The old group's set is updated only after the reference is emptied, so this
                    ' row leaves the old group before it joins the new one.
                    Me._UserGroup.Entity = Nothing
                    previousValue.AllowUseFeatures.Remove(Me)
                End If
                Me._UserGroup.Entity = value
                If ((value Is Nothing) _
                            = False) Then
                    value.AllowUseFeatures.Add(Me)
                    ' The field is written directly because the GroupCode setter would throw now
                    ' that the reference holds a value. A group with GroupCode 7 gives this row
                    ' GroupCode 7.
                    Me._GroupCode = value.GroupCode
                Else
                    ' CType(Nothing, Long) is 0, so a cleared row has GroupCode 0 until the
                    ' deletion that DeleteOnNull schedules is submitted.
                    Me._GroupCode = CType(Nothing, Long)
                End If
                Me.SendPropertyChanged("UserGroup")
            End If
        End Set
    End Property

    ''' <summary>
    ''' DeleteOnNull applies here too: clearing tFeature marks the row for deletion, which also fits
    ''' the NOT NULL FeatureName column.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="tFeature_AllowUseFeature", Storage:="_tFeature", ThisKey:="FeatureName", OtherKey:="FeatureName", IsForeignKey:=True, DeleteOnNull:=True, DeleteRule:="CASCADE")> _
    Public Property tFeature() As tFeature
        Get
            Return Me._tFeature.Entity
        End Get
        Set(value As tFeature)
            Dim previousValue As tFeature = Me._tFeature.Entity
            If ((Object.Equals(previousValue, value) = False) _
                        OrElse (Me._tFeature.HasLoadedOrAssignedValue = False)) Then
                Me.SendPropertyChanging()
                If ((previousValue Is Nothing) _
                            = False) Then
                    ' The reference must be emptied before Remove. Remove runs tFeature's
                    ' detach_AllowUseFeatures, which sets this property to Nothing again, and that
                    ' nested call finds Nothing already stored and assigned, so it returns without
                    ' acting.
                    Me._tFeature.Entity = Nothing
                    previousValue.AllowUseFeatures.Remove(Me)
                End If
                Me._tFeature.Entity = value
                If ((value Is Nothing) _
                            = False) Then
                    ' Add runs tFeature's attach_AllowUseFeatures, which assigns this same feature
                    ' back. The reference already holds that feature, so the nested setter does
                    ' nothing.
                    value.AllowUseFeatures.Add(Me)
                    Me._FeatureName = value.FeatureName
                Else
                    ' FeatureName becomes Nothing, which the NOT NULL key column cannot store, so
                    ' DeleteOnNull schedules the row's deletion instead.
                    Me._FeatureName = Nothing
                End If
                Me.SendPropertyChanged("tFeature")
            End If
        End Set
    End Property

    Public Event PropertyChanging As Global.System.ComponentModel.PropertyChangingEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' A subclass may override this. Every setter calls it before writing a field, and only when
    ''' the value differs.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If ((Me.PropertyChangingEvent Is Nothing) _
                    = False) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    ''' <summary>
    ''' A new argument object is made for each call because it carries the changed property's name,
    ''' such as "GroupCode" or "UserGroup".
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(propertyName As [String])
        If ((Me.PropertyChangedEvent Is Nothing) _
                    = False) Then
            RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

''' <summary>
''' Maps one row of dbo.AllowUseNavigatorBarButtons: a navigator bar button that the users of a group may use. GroupCode and ButtonName together are its key.
''' </summary>
<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.AllowUseNavigatorBarButtons")> _
Public Class AllowUseNavigatorBarButton
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' One empty-named argument serves every changing notification of this class, in the same way
    ''' as in AllowUseFeature.
    ''' </summary>
    Private Shared emptyChangingEventArgs As Global.System.ComponentModel.PropertyChangingEventArgs = New Global.System.ComponentModel.PropertyChangingEventArgs(String.Empty)

    Private _GroupCode As Long

    Private _ButtonName As String

    Private _UserGroup As Global.System.Data.Linq.EntityRef(Of UserGroup)

    Private _tNavigatorBarButton As Global.System.Data.Linq.EntityRef(Of tNavigatorBarButton)

    Public Sub New()
        MyBase.New()
        Me._UserGroup = New Global.System.Data.Linq.EntityRef(Of UserGroup)()
        Me._tNavigatorBarButton = New Global.System.Data.Linq.EntityRef(Of tNavigatorBarButton)()
    End Sub

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_GroupCode", DbType:="BigInt NOT NULL", IsPrimaryKey:=True)> _
    Public Property GroupCode() As Long
        Get
            Return Me._GroupCode
        End Get
        Set(value As Long)
            ' The same rule as AllowUseFeature.GroupCode applies: an equal value is ignored, and a
            ' different one throws once UserGroup is loaded or assigned.
            If ((Me._GroupCode = value) _
                        = False) Then
                If Me._UserGroup.HasLoadedOrAssignedValue Then
                    Throw New Global.System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException()
                End If
                Me.SendPropertyChanging()
                Me._GroupCode = value
                Me.SendPropertyChanged("GroupCode")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ButtonName", DbType:="NVarChar(30) NOT NULL", CanBeNull:=False, IsPrimaryKey:=True)> _
    Public Property ButtonName() As String
        Get
            Return Me._ButtonName
        End Get
        Set(value As String)
            If (String.Equals(Me._ButtonName, value) = False) Then
                ' Once tNavigatorBarButton is loaded or assigned, ButtonName must be changed
                ' through that reference, which writes the field itself.
                If Me._tNavigatorBarButton.HasLoadedOrAssignedValue Then
                    Throw New Global.System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException()
                End If
                Me.SendPropertyChanging()
                Me._ButtonName = value
                Me.SendPropertyChanged("ButtonName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Because of DeleteOnNull, setting UserGroup to Nothing marks this button permission row for
    ''' deletion when changes are submitted.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="UserGroup_AllowUseNavigatorBarButton", Storage:="_UserGroup", ThisKey:="GroupCode", OtherKey:="GroupCode", IsForeignKey:=True, DeleteOnNull:=True, DeleteRule:="CASCADE")> _
    Public Property UserGroup() As UserGroup
        Get
            Return Me._UserGroup.Entity
        End Get
        Set(value As UserGroup)
            Dim previousValue As UserGroup = Me._UserGroup.Entity
            If ((Object.Equals(previousValue, value) = False) _
                        OrElse (Me._UserGroup.HasLoadedOrAssignedValue = False)) Then
                Me.SendPropertyChanging()
                If ((previousValue Is Nothing) _
                            = False) Then
                    ' Remove on the old group's set runs only after the reference is emptied, so
                    ' the row is out of the old group before the new value is stored.
                    Me._UserGroup.Entity = Nothing
                    previousValue.AllowUseNavigatorBarButtons.Remove(Me)
                End If
                Me._UserGroup.Entity = value
                If ((value Is Nothing) _
                            = False) Then
                    value.AllowUseNavigatorBarButtons.Add(Me)
                    Me._GroupCode = value.GroupCode
                Else
                    ' Clearing the group leaves GroupCode at 0, the default Long, until the row's
                    ' deletion is submitted.
                    Me._GroupCode = CType(Nothing, Long)
                End If
                Me.SendPropertyChanged("UserGroup")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="tNavigatorBarButton_AllowUseNavigatorBarButton", Storage:="_tNavigatorBarButton", ThisKey:="ButtonName", OtherKey:="ButtonName", IsForeignKey:=True, DeleteOnNull:=True, DeleteRule:="CASCADE")> _
    Public Property tNavigatorBarButton() As tNavigatorBarButton
        Get
            Return Me._tNavigatorBarButton.Entity
        End Get
        Set(value As tNavigatorBarButton)
            Dim previousValue As tNavigatorBarButton = Me._tNavigatorBarButton.Entity
            If ((Object.Equals(previousValue, value) = False) _
                        OrElse (Me._tNavigatorBarButton.HasLoadedOrAssignedValue = False)) Then
                Me.SendPropertyChanging()
                If ((previousValue Is Nothing) _
                            = False) Then
                    ' Remove runs tNavigatorBarButton's detach_AllowUseNavigatorBarButtons, which
                    ' sets this property to Nothing again. With Nothing already stored and
                    ' assigned, the equality test skips that nested call.
                    Me._tNavigatorBarButton.Entity = Nothing
                    previousValue.AllowUseNavigatorBarButtons.Remove(Me)
                End If
                Me._tNavigatorBarButton.Entity = value
                If ((value Is Nothing) _
                            = False) Then
                    ' The button's attach callback assigns this button back, but the reference
                    ' already holds it, so the nested setter does nothing. The key is then copied
                    ' from the button's ButtonName.
                    value.AllowUseNavigatorBarButtons.Add(Me)
                    Me._ButtonName = value.ButtonName
                Else
                    ' ButtonName becomes Nothing, which the NOT NULL key cannot hold, so
                    ' DeleteOnNull on this association schedules the row's deletion on submit.
                    Me._ButtonName = Nothing
                End If
                Me.SendPropertyChanged("tNavigatorBarButton")
            End If
        End Set
    End Property

    Public Event PropertyChanging As Global.System.ComponentModel.PropertyChangingEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub SendPropertyChanging()
        If ((Me.PropertyChangingEvent Is Nothing) _
                    = False) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Raised after the field is written, naming the property that changed.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(propertyName As [String])
        If ((Me.PropertyChangedEvent Is Nothing) _
                    = False) Then
            RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
