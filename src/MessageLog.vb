''' <summary>
''' Maps one message to a robot in dbo.MessageLogs. The robot's reply is written back into
''' ResMessage, and ResDt with it, by the SQL of Helper.ReceiveDateCompleted.
''' </summary>
<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.MessageLogs")> _
Public Class MessageLog
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' One empty-named argument is shared by all message rows. It signals that a row is changing
    ''' without naming the member.
    ''' </summary>
    Private Shared emptyChangingEventArgs As Global.System.ComponentModel.PropertyChangingEventArgs = New Global.System.ComponentModel.PropertyChangingEventArgs(String.Empty)

    ''' <summary>
    ''' Zero on a new row until the insert returns the database's value.
    ''' </summary>
    Private _AutoID As Long

    ''' <summary>
    ''' Nullable because the DateTime column allows nulls, so an unset request time is stored as
    ''' NULL.
    ''' </summary>
    Private _ReqDt As System.Nullable(Of Date)

    Private _ReqFrom As String

    Private _ReqTo As String

    Private _ReqCommand As String

    Private _ReqMessage As String

    ''' <summary>
    ''' Nothing until a reply is stored, since the column allows nulls.
    ''' </summary>
    Private _ResMessage As String

    Private _CompanyCode As String

    ''' <summary>
    ''' No associations are mapped, so there is no EntityRef or EntitySet to set up, and every field
    ''' starts at its default.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The database assigns AutoID on insert and AutoSync reads it back; it is the message's number
    ''' that the robot answers to.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_AutoID", AutoSync:=Global.System.Data.Linq.Mapping.AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property AutoID() As Long
        Get
            Return Me._AutoID
        End Get
        Set(value As Long)
            ' A value set here before insert is not sent, because IsDbGenerated leaves the column
            ' to the database, and that value is replaced afterwards.
            If ((Me._AutoID = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._AutoID = value
                Me.SendPropertyChanged("AutoID")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ReqDt", DbType:="DateTime")> _
    Public Property ReqDt() As System.Nullable(Of Date)
        Get
            Return Me._ReqDt
        End Get
        Set(value As System.Nullable(Of Date))
            ' Nullable Equals treats two empty values as equal and an empty value against a set
            ' date as different. Changing ReqDt from Nothing to a date raises both events, while
            ' setting Nothing over Nothing raises none.
            If (Me._ReqDt.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._ReqDt = value
                Me.SendPropertyChanged("ReqDt")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The request fields are nullable NVarChar columns, and of this class's columns only
    ''' CompanyCode is required.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ReqFrom", DbType:="NVarChar(50)")> _
    Public Property ReqFrom() As String
        Get
            Return Me._ReqFrom
        End Get
        Set(value As String)
            If (String.Equals(Me._ReqFrom, value) = False) Then
                Me.SendPropertyChanging()
                Me._ReqFrom = value
                Me.SendPropertyChanged("ReqFrom")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ReqTo", DbType:="NVarChar(50)")> _
    Public Property ReqTo() As String
        Get
            Return Me._ReqTo
        End Get
        Set(value As String)
            If (String.Equals(Me._ReqTo, value) = False) Then
                Me.SendPropertyChanging()
                Me._ReqTo = value
                Me.SendPropertyChanged("ReqTo")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ReqCommand", DbType:="NVarChar(50)")> _
    Public Property ReqCommand() As String
        Get
            Return Me._ReqCommand
        End Get
        Set(value As String)
            If (String.Equals(Me._ReqCommand, value) = False) Then
                Me.SendPropertyChanging()
                Me._ReqCommand = value
                Me.SendPropertyChanged("ReqCommand")
            End If
        End Set
    End Property

    ''' <summary>
    ''' NVarChar(MAX) sets no fixed length on the message text, unlike the 50-character address and
    ''' command columns.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ReqMessage", DbType:="NVarChar(MAX)")> _
    Public Property ReqMessage() As String
        Get
            Return Me._ReqMessage
        End Get
        Set(value As String)
            If (String.Equals(Me._ReqMessage, value) = False) Then
                Me.SendPropertyChanging()
                Me._ReqMessage = value
                Me.SendPropertyChanged("ReqMessage")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ResMessage", DbType:="NVarChar(MAX)")> _
    Public Property ResMessage() As String
        Get
            Return Me._ResMessage
        End Get
        Set(value As String)
            If (String.Equals(Me._ResMessage, value) = False) Then
                Me.SendPropertyChanging()
                Me._ResMessage = value
                Me.SendPropertyChanged("ResMessage")
            End If
        End Set
    End Property

    ''' <summary>
    ''' CanBeNull:=False marks the column as required, so each row must get a company code before it
    ''' is inserted.
    ''' </summary>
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

    Public Event PropertyChanging As Global.System.ComponentModel.PropertyChangingEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Every setter calls this before its field changes, and only when the new value differs, so
    ''' the change tracker sees the old value.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If ((Me.PropertyChangingEvent Is Nothing) _
                    = False) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Fired after the field is written, with the name of the property that changed.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(propertyName As [String])
        If ((Me.PropertyChangedEvent Is Nothing) _
                    = False) Then
            RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
