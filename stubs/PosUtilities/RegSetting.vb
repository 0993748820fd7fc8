' Part of the PosUtilities stand-in (see PosUtilities.vb): not the maker's code.

''' <summary>
''' Settings dialog of a product: lists its registry values by name, leaves out the hidden ones,
''' shows the secure ones decoded and stores them encoded again, and saves the edits on OK.
''' </summary>
Public Class RegSetting
    Inherits Form

    ''' <summary>
    ''' Value names left out of the list, comma-separated.
    ''' </summary>
    Public Property ColumnsHide As String = ""

    ''' <summary>
    ''' Value names shown decoded and stored encoded, comma-separated.
    ''' </summary>
    Public Property ColumnsSecure As String = ""

    Private ReadOnly m_Publisher As String
    Private ReadOnly m_Product As String
    Private ReadOnly m_Version As String
    Private ReadOnly m_Grid As New DataGridView()

    Public Sub New(Publisher As String, Product As String, Version As String, AllowEdit As Boolean)
        m_Publisher = Publisher
        m_Product = Product
        m_Version = Version
        Text = Product & " " & Version
        m_Grid.Dock = DockStyle.Fill
        m_Grid.AllowUserToAddRows = False
        m_Grid.AllowUserToDeleteRows = False
        m_Grid.Columns.Add("Name", "Name")
        m_Grid.Columns.Add("Value", "Value")
        m_Grid.Columns(0).ReadOnly = True
        m_Grid.Columns(1).ReadOnly = Not AllowEdit
        Dim Ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        Dim Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        Buttons.Controls.AddRange({Cancel, Ok})
        Controls.Add(m_Grid)
        Controls.Add(Buttons)
        AcceptButton = Ok
        CancelButton = Cancel
    End Sub

    Private Shared Function Listed(Names As String, Name As String) As Boolean
        Return Names.Split(","c).Any(Function(n) n.Trim() = Name)
    End Function

    ''' <summary>
    ''' Lists the values when the dialog opens, after the caller has named the hidden and secure ones.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Using Key = Registry.CurrentUser.OpenSubKey(KeyPath(m_Publisher, m_Product, m_Version))
            If Key Is Nothing Then Return
            For Each ValueName In Key.GetValueNames()
                If Not Listed(ColumnsHide, ValueName) Then
                    m_Grid.Rows.Add(ValueName, GetRegSetting(m_Publisher, m_Product, m_Version, ValueName, Listed(ColumnsSecure, ValueName)))
                End If
            Next
        End Using
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If DialogResult = DialogResult.OK Then
            For Each Row As DataGridViewRow In m_Grid.Rows
                Dim ValueName = CStr(Row.Cells(0).Value)
                SetRegSetting(m_Publisher, m_Product, m_Version, ValueName, If(CStr(Row.Cells(1).Value), ""), Listed(ColumnsSecure, ValueName))
            Next
        End If
        MyBase.OnFormClosed(e)
    End Sub

End Class
