' Maps one row of dbo.ProcessSettings to an object that LINQ to SQL can load, track and write
' back, pairing a variable name and value with a process name and a company code. Each property
' setter compares the new value with its backing field. Only when they differ does it raise
' PropertyChanging, write the field, then raise PropertyChanged with the property's name. A
' listener therefore hears of the change before the old value is overwritten and learns which
' column changed after it.
Imports System.Data.Linq.Mapping

<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.ProcessSettings")> _
Public Class ProcessSetting
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' One shared argument object with an empty property name serves every PropertyChanging raise,
    ''' so the changing event never says which property is about to change.
    ''' </summary>
    Private Shared emptyChangingEventArgs As Global.System.ComponentModel.PropertyChangingEventArgs = New Global.System.ComponentModel.PropertyChangingEventArgs(String.Empty)

    Private _AutoID As Long

    Private _ProcessName As String

    Private _VariableName As String

    Private _VariableValue As String

    Private _CompanyCode As String

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Primary key filled by the database identity column; with AutoSync OnInsert, LINQ to SQL
    ''' reads the generated number back into _AutoID after an insert, so a new instance holds 0
    ''' until it is submitted.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_AutoID", AutoSync:=AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property AutoID() As Long
        Get
            Return Me._AutoID
        End Get
        Set(value As Long)
            ' Setting the same number again is a no-op: neither event fires, so nothing is
            ' reported as changed.
            If ((Me._AutoID = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._AutoID = value
                Me.SendPropertyChanged("AutoID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The 150-character limit and NOT NULL are declared only in this mapping; the setter itself
    ''' checks neither.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ProcessName", DbType:="NVarChar(150) NOT NULL", CanBeNull:=False)> _
    Public Property ProcessName() As String
        Get
            Return Me._ProcessName
        End Get
        Set(value As String)
            ' String.Equals treats two Nothing values as equal and compares case-sensitively, so
            ' changing "Import" to "import" raises both events, while Nothing to Nothing raises
            ' none.
            If (String.Equals(Me._ProcessName, value) = False) Then
                Me.SendPropertyChanging()
                Me._ProcessName = value
                Me.SendPropertyChanged("ProcessName")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_VariableName", DbType:="NVarChar(50) NOT NULL", CanBeNull:=False)> _
    Public Property VariableName() As String
        Get
            Return Me._VariableName
        End Get
        Set(value As String)
            If (String.Equals(Me._VariableName, value) = False) Then
                Me.SendPropertyChanging()
                Me._VariableName = value
                Me.SendPropertyChanged("VariableName")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_VariableValue", DbType:="NVarChar(250) NOT NULL", CanBeNull:=False)> _
    Public Property VariableValue() As String
        Get
            Return Me._VariableValue
        End Get
        Set(value As String)
            If (String.Equals(Me._VariableValue, value) = False) Then
                Me.SendPropertyChanging()
                Me._VariableValue = value
                Me.SendPropertyChanged("VariableValue")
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

    Public Event PropertyChanging As Global.System.ComponentModel.PropertyChangingEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Runs before a field is written and raises nothing when no handler is subscribed, which it
    ''' detects by testing the event's hidden backing delegate.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If ((Me.PropertyChangingEvent Is Nothing) _
                    = False) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    ''' <summary>
    ''' A new argument object is built on each call because, unlike the changing event, this one
    ''' carries the name of the property that changed.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(propertyName As [String])
        If ((Me.PropertyChangedEvent Is Nothing) _
                    = False) Then
            RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub

End Class
