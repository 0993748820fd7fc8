' Maps one row of the dbo.ProcessSelections table to an object for LINQ to SQL. The row has a
' database-generated key, required process and company codes and a required process name, twelve
' SmallInt columns, twelve optional text columns, two optional decimals, a result text and an
' active flag. Every setter follows the same path: it compares the new value with the stored
' field, and only when they differ it raises PropertyChanging, assigns the field, then raises
' PropertyChanged with the property's name. The two Send helpers at the end hold the only
' event-raising code, so a change tracker or a data-bound UI hears each real edit while
' re-assigning the same value stays silent.
Imports System.Data.Linq.Mapping
Imports System.ComponentModel

''' <summary>
''' The Table attribute binds the class to dbo.ProcessSelections, and LINQ to SQL reads and writes
''' the underscored fields named in each Column's Storage. Filling an object from the database
''' therefore sets the fields directly and raises none of the events below.
''' </summary>
<Table(Name:="dbo.ProcessSelections")> _
Public Class ProcessSelection
    Implements INotifyPropertyChanging, INotifyPropertyChanged

    ''' <summary>
    ''' A single shared instance is reused by every setter of every object, so raising
    ''' PropertyChanging allocates nothing. It carries no property name, so a PropertyChanging
    ''' handler learns only that some property of the sender is about to change, and must wait for
    ''' PropertyChanged to learn which one.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    ''' <summary>
    ''' Holds the identity key; it is 0 on a new object until an insert is submitted and the
    ''' generated value is copied back.
    ''' </summary>
    Private _AutoID As Long

    Private _ProcessCode As String

    Private _ProcessName As String

    Private _ProcessDescription As String

    ''' <summary>
    ''' _C1 through _C6 and _B1 through _B6 back SmallInt NOT NULL columns, so each starts at 0 on a
    ''' new object and must fit the Short range of -32768 to 32767.
    ''' </summary>
    Private _C1 As Short

    Private _C2 As Short

    Private _C3 As Short

    Private _C4 As Short

    Private _C5 As Short

    Private _C6 As Short

    ''' <summary>
    ''' Nullable because its column allows NULL, so Nothing here is stored as NULL; the Short
    ''' fields, by contrast, cannot express a missing value.
    ''' </summary>
    Private _CAVG As System.Nullable(Of Decimal)

    Private _B1 As Short

    Private _B2 As Short

    Private _B3 As Short

    Private _B4 As Short

    Private _B5 As Short

    Private _B6 As Short

    Private _BAVG As System.Nullable(Of Decimal)

    Private _Result As String

    Private _Active As Boolean

    ''' <summary>
    ''' _NC1 through _NB6 back twelve nullable NVarChar(250) columns and start as Nothing.
    ''' </summary>
    Private _NC1 As String

    Private _NC2 As String

    Private _NC3 As String

    Private _NC4 As String

    Private _NC5 As String

    Private _NC6 As String

    Private _NB1 As String

    Private _NB2 As String

    Private _NB3 As String

    Private _NB4 As String

    Private _NB5 As String

    Private _NB6 As String

    ''' <summary>
    ''' Backs a NOT NULL column, so a row whose value is still Nothing here cannot be stored.
    ''' </summary>
    Private _CompanyCode As String

    ''' <summary>
    ''' Sets no fields, so a new instance has every Short and AutoID at 0, Active False, and both
    ''' decimals and every string Nothing, and none of this raises change events.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' IsDbGenerated means the database assigns this value on insert, and AutoSync.OnInsert makes
    ''' LINQ to SQL read it back into _AutoID afterwards through the Storage field rather than
    ''' through this setter.
    ''' </summary>
    <Column(Storage:="_AutoID", AutoSync:=AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property AutoID() As Long
        Get
            Return Me._AutoID
        End Get
        Set(ByVal value As Long)
            ' Compares the two Longs by value, so assigning 42 when the field already holds 42
            ' raises nothing.
            If ((Me._AutoID = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._AutoID = value
                Me.SendPropertyChanged("AutoID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' NChar(2) is fixed length, so SQL Server pads a one-character code with a space: a stored "A"
    ''' reads back as "A ", which the setter's comparison treats as different from "A".
    ''' </summary>
    <Column(Storage:="_ProcessCode", DbType:="NChar(2) NOT NULL", CanBeNull:=False)> _
    Public Property ProcessCode() As String
        Get
            Return Me._ProcessCode
        End Get
        Set(ByVal value As String)
            ' The shared String.Equals accepts Nothing on either side and compares ordinally, with
            ' case. Nothing versus "" counts as a change and so does "ab" versus "AB", while
            ' Nothing versus Nothing does not.
            If (String.Equals(Me._ProcessCode, value) = False) Then
                ' Raised before the assignment so a listener such as the LINQ to SQL change
                ' tracker can record the old value first.
                Me.SendPropertyChanging()
                Me._ProcessCode = value
                ' Raised after the assignment so handlers that read the property see the new
                ' value; the string must match the property name for bindings keyed by name to
                ' refresh.
                Me.SendPropertyChanged("ProcessCode")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds up to 100 characters and is NOT NULL; neither the length nor Nothing is checked here,
    ''' so such a value only fails when the row is written.
    ''' </summary>
    <Column(Storage:="_ProcessName", DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> _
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

    ''' <summary>
    ''' Optional text of up to 250 characters; Nothing is stored as NULL.
    ''' </summary>
    <Column(Storage:="_ProcessDescription", DbType:="NVarChar(250)")> _
    Public Property ProcessDescription() As String
        Get
            Return Me._ProcessDescription
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._ProcessDescription, value) = False) Then
                Me.SendPropertyChanging()
                Me._ProcessDescription = value
                Me.SendPropertyChanged("ProcessDescription")
            End If
        End Set
    End Property

    ''' <summary>
    ''' C1 to C6 share one pattern: a required SmallInt column backed by a Short and compared by
    ''' value, so rewriting the current number raises no events.
    ''' </summary>
    <Column(Storage:="_C1", DbType:="SmallInt NOT NULL")> _
    Public Property C1() As Short
        Get
            Return Me._C1
        End Get
        Set(ByVal value As Short)
            If ((Me._C1 = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._C1 = value
                Me.SendPropertyChanged("C1")
            End If
        End Set
    End Property

    <Column(Storage:="_C2", DbType:="SmallInt NOT NULL")> _
    Public Property C2() As Short
        Get
            Return Me._C2
        End Get
        Set(ByVal value As Short)
            If ((Me._C2 = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._C2 = value
                Me.SendPropertyChanged("C2")
            End If
        End Set
    End Property

    <Column(Storage:="_C3", DbType:="SmallInt NOT NULL")> _
    Public Property C3() As Short
        Get
            Return Me._C3
        End Get
        Set(ByVal value As Short)
            If ((Me._C3 = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._C3 = value
                Me.SendPropertyChanged("C3")
            End If
        End Set
    End Property

    <Column(Storage:="_C4", DbType:="SmallInt NOT NULL")> _
    Public Property C4() As Short
        Get
            Return Me._C4
        End Get
        Set(ByVal value As Short)
            If ((Me._C4 = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._C4 = value
                Me.SendPropertyChanged("C4")
            End If
        End Set
    End Property

    <Column(Storage:="_C5", DbType:="SmallInt NOT NULL")> _
    Public Property C5() As Short
        Get
            Return Me._C5
        End Get
        Set(ByVal value As Short)
            If ((Me._C5 = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._C5 = value
                Me.SendPropertyChanged("C5")
            End If
        End Set
    End Property

    <Column(Storage:="_C6", DbType:="SmallInt NOT NULL")> _
    Public Property C6() As Short
        Get
            Return Me._C6
        End Get
        Set(ByVal value As Short)
            ' As in C1, Short equality decides: 5 replacing 5 is skipped, while 5 replacing 0
            ' raises both events.
            If ((Me._C6 = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._C6 = value
                Me.SendPropertyChanged("C6")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal(3,2) allows one digit before the point and two after, so stored values lie between
    ''' -9.99 and 9.99 and a value such as 10 cannot be stored. No code here derives CAVG from C1 to
    ''' C6; it is stored exactly as assigned.
    ''' </summary>
    <Column(Storage:="_CAVG", DbType:="Decimal(3,2)")> _
    Public Property CAVG() As System.Nullable(Of Decimal)
        Get
            Return Me._CAVG
        End Get
        Set(ByVal value As System.Nullable(Of Decimal))
            ' Nullable Equals treats Nothing as equal to Nothing and compares decimals by value.
            ' So 1.5 replacing 1.50 raises nothing, while Nothing replacing 1.5, or the reverse,
            ' raises both events.
            If (Me._CAVG.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._CAVG = value
                Me.SendPropertyChanged("CAVG")
            End If
        End Set
    End Property

    ''' <summary>
    ''' B1 to B6 repeat the C1 to C6 pattern against their own SmallInt NOT NULL columns.
    ''' </summary>
    <Column(Storage:="_B1", DbType:="SmallInt NOT NULL")> _
    Public Property B1() As Short
        Get
            Return Me._B1
        End Get
        Set(ByVal value As Short)
            If ((Me._B1 = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._B1 = value
                Me.SendPropertyChanged("B1")
            End If
        End Set
    End Property

    <Column(Storage:="_B2", DbType:="SmallInt NOT NULL")> _
    Public Property B2() As Short
        Get
            Return Me._B2
        End Get
        Set(ByVal value As Short)
            If ((Me._B2 = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._B2 = value
                Me.SendPropertyChanged("B2")
            End If
        End Set
    End Property

    <Column(Storage:="_B3", DbType:="SmallInt NOT NULL")> _
    Public Property B3() As Short
        Get
            Return Me._B3
        End Get
        Set(ByVal value As Short)
            If ((Me._B3 = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._B3 = value
                Me.SendPropertyChanged("B3")
            End If
        End Set
    End Property

    <Column(Storage:="_B4", DbType:="SmallInt NOT NULL")> _
    Public Property B4() As Short
        Get
            Return Me._B4
        End Get
        Set(ByVal value As Short)
            If ((Me._B4 = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._B4 = value
                Me.SendPropertyChanged("B4")
            End If
        End Set
    End Property

    <Column(Storage:="_B5", DbType:="SmallInt NOT NULL")> _
    Public Property B5() As Short
        Get
            Return Me._B5
        End Get
        Set(ByVal value As Short)
            If ((Me._B5 = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._B5 = value
                Me.SendPropertyChanged("B5")
            End If
        End Set
    End Property

    <Column(Storage:="_B6", DbType:="SmallInt NOT NULL")> _
    Public Property B6() As Short
        Get
            Return Me._B6
        End Get
        Set(ByVal value As Short)
            If ((Me._B6 = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._B6 = value
                Me.SendPropertyChanged("B6")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Has the same Decimal(3,2) range and Nullable comparison as CAVG, and is likewise stored only
    ''' as assigned.
    ''' </summary>
    <Column(Storage:="_BAVG", DbType:="Decimal(3,2)")> _
    Public Property BAVG() As System.Nullable(Of Decimal)
        Get
            Return Me._BAVG
        End Get
        Set(ByVal value As System.Nullable(Of Decimal))
            If (Me._BAVG.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._BAVG = value
                Me.SendPropertyChanged("BAVG")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Optional, up to 50 characters; nothing here sets it from the other columns.
    ''' </summary>
    <Column(Storage:="_Result", DbType:="NVarChar(50)")> _
    Public Property Result() As String
        Get
            Return Me._Result
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._Result, value) = False) Then
                Me.SendPropertyChanging()
                Me._Result = value
                Me.SendPropertyChanged("Result")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Bit NOT NULL maps to a Boolean, so a new object starts as False until this is set.
    ''' </summary>
    <Column(Storage:="_Active", DbType:="Bit NOT NULL")> _
    Public Property Active() As Boolean
        Get
            Return Me._Active
        End Get
        Set(ByVal value As Boolean)
            If ((Me._Active = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._Active = value
                Me.SendPropertyChanged("Active")
            End If
        End Set
    End Property

    ''' <summary>
    ''' NC1 to NC6 and NB1 to NB6 are optional NVarChar(250) texts that use the same ordinal,
    ''' Nothing-aware comparison as ProcessCode.
    ''' </summary>
    <Column(Storage:="_NC1", DbType:="NVarChar(250)")> _
    Public Property NC1() As String
        Get
            Return Me._NC1
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._NC1, value) = False) Then
                Me.SendPropertyChanging()
                Me._NC1 = value
                Me.SendPropertyChanged("NC1")
            End If
        End Set
    End Property

    <Column(Storage:="_NC2", DbType:="NVarChar(250)")> _
    Public Property NC2() As String
        Get
            Return Me._NC2
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._NC2, value) = False) Then
                Me.SendPropertyChanging()
                Me._NC2 = value
                Me.SendPropertyChanged("NC2")
            End If
        End Set
    End Property

    <Column(Storage:="_NC3", DbType:="NVarChar(250)")> _
    Public Property NC3() As String
        Get
            Return Me._NC3
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._NC3, value) = False) Then
                Me.SendPropertyChanging()
                Me._NC3 = value
                Me.SendPropertyChanged("NC3")
            End If
        End Set
    End Property

    <Column(Storage:="_NC4", DbType:="NVarChar(250)")> _
    Public Property NC4() As String
        Get
            Return Me._NC4
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._NC4, value) = False) Then
                Me.SendPropertyChanging()
                Me._NC4 = value
                Me.SendPropertyChanged("NC4")
            End If
        End Set
    End Property

    <Column(Storage:="_NC5", DbType:="NVarChar(250)")> _
    Public Property NC5() As String
        Get
            Return Me._NC5
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._NC5, value) = False) Then
                Me.SendPropertyChanging()
                Me._NC5 = value
                Me.SendPropertyChanged("NC5")
            End If
        End Set
    End Property

    <Column(Storage:="_NC6", DbType:="NVarChar(250)")> _
    Public Property NC6() As String
        Get
            Return Me._NC6
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._NC6, value) = False) Then
                Me.SendPropertyChanging()
                Me._NC6 = value
                Me.SendPropertyChanged("NC6")
            End If
        End Set
    End Property

    <Column(Storage:="_NB1", DbType:="NVarChar(250)")> _
    Public Property NB1() As String
        Get
            Return Me._NB1
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._NB1, value) = False) Then
                Me.SendPropertyChanging()
                Me._NB1 = value
                Me.SendPropertyChanged("NB1")
            End If
        End Set
    End Property

    <Column(Storage:="_NB2", DbType:="NVarChar(250)")> _
    Public Property NB2() As String
        Get
            Return Me._NB2
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._NB2, value) = False) Then
                Me.SendPropertyChanging()
                Me._NB2 = value
                Me.SendPropertyChanged("NB2")
            End If
        End Set
    End Property

    <Column(Storage:="_NB3", DbType:="NVarChar(250)")> _
    Public Property NB3() As String
        Get
            Return Me._NB3
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._NB3, value) = False) Then
                Me.SendPropertyChanging()
                Me._NB3 = value
                Me.SendPropertyChanged("NB3")
            End If
        End Set
    End Property

    <Column(Storage:="_NB4", DbType:="NVarChar(250)")> _
    Public Property NB4() As String
        Get
            Return Me._NB4
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._NB4, value) = False) Then
                Me.SendPropertyChanging()
                Me._NB4 = value
                Me.SendPropertyChanged("NB4")
            End If
        End Set
    End Property

    <Column(Storage:="_NB5", DbType:="NVarChar(250)")> _
    Public Property NB5() As String
        Get
            Return Me._NB5
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._NB5, value) = False) Then
                Me.SendPropertyChanging()
                Me._NB5 = value
                Me.SendPropertyChanged("NB5")
            End If
        End Set
    End Property

    <Column(Storage:="_NB6", DbType:="NVarChar(250)")> _
    Public Property NB6() As String
        Get
            Return Me._NB6
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._NB6, value) = False) Then
                Me.SendPropertyChanging()
                Me._NB6 = value
                Me.SendPropertyChanged("NB6")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Required, up to 20 characters. The same NVarChar(20) NOT NULL definition appears on
    ''' tCompanyProfile.CompanyCode, but no association attribute links the two classes.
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

    ''' <summary>
    ''' Declaring these events makes VB generate hidden delegate fields named PropertyChangingEvent
    ''' and PropertyChangedEvent, which the Send helpers test directly.
    ''' </summary>
    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Overridable, so a subclass can intercept every setter's pre-change notice in one place; an
    ''' override that skips the base call stops the event from being raised.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        ' Skips raising when no handler is attached, for example on an object never attached to a
        ' DataContext or bound to a control.
        If ((Not (Me.PropertyChangingEvent) Is Nothing) _
                    = True) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Each setter calls this after its field has changed, passing that property's name.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As [String])
        If ((Not (Me.PropertyChangedEvent) Is Nothing) _
                    = True) Then
            ' A new args object is built on each call because, unlike the changing case, it
            ' carries the specific property name.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
