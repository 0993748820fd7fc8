Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.Linq.Expressions



<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.ProcessDailySchedules")>  _
Partial Public Class ProcessDailySchedule
	Implements Global.System.ComponentModel.INotifyPropertyChanging, Global.System.ComponentModel.INotifyPropertyChanged
	
	''' <summary>
	''' One shared PropertyChangingEventArgs with an empty property name is reused for every
	''' changing notification, so no object is allocated per set, but listeners cannot tell from it
	''' which property is about to change.
	''' </summary>
	Private Shared emptyChangingEventArgs As Global.System.ComponentModel.PropertyChangingEventArgs = New Global.System.ComponentModel.PropertyChangingEventArgs(String.Empty)
	
	Private _AutoID As Long
	
	Private _PackageAutoID As Long
	
	Private _Parameter As String
	
	Private _ComputerName As String
	
	Private _DayStart As String
	
	Private _StartTime As Date
	
	Private _Active As Boolean
	
	Private _CompanyCode As String
	
	''' <summary>
	''' Holds the related CenterPackage row. EntityRef is a structure, and its
	''' HasLoadedOrAssignedValue flag tells the setters below whether the association has been
	''' fetched or set yet.
	''' </summary>
	Private _CenterPackage As Global.System.Data.Linq.EntityRef(Of CenterPackage)
	
	Public Sub New()
		MyBase.New
		' Resets the reference to its default state, with no entity and nothing loaded or
		' assigned, so PackageAutoID can still be set directly until CenterPackage is first read
		' from the database or assigned.
		Me._CenterPackage = CType(Nothing,Global.System.Data.Linq.EntityRef(Of CenterPackage))
	End Sub
	
	''' <summary>
	''' The database assigns this identity key. AutoSync.OnInsert makes LINQ to SQL read the new
	''' value back into _AutoID after the row is inserted, so before insert it is normally 0.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_AutoID", AutoSync:=Global.System.Data.Linq.Mapping.AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
	Public Property AutoID() As Long
		Get
			Return Me._AutoID
		End Get
		Set
			' Events fire only on a real change. Setting the same value again raises nothing and
			' leaves the object unmarked for update.
			If ((Me._AutoID = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._AutoID = value
				Me.SendPropertyChanged("AutoID")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_PackageAutoID", DbType:="BigInt NOT NULL")>  _
	Public Property PackageAutoID() As Long
		Get
			Return Me._PackageAutoID
		End Get
		Set
			If ((Me._PackageAutoID = value)  _
						= false) Then
				' The key and the CenterPackage reference must not disagree. Once the reference is
				' loaded or assigned, changing the key directly throws, and the way to move the
				' schedule is to set CenterPackage instead.
				If Me._CenterPackage.HasLoadedOrAssignedValue Then
					Throw New Global.System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException
				End If
				Me.SendPropertyChanging
				Me._PackageAutoID = value
				Me.SendPropertyChanged("PackageAutoID")
			End If
		End Set
	End Property
	
	''' <summary>
	''' The column allows NULL, so Nothing is a valid stored value here, unlike the NOT NULL string
	''' columns below.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_Parameter", DbType:="NVarChar(MAX)")>  _
	Public Property Parameter() As String
		Get
			Return Me._Parameter
		End Get
		Set
			' The shared String.Equals accepts Nothing on either side. Nothing compared with
			' Nothing counts as equal and raises no events, while Nothing compared with an empty
			' string counts as a change.
			If (String.Equals(Me._Parameter, value) = false) Then
				Me.SendPropertyChanging
				Me._Parameter = value
				Me.SendPropertyChanged("Parameter")
			End If
		End Set
	End Property
	
	''' <summary>
	''' CanBeNull:=false and the length limit are not checked in this setter. A Nothing or over-long
	''' value is accepted here and only fails when the row is written to the database.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ComputerName", DbType:="NVarChar(100) NOT NULL", CanBeNull:=false)>  _
	Public Property ComputerName() As String
		Get
			Return Me._ComputerName
		End Get
		Set
			If (String.Equals(Me._ComputerName, value) = false) Then
				Me.SendPropertyChanging
				Me._ComputerName = value
				Me.SendPropertyChanged("ComputerName")
			End If
		End Set
	End Property
	
	''' <summary>
	''' In this daily schedule, DayStart is free text of up to 20 characters. The monthly class maps
	''' the same property name to a TinyInt instead.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_DayStart", DbType:="NVarChar(20) NOT NULL", CanBeNull:=false)>  _
	Public Property DayStart() As String
		Get
			Return Me._DayStart
		End Get
		Set
			If (String.Equals(Me._DayStart, value) = false) Then
				Me.SendPropertyChanging
				Me._DayStart = value
				Me.SendPropertyChanged("DayStart")
			End If
		End Set
	End Property
	
	''' <summary>
	''' SQL Server smalldatetime keeps only whole minutes, so a time such as 08:30:45 set here does
	''' not come back unchanged after a save and reload.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_StartTime", DbType:="SmallDateTime NOT NULL")>  _
	Public Property StartTime() As Date
		Get
			Return Me._StartTime
		End Get
		Set
			If ((Me._StartTime = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._StartTime = value
				Me.SendPropertyChanged("StartTime")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_Active", DbType:="Bit NOT NULL")>  _
	Public Property Active() As Boolean
		Get
			Return Me._Active
		End Get
		Set
			If ((Me._Active = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._Active = value
				Me.SendPropertyChanged("Active")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_CompanyCode", DbType:="NVarChar(20) NOT NULL", CanBeNull:=false)>  _
	Public Property CompanyCode() As String
		Get
			Return Me._CompanyCode
		End Get
		Set
			If (String.Equals(Me._CompanyCode, value) = false) Then
				Me.SendPropertyChanging
				Me._CompanyCode = value
				Me.SendPropertyChanged("CompanyCode")
			End If
		End Set
	End Property
	
	''' <summary>
	''' DeleteOnNull:=true tells LINQ to SQL to delete this row on submit when its CenterPackage is
	''' set to Nothing, rather than saving it with an empty key.
	''' </summary>
	<Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="CenterPackage_ProcessDailySchedule", Storage:="_CenterPackage", ThisKey:="PackageAutoID", OtherKey:="PackageAutoID", IsForeignKey:=true, DeleteOnNull:=true, DeleteRule:="CASCADE")>  _
	Public Property CenterPackage() As CenterPackage
		Get
			Return Me._CenterPackage.Entity
		End Get
		Set
			Dim previousValue As CenterPackage = Me._CenterPackage.Entity
			' The set proceeds when the package differs, or when nothing has been loaded or
			' assigned yet. In the second case even assigning Nothing goes through, which marks
			' the reference as assigned.
			If ((Object.Equals(previousValue, value) = false)  _
						OrElse (Me._CenterPackage.HasLoadedOrAssignedValue = false)) Then
				Me.SendPropertyChanging
				If ((previousValue Is Nothing)  _
							= false) Then
					' The reference is cleared before Remove is called. If Remove sets this
					' property back to Nothing, that re-entry finds old and new values both
					' Nothing with a value assigned, so it returns at the check above instead of
					' looping.
					Me._CenterPackage.Entity = Nothing
					previousValue.ProcessDailySchedules.Remove(Me)
				End If
				' Setting the entity before Add means a re-entry during Add that assigns the same
				' package is a no-op.
				Me._CenterPackage.Entity = value
				If ((value Is Nothing)  _
							= false) Then
					value.ProcessDailySchedules.Add(Me)
					' The key is written to the field directly. Going through PackageAutoID would
					' throw, because the reference now has an assigned value. For example, moving
					' from a package with key 5 to one with key 9 leaves this row only in the
					' second package's collection with _PackageAutoID = 9, and raises one changing
					' and one "CenterPackage" changed event.
					Me._PackageAutoID = value.PackageAutoID
				Else
					' With no package, the key falls back to the Long default of 0.
					Me._PackageAutoID = CType(Nothing,Long)
				End If
				Me.SendPropertyChanged("CenterPackage")
			End If
		End Set
	End Property
	
	Public Event PropertyChanging As Global.System.ComponentModel.PropertyChangingEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	
	Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	
	''' <summary>
	''' A DataContext tracking this object can listen to this event to record the original values
	''' before the first change.
	''' </summary>
	Protected Overridable Sub SendPropertyChanging()
		If ((Me.PropertyChangingEvent Is Nothing)  _
					= false) Then
			RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
		End If
	End Sub
	
	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
		' The null test skips creating PropertyChangedEventArgs when no handler is attached.
		If ((Me.PropertyChangedEvent Is Nothing)  _
					= false) Then
			RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
		End If
	End Sub
End Class

<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.ProcessLogs")>  _
Partial Public Class ProcessLog
	Implements Global.System.ComponentModel.INotifyPropertyChanging, Global.System.ComponentModel.INotifyPropertyChanged
	
	''' <summary>
	''' As in the daily schedule class, one empty-named argument object is shared by every
	''' PropertyChanging event this class raises.
	''' </summary>
	Private Shared emptyChangingEventArgs As Global.System.ComponentModel.PropertyChangingEventArgs = New Global.System.ComponentModel.PropertyChangingEventArgs(String.Empty)
	
	Private _AutoID As Long
	
	Private _ProcessName As String
	
	Private _ProcessVersion As String
	
	Private _ComputerName As String
	
	Private _ProcessLevel As Integer
	
	Private _ProcessDateTime As Date
	
	Private _ProcessStatus As String
	
	''' <summary>
	''' Nullable, matching the column that allows NULL, and no association is mapped for it in this
	''' class, so nothing here checks that the value matches an existing row.
	''' </summary>
	Private _ReferLogAutoID As Global.System.Nullable(Of Long)
	
	Private _CompanyCode As String
	
	Public Sub New()
		MyBase.New
	End Sub
	
	''' <summary>
	''' This identity key is filled by the database and read back after insert because of
	''' AutoSync.OnInsert.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_AutoID", AutoSync:=Global.System.Data.Linq.Mapping.AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
	Public Property AutoID() As Long
		Get
			Return Me._AutoID
		End Get
		Set
			If ((Me._AutoID = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._AutoID = value
				Me.SendPropertyChanged("AutoID")
			End If
		End Set
	End Property
	
	''' <summary>
	''' String setters in this class follow the same rule: events fire and the object is marked
	''' dirty only when String.Equals reports a difference, with Nothing treated as a distinct
	''' value.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ProcessName", DbType:="NVarChar(50) NOT NULL", CanBeNull:=false)>  _
	Public Property ProcessName() As String
		Get
			Return Me._ProcessName
		End Get
		Set
			If (String.Equals(Me._ProcessName, value) = false) Then
				Me.SendPropertyChanging
				Me._ProcessName = value
				Me.SendPropertyChanged("ProcessName")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ProcessVersion", DbType:="NVarChar(50) NOT NULL", CanBeNull:=false)>  _
	Public Property ProcessVersion() As String
		Get
			Return Me._ProcessVersion
		End Get
		Set
			If (String.Equals(Me._ProcessVersion, value) = false) Then
				Me.SendPropertyChanging
				Me._ProcessVersion = value
				Me.SendPropertyChanged("ProcessVersion")
			End If
		End Set
	End Property
	
	''' <summary>
	''' This log allows 150 characters for the computer name, while the schedule tables allow 100. A
	''' name that fits here can still be too long for a schedule row.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ComputerName", DbType:="NVarChar(150) NOT NULL", CanBeNull:=false)>  _
	Public Property ComputerName() As String
		Get
			Return Me._ComputerName
		End Get
		Set
			If (String.Equals(Me._ComputerName, value) = false) Then
				Me.SendPropertyChanging
				Me._ComputerName = value
				Me.SendPropertyChanged("ComputerName")
			End If
		End Set
	End Property
	
	''' <summary>
	''' Integer comparison means reassigning the current level raises no events.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ProcessLevel", DbType:="Int NOT NULL")>  _
	Public Property ProcessLevel() As Integer
		Get
			Return Me._ProcessLevel
		End Get
		Set
			If ((Me._ProcessLevel = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._ProcessLevel = value
				Me.SendPropertyChanged("ProcessLevel")
			End If
		End Set
	End Property
	
	''' <summary>
	''' Unlike the schedules' StartTime, this column is datetime, which stores fractions of a
	''' second, though not full .NET tick precision.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ProcessDateTime", DbType:="DateTime NOT NULL")>  _
	Public Property ProcessDateTime() As Date
		Get
			Return Me._ProcessDateTime
		End Get
		Set
			If ((Me._ProcessDateTime = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._ProcessDateTime = value
				Me.SendPropertyChanged("ProcessDateTime")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ProcessStatus", DbType:="NVarChar(250) NOT NULL", CanBeNull:=false)>  _
	Public Property ProcessStatus() As String
		Get
			Return Me._ProcessStatus
		End Get
		Set
			If (String.Equals(Me._ProcessStatus, value) = false) Then
				Me.SendPropertyChanging
				Me._ProcessStatus = value
				Me.SendPropertyChanged("ProcessStatus")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ReferLogAutoID", DbType:="BigInt")>  _
	Public Property ReferLogAutoID() As Global.System.Nullable(Of Long)
		Get
			Return Me._ReferLogAutoID
		End Get
		Set
			' Nullable Equals treats two empty values as equal and an empty value as unequal to
			' any number, so changing from Nothing to 0 counts as a change.
			If (Me._ReferLogAutoID.Equals(value) = false) Then
				Me.SendPropertyChanging
				Me._ReferLogAutoID = value
				Me.SendPropertyChanged("ReferLogAutoID")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_CompanyCode", DbType:="NVarChar(20) NOT NULL", CanBeNull:=false)>  _
	Public Property CompanyCode() As String
		Get
			Return Me._CompanyCode
		End Get
		Set
			' NOT NULL with a limit of 20 characters. As with the other columns, this is enforced
			' only when the row is submitted.
			If (String.Equals(Me._CompanyCode, value) = false) Then
				Me.SendPropertyChanging
				Me._CompanyCode = value
				Me.SendPropertyChanged("CompanyCode")
			End If
		End Set
	End Property
	
	Public Event PropertyChanging As Global.System.ComponentModel.PropertyChangingEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	
	Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	
	''' <summary>
	''' The event gives no property name, so a listener learns only that some property of this log
	''' is about to change.
	''' </summary>
	Protected Overridable Sub SendPropertyChanging()
		If ((Me.PropertyChangingEvent Is Nothing)  _
					= false) Then
			RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
		End If
	End Sub
	
	''' <summary>
	''' The name passed in is the property's own name as a string, and it is the only thing that
	''' tells listeners which value changed.
	''' </summary>
	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
		If ((Me.PropertyChangedEvent Is Nothing)  _
					= false) Then
			RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
		End If
	End Sub
End Class

<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.ProcessMontlySchedules")>  _
Partial Public Class ProcessMontlySchedule
	Implements Global.System.ComponentModel.INotifyPropertyChanging, Global.System.ComponentModel.INotifyPropertyChanged
	
	''' <summary>
	''' A single reused empty-name argument, as in the other two classes.
	''' </summary>
	Private Shared emptyChangingEventArgs As Global.System.ComponentModel.PropertyChangingEventArgs = New Global.System.ComponentModel.PropertyChangingEventArgs(String.Empty)
	
	Private _AutoID As Long
	
	Private _PackageAutoID As Long
	
	Private _Parameter As String
	
	Private _ComputerName As String
	
	''' <summary>
	''' The monthly DayStart is a byte that matches TinyInt, so only 0 to 255 fit. Values outside
	''' that range fail when converted to Byte, before they reach this property.
	''' </summary>
	Private _DayStart As Byte
	
	Private _StartTime As Date
	
	Private _Active As Boolean
	
	Private _CompanyCode As String
	
	Private _CenterPackage As Global.System.Data.Linq.EntityRef(Of CenterPackage)
	
	Public Sub New()
		MyBase.New
		' Starts with no package loaded or assigned, so PackageAutoID may be set directly until
		' CenterPackage is touched.
		Me._CenterPackage = CType(Nothing,Global.System.Data.Linq.EntityRef(Of CenterPackage))
	End Sub
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_AutoID", AutoSync:=Global.System.Data.Linq.Mapping.AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
	Public Property AutoID() As Long
		Get
			Return Me._AutoID
		End Get
		Set
			If ((Me._AutoID = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._AutoID = value
				Me.SendPropertyChanged("AutoID")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_PackageAutoID", DbType:="BigInt NOT NULL")>  _
	Public Property PackageAutoID() As Long
		Get
			Return Me._PackageAutoID
		End Get
		Set
			If ((Me._PackageAutoID = value)  _
						= false) Then
				' The same guard as in the daily schedule. After CenterPackage is loaded or
				' assigned, the key can only change through that property.
				If Me._CenterPackage.HasLoadedOrAssignedValue Then
					Throw New Global.System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException
				End If
				Me.SendPropertyChanging
				Me._PackageAutoID = value
				Me.SendPropertyChanged("PackageAutoID")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_Parameter", DbType:="NVarChar(MAX)")>  _
	Public Property Parameter() As String
		Get
			Return Me._Parameter
		End Get
		Set
			If (String.Equals(Me._Parameter, value) = false) Then
				Me.SendPropertyChanging
				Me._Parameter = value
				Me.SendPropertyChanged("Parameter")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ComputerName", DbType:="NVarChar(100) NOT NULL", CanBeNull:=false)>  _
	Public Property ComputerName() As String
		Get
			Return Me._ComputerName
		End Get
		Set
			If (String.Equals(Me._ComputerName, value) = false) Then
				Me.SendPropertyChanging
				Me._ComputerName = value
				Me.SendPropertyChanged("ComputerName")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_DayStart", DbType:="TinyInt NOT NULL")>  _
	Public Property DayStart() As Byte
		Get
			Return Me._DayStart
		End Get
		Set
			' Byte comparison, so setting the same day number again raises no events.
			If ((Me._DayStart = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._DayStart = value
				Me.SendPropertyChanged("DayStart")
			End If
		End Set
	End Property
	
	''' <summary>
	''' The smalldatetime storage drops seconds here too, so compare saved start times only to the
	''' minute.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_StartTime", DbType:="SmallDateTime NOT NULL")>  _
	Public Property StartTime() As Date
		Get
			Return Me._StartTime
		End Get
		Set
			If ((Me._StartTime = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._StartTime = value
				Me.SendPropertyChanged("StartTime")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_Active", DbType:="Bit NOT NULL")>  _
	Public Property Active() As Boolean
		Get
			Return Me._Active
		End Get
		Set
			If ((Me._Active = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._Active = value
				Me.SendPropertyChanged("Active")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_CompanyCode", DbType:="NVarChar(20) NOT NULL", CanBeNull:=false)>  _
	Public Property CompanyCode() As String
		Get
			Return Me._CompanyCode
		End Get
		Set
			If (String.Equals(Me._CompanyCode, value) = false) Then
				Me.SendPropertyChanging
				Me._CompanyCode = value
				Me.SendPropertyChanged("CompanyCode")
			End If
		End Set
	End Property
	
	''' <summary>
	''' Cascade delete and DeleteOnNull apply here as well. Detaching a monthly schedule from its
	''' package deletes the row when changes are submitted.
	''' </summary>
	<Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="CenterPackage_ProcessMontlySchedule", Storage:="_CenterPackage", ThisKey:="PackageAutoID", OtherKey:="PackageAutoID", IsForeignKey:=true, DeleteOnNull:=true, DeleteRule:="CASCADE")>  _
	Public Property CenterPackage() As CenterPackage
		Get
			Return Me._CenterPackage.Entity
		End Get
		Set
			Dim previousValue As CenterPackage = Me._CenterPackage.Entity
			' A first assignment, even of Nothing, passes this check and records that a value has
			' been assigned.
			If ((Object.Equals(previousValue, value) = false)  _
						OrElse (Me._CenterPackage.HasLoadedOrAssignedValue = false)) Then
				Me.SendPropertyChanging
				If ((previousValue Is Nothing)  _
							= false) Then
					' Clearing the reference first makes a re-entrant reset to Nothing during
					' Remove find nothing to do.
					Me._CenterPackage.Entity = Nothing
					previousValue.ProcessMontlySchedules.Remove(Me)
				End If
				Me._CenterPackage.Entity = value
				If ((value Is Nothing)  _
							= false) Then
					' After Add, the package's ProcessMontlySchedules and this reference point at
					' each other, and the next line brings the foreign key field into line.
					value.ProcessMontlySchedules.Add(Me)
					Me._PackageAutoID = value.PackageAutoID
				Else
					' Detached monthly schedules carry key 0 until they are attached to another
					' package or deleted.
					Me._PackageAutoID = CType(Nothing,Long)
				End If
				Me.SendPropertyChanged("CenterPackage")
			End If
		End Set
	End Property
	
	Public Event PropertyChanging As Global.System.ComponentModel.PropertyChangingEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	
	Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	
	Protected Overridable Sub SendPropertyChanging()
		If ((Me.PropertyChangingEvent Is Nothing)  _
					= false) Then
			' Raised before every real change of any property, and the only signal a tracker gets
			' before the old value is overwritten.
			RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
		End If
	End Sub
	
	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
		If ((Me.PropertyChangedEvent Is Nothing)  _
					= false) Then
			' A new argument object is made for each raise, because each one carries the name of
			' the property that changed.
			RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
		End If
	End Sub
End Class
