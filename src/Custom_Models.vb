' Defines the row types that LINQ to SQL fills from result sets. Each class is one result shape
' whose Column attributes tie every result column to a private field through Storage. The
' materializer writes into those fields directly, so the property setters only matter for code
' that builds or edits rows itself. Columns declared NOT NULL map to plain String with CanBeNull
' False. Nullable columns map to String or System.Nullable(Of T), so a NULL in the result arrives
' as Nothing or as an empty Nullable. None of these classes raise change notifications, so the
' data is only read back, never tracked.
Imports System.Data.Linq.Mapping
Imports System.Data.Linq
Imports System.Linq.Expressions

''' <summary>
''' Single-column row holding an NVarChar(20) value that the mapping declares cannot be NULL.
''' </summary>
Public Class Proc_Get_ClientIPResult

    Private _ComputerIP_Active As String

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Storage names the backing field, so a materialized value lands in _ComputerIP_Active without
    ''' running the setter below.
    ''' </summary>
    <Column(Storage:="_ComputerIP_Active", DbType:="NVarChar(20) NOT NULL", CanBeNull:=False)> _
    Public Property ComputerIP_Active() As String
        Get
            Return Me._ComputerIP_Active
        End Get
        Set(ByVal value As String)
            ' Shared String.Equals compares by value and accepts Nothing on either side, so
            ' reassigning equal text is a no-op rather than an error.
            If (String.Equals(Me._ComputerIP_Active, value) = False) Then
                Me._ComputerIP_Active = value
            End If
        End Set
    End Property
End Class

''' <summary>
''' Single non-null PackageName column of up to 100 characters.
''' </summary>
Public Class Proc_Get_NextTimeProcessNameFromScheduleResult

    Private _PackageName As String

    Public Sub New()
        MyBase.New()
    End Sub

    <Column(Storage:="_PackageName", DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> _
    Public Property PackageName() As String
        Get
            Return Me._PackageName
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._PackageName, value) = False) Then
                Me._PackageName = value
            End If
        End Set
    End Property
End Class

''' <summary>
''' Three-column row where PackageName and ComputerName are required but StartTime may be NULL.
''' </summary>
Public Class Proc_Get_TodayProcessNameFromScheduleResult

    Private _PackageName As String

    Private _ComputerName As String

    Private _StartTime As String

    Public Sub New()
        MyBase.New()
    End Sub

    <Column(Storage:="_PackageName", DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> _
    Public Property PackageName() As String
        Get
            Return Me._PackageName
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._PackageName, value) = False) Then
                Me._PackageName = value
            End If
        End Set
    End Property

    <Column(Storage:="_ComputerName", DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> _
    Public Property ComputerName() As String
        Get
            Return Me._ComputerName
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._ComputerName, value) = False) Then
                Me._ComputerName = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' With no NOT NULL and no CanBeNull setting, the mapping allows NULL, so StartTime can come
    ''' back as Nothing and readers must allow for that.
    ''' </summary>
    <Column(Storage:="_StartTime", DbType:="NVarChar(4000)")> _
    Public Property StartTime() As String
        Get
            Return Me._StartTime
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._StartTime, value) = False) Then
                Me._StartTime = value
            End If
        End Set
    End Property
End Class

''' <summary>
''' ComputerName and ProcessDate carry no NOT NULL, so either may be Nothing in a returned row.
''' </summary>
Public Class Proc_Rpt_WeeklyProcessTimeResult

    Private _ComputerName As String

    Private _ProcessDate As String

    ''' <summary>
    ''' Nullable because the Int column allows NULL; a plain Integer field could not hold a missing
    ''' value.
    ''' </summary>
    Private _ProcessTime As System.Nullable(Of Integer)

    Public Sub New()
        MyBase.New()
    End Sub

    <Column(Storage:="_ComputerName", DbType:="NVarChar(100)")> _
    Public Property ComputerName() As String
        Get
            Return Me._ComputerName
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._ComputerName, value) = False) Then
                Me._ComputerName = value
            End If
        End Set
    End Property

    <Column(Storage:="_ProcessDate", DbType:="NVarChar(4000)")> _
    Public Property ProcessDate() As String
        Get
            Return Me._ProcessDate
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._ProcessDate, value) = False) Then
                Me._ProcessDate = value
            End If
        End Set
    End Property

    <Column(Storage:="_ProcessTime", DbType:="Int")> _
    Public Property ProcessTime() As System.Nullable(Of Integer)
        Get
            Return Me._ProcessTime
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            ' Nullable(Of Integer).Equals treats two empty values as equal and compares the
            ' numbers otherwise, so Nothing to Nothing or 5 to 5 skips the write.
            If (Me._ProcessTime.Equals(value) = False) Then
                Me._ProcessTime = value
            End If
        End Set
    End Property
End Class

Public Class Proc_Get_OntimeProcessNameFromScheduleResult

    Private _PackageName As String

    Public Sub New()
        MyBase.New()
    End Sub

    <Column(Storage:="_PackageName", DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> _
    Public Property PackageName() As String
        Get
            Return Me._PackageName
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._PackageName, value) = False) Then
                Me._PackageName = value
            End If
        End Set
    End Property
End Class

''' <summary>
''' Carries one BigInt value, which the mapping lets be NULL.
''' </summary>
Public Class Proc_Start_ProcessResult

    Private _ProcessLogID As System.Nullable(Of Long)

    Public Sub New()
        MyBase.New()
    End Sub

    <Column(Storage:="_ProcessLogID", DbType:="BigInt")> _
    Public Property ProcessLogID() As System.Nullable(Of Long)
        Get
            Return Me._ProcessLogID
        End Get
        Set(ByVal value As System.Nullable(Of Long))
            ' An empty Nullable(Of Long) here means the result column was NULL; a Long field would
            ' have turned that into 0.
            If (Me._ProcessLogID.Equals(value) = False) Then
                Me._ProcessLogID = value
            End If
        End Set
    End Property
End Class

''' <summary>
''' Same three columns and nullability as Proc_Rpt_WeeklyProcessTimeResult, kept as a separate type
''' so each result set maps to its own class.
''' </summary>
Public Class Proc_Rpt_RangeProcessTimeResult

    Private _ComputerName As String

    Private _ProcessDate As String

    Private _ProcessTime As System.Nullable(Of Integer)

    Public Sub New()
        MyBase.New()
    End Sub

    <Column(Storage:="_ComputerName", DbType:="NVarChar(100)")> _
    Public Property ComputerName() As String
        Get
            Return Me._ComputerName
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._ComputerName, value) = False) Then
                Me._ComputerName = value
            End If
        End Set
    End Property

    <Column(Storage:="_ProcessDate", DbType:="NVarChar(4000)")> _
    Public Property ProcessDate() As String
        Get
            Return Me._ProcessDate
        End Get
        Set(ByVal value As String)
            If (String.Equals(Me._ProcessDate, value) = False) Then
                Me._ProcessDate = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' ProcessTime stays empty rather than 0 when the column is NULL, so totals must skip or
    ''' default empty values explicitly.
    ''' </summary>
    <Column(Storage:="_ProcessTime", DbType:="Int")> _
    Public Property ProcessTime() As System.Nullable(Of Integer)
        Get
            Return Me._ProcessTime
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            If (Me._ProcessTime.Equals(value) = False) Then
                Me._ProcessTime = value
            End If
        End Set
    End Property
End Class
