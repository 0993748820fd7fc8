Imports System.Data.Linq.Mapping
Imports System.ComponentModel
Imports System.Data.Linq

''' <summary>
''' Maps each instance to one row of dbo.WebServiceLogs. The class has columns only, with no
''' associations, and it reports each change through the same changing-then-changed event pair as
''' User.
''' </summary>
<Table(Name:="dbo.WebServiceLogs")> _
Public Class WebServiceLog
	Implements INotifyPropertyChanging, INotifyPropertyChanged


#Region "Properties"
	Private _AutoID As Long

	''' <summary>
	''' AutoID comes from the database identity column. It is left out of the INSERT and copied back
	''' into _AutoID after SubmitChanges, so it stays 0 until the row is saved.
	''' </summary>
	<Column(Storage:="_AutoID", AutoSync:=AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
	Public Property AutoID() As Long
		Get
			Return Me._AutoID
		End Get
		Set(ByVal value As Long)
			' The comparison stops a repeated assignment of the same number from raising events or
			' marking the log row as modified.
			If Me._AutoID <> value Then
				Me.SendPropertyChanging()
				Me._AutoID = value
				Me.SendPropertyChanged("AutoID")
			End If
		End Set
	End Property


	''' <summary>
	''' Both timestamps are nullable, so a row can be stored with no request time or no response
	''' time.
	''' </summary>
	Private _ReqDt As System.Nullable(Of System.DateTime)

	<Column(Storage:="_ReqDt", DbType:="DateTime")> _
	Public Property ReqDt() As System.Nullable(Of System.DateTime)
		Get
			Return Me._ReqDt
		End Get
		Set(ByVal value As System.Nullable(Of System.DateTime))
			' Nullable Equals counts two empty values as equal and an empty value as different
			' from any set date, so setting Nothing over a date raises both events.
			If Me._ReqDt.Equals(value) = False Then
				Me.SendPropertyChanging()
				Me._ReqDt = value
				Me.SendPropertyChanged("ReqDt")
			End If
		End Set
	End Property


	Private _ActionCode As String

	''' <summary>
	''' The column holds at most 10 characters. The setter does not check length, so the limit is
	''' enforced only by the database when the row is submitted.
	''' </summary>
	<Column(Storage:="_ActionCode", DbType:="NVarChar(10)")> _
	Public Property ActionCode() As String
		Get
			Return Me._ActionCode
		End Get
		Set(ByVal value As String)
			' String.Equals compares ordinally and case-sensitively. It treats two Nothing values
			' as equal, but an empty string and Nothing as different.
			If String.Equals(Me._ActionCode, value) = False Then
				Me.SendPropertyChanging()
				Me._ActionCode = value
				Me.SendPropertyChanged("ActionCode")
			End If
		End Set
	End Property


	Private _ReqFrom As String

	<Column(Storage:="_ReqFrom", DbType:="NVarChar(50)")> _
	Public Property ReqFrom() As String
		Get
			Return Me._ReqFrom
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ReqFrom, value) = False Then
				Me.SendPropertyChanging()
				Me._ReqFrom = value
				Me.SendPropertyChanged("ReqFrom")
			End If
		End Set
	End Property


	Private _ReqNo As String

	<Column(Storage:="_ReqNo", DbType:="NVarChar(50)")> _
	Public Property ReqNo() As String
		Get
			Return Me._ReqNo
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ReqNo, value) = False Then
				Me.SendPropertyChanging()
				Me._ReqNo = value
				Me.SendPropertyChanged("ReqNo")
			End If
		End Set
	End Property


	Private _ReqRef1 As String

	''' <summary>
	''' NVarChar(MAX) gives the five request reference columns no practical length limit, unlike the
	''' fixed-size code columns.
	''' </summary>
	<Column(Storage:="_ReqRef1", DbType:="NVarChar(MAX)")> _
	Public Property ReqRef1() As String
		Get
			Return Me._ReqRef1
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ReqRef1, value) = False Then
				Me.SendPropertyChanging()
				Me._ReqRef1 = value
				Me.SendPropertyChanged("ReqRef1")
			End If
		End Set
	End Property


	Private _ReqRef2 As String

	<Column(Storage:="_ReqRef2", DbType:="NVarChar(MAX)")> _
	Public Property ReqRef2() As String
		Get
			Return Me._ReqRef2
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ReqRef2, value) = False Then
				Me.SendPropertyChanging()
				Me._ReqRef2 = value
				Me.SendPropertyChanged("ReqRef2")
			End If
		End Set
	End Property


	Private _ReqRef3 As String

	<Column(Storage:="_ReqRef3", DbType:="NVarChar(MAX)")> _
	Public Property ReqRef3() As String
		Get
			Return Me._ReqRef3
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ReqRef3, value) = False Then
				Me.SendPropertyChanging()
				Me._ReqRef3 = value
				Me.SendPropertyChanged("ReqRef3")
			End If
		End Set
	End Property


	Private _ReqRef4 As String

	<Column(Storage:="_ReqRef4", DbType:="NVarChar(MAX)")> _
	Public Property ReqRef4() As String
		Get
			Return Me._ReqRef4
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ReqRef4, value) = False Then
				Me.SendPropertyChanging()
				Me._ReqRef4 = value
				Me.SendPropertyChanged("ReqRef4")
			End If
		End Set
	End Property


	Private _ReqRef5 As String

	<Column(Storage:="_ReqRef5", DbType:="NVarChar(MAX)")> _
	Public Property ReqRef5() As String
		Get
			Return Me._ReqRef5
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ReqRef5, value) = False Then
				Me.SendPropertyChanging()
				Me._ReqRef5 = value
				Me.SendPropertyChanged("ReqRef5")
			End If
		End Set
	End Property


	Private _ReqSOAP As String

	''' <summary>
	''' NText columns cannot be compared with the equality operator in SQL Server, so
	''' UpdateCheck.Never removes this column from the optimistic concurrency check that LINQ to SQL
	''' adds to UPDATE statements.
	''' </summary>
	<Column(Storage:="_ReqSOAP", DbType:="NText", UpdateCheck:=UpdateCheck.Never)> _
	Public Property ReqSOAP() As String
		Get
			Return Me._ReqSOAP
		End Get
		Set(ByVal value As String)
			' When the old and new bodies have the same length, String.Equals may read both texts
			' in full before deciding, which costs more for large SOAP bodies.
			If String.Equals(Me._ReqSOAP, value) = False Then
				Me.SendPropertyChanging()
				Me._ReqSOAP = value
				Me.SendPropertyChanged("ReqSOAP")
			End If
		End Set
	End Property


	Private _ResDt As System.Nullable(Of System.DateTime)

	<Column(Storage:="_ResDt", DbType:="DateTime")> _
	Public Property ResDt() As System.Nullable(Of System.DateTime)
		Get
			Return Me._ResDt
		End Get
		Set(ByVal value As System.Nullable(Of System.DateTime))
			If Me._ResDt.Equals(value) = False Then
				Me.SendPropertyChanging()
				Me._ResDt = value
				Me.SendPropertyChanged("ResDt")
			End If
		End Set
	End Property


	Private _ResCode As String

	''' <summary>
	''' Like ActionCode, the response code is limited to 10 characters by its column definition, not
	''' by the setter.
	''' </summary>
	<Column(Storage:="_ResCode", DbType:="NVarChar(10)")> _
	Public Property ResCode() As String
		Get
			Return Me._ResCode
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ResCode, value) = False Then
				Me.SendPropertyChanging()
				Me._ResCode = value
				Me.SendPropertyChanged("ResCode")
			End If
		End Set
	End Property


	Private _ResMessage As String

	''' <summary>
	''' The response message and the five response reference columns use NVarChar(MAX), so they stay
	''' in the concurrency check, unlike the two NText bodies.
	''' </summary>
	<Column(Storage:="_ResMessage", DbType:="NVarChar(MAX)")> _
	Public Property ResMessage() As String
		Get
			Return Me._ResMessage
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ResMessage, value) = False Then
				Me.SendPropertyChanging()
				Me._ResMessage = value
				Me.SendPropertyChanged("ResMessage")
			End If
		End Set
	End Property


	Private _ResRef1 As String

	<Column(Storage:="_ResRef1", DbType:="NVarChar(MAX)")> _
	Public Property ResRef1() As String
		Get
			Return Me._ResRef1
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ResRef1, value) = False Then
				Me.SendPropertyChanging()
				Me._ResRef1 = value
				Me.SendPropertyChanged("ResRef1")
			End If
		End Set
	End Property


	Private _ResRef2 As String

	<Column(Storage:="_ResRef2", DbType:="NVarChar(MAX)")> _
	Public Property ResRef2() As String
		Get
			Return Me._ResRef2
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ResRef2, value) = False Then
				Me.SendPropertyChanging()
				Me._ResRef2 = value
				Me.SendPropertyChanged("ResRef2")
			End If
		End Set
	End Property


	Private _ResRef3 As String

	<Column(Storage:="_ResRef3", DbType:="NVarChar(MAX)")> _
	Public Property ResRef3() As String
		Get
			Return Me._ResRef3
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ResRef3, value) = False Then
				Me.SendPropertyChanging()
				Me._ResRef3 = value
				Me.SendPropertyChanged("ResRef3")
			End If
		End Set
	End Property


	Private _ResRef4 As String

	<Column(Storage:="_ResRef4", DbType:="NVarChar(MAX)")> _
	Public Property ResRef4() As String
		Get
			Return Me._ResRef4
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ResRef4, value) = False Then
				Me.SendPropertyChanging()
				Me._ResRef4 = value
				Me.SendPropertyChanged("ResRef4")
			End If
		End Set
	End Property


	Private _ResRef5 As String

	<Column(Storage:="_ResRef5", DbType:="NVarChar(MAX)")> _
	Public Property ResRef5() As String
		Get
			Return Me._ResRef5
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ResRef5, value) = False Then
				Me.SendPropertyChanging()
				Me._ResRef5 = value
				Me.SendPropertyChanged("ResRef5")
			End If
		End Set
	End Property


	Private _ResSOAP As String

	''' <summary>
	''' The response body uses the same NText mapping and concurrency exclusion as the request body.
	''' </summary>
	<Column(Storage:="_ResSOAP", DbType:="NText", UpdateCheck:=UpdateCheck.Never)> _
	Public Property ResSOAP() As String
		Get
			Return Me._ResSOAP
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ResSOAP, value) = False Then
				Me.SendPropertyChanging()
				Me._ResSOAP = value
				Me.SendPropertyChanged("ResSOAP")
			End If
		End Set
	End Property


	Private _CompanyCode As String

	''' <summary>
	''' The NOT NULL column rejects a row submitted with Nothing here, so CompanyCode must be set
	''' before the log is saved.
	''' </summary>
	<Column(Storage:="_CompanyCode", DbType:="NVarChar(20) NOT NULL", CanBeNull:=False)> _
	Public Property CompanyCode() As String
		Get
			Return Me._CompanyCode
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._CompanyCode, value) = False Then
				Me.SendPropertyChanging()
				Me._CompanyCode = value
				Me.SendPropertyChanged("CompanyCode")
			End If
		End Set
	End Property


	Private _ServiceVersion As String

	''' <summary>
	''' ServiceVersion is a free-form string of up to 50 characters, with no check in the setter.
	''' </summary>
	<Column(Storage:="_ServiceVersion", DbType:="NVarChar(50)")> _
	Public Property ServiceVersion() As String
		Get
			Return Me._ServiceVersion
		End Get
		Set(ByVal value As String)
			If String.Equals(Me._ServiceVersion, value) = False Then
				Me.SendPropertyChanging()
				Me._ServiceVersion = value
				Me.SendPropertyChanged("ServiceVersion")
			End If
		End Set
	End Property
#End Region


#Region "Notify Property Changed"
	Public Event PropertyChanging As System.ComponentModel.PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

	''' <summary>
	''' A single shared args object with an empty name is reused for every changing notification
	''' from every instance. No allocation happens per set, and listeners learn only that some
	''' property will change.
	''' </summary>
	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New System.ComponentModel.PropertyChangingEventArgs(String.Empty)

	Protected Overridable Sub SendPropertyChanging()
		' The backing delegate is Nothing until a handler is attached, so the raise is skipped
		' when nobody listens.
		If Not (Me.PropertyChangingEvent Is Nothing) Then
			RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
		End If
	End Sub

	''' <summary>
	''' Every setter in this class routes through this method and SendPropertyChanging, and both are
	''' Overridable, so a derived class can change how notifications are sent.
	''' </summary>
	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
		If Not (Me.PropertyChangedEvent Is Nothing) Then
			' Changed notifications carry the specific property name in a new args object for each
			' call, so handlers can tell which column was updated.
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End If
	End Sub
#End Region

End Class
