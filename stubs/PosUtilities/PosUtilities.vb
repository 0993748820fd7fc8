' Stand-in for the maker's utility library, which can't be had. Written for this project from the
' calls in Helper.vb; it is not the maker's code. Settings live in the current user's registry
' under Software\publisher\product\version. An encrypted value uses this stand-in's own reversible
' encoding (below), not the maker's.

''' <summary>
''' Registry settings of a product, with the stand-in's own encoding for secret values.
''' </summary>
Public Module PosUtilities

    ''' <summary>
    ''' Marks a value as encoded by this stand-in: the mark, then the text's UTF-8 bytes in Base64.
    ''' </summary>
    Private Const EncodedMark As String = "rm1:"

    Friend Function KeyPath(Publisher As String, Product As String, Version As String) As String
        Return "Software\" & Publisher & "\" & Product & "\" & Version
    End Function

    Public Function RegSettingExists(Publisher As String, Product As String, Version As String) As Boolean
        Using Key = Registry.CurrentUser.OpenSubKey(KeyPath(Publisher, Product, Version))
            Return Key IsNot Nothing
        End Using
    End Function

    Public Sub CreateRegSetting(Publisher As String, Product As String, Version As String)
        Registry.CurrentUser.CreateSubKey(KeyPath(Publisher, Product, Version)).Close()
    End Sub

    ''' <summary>
    ''' The value, decoded where asked, or Nothing where the product or the value is missing.
    ''' </summary>
    Public Function GetRegSetting(Publisher As String, Product As String, Version As String, ValueName As String, DecryptValue As Boolean) As String
        Using Key = Registry.CurrentUser.OpenSubKey(KeyPath(Publisher, Product, Version))
            If Key Is Nothing Then Return Nothing
            Dim Value = CStr(Key.GetValue(ValueName))
            Return If(DecryptValue, RmDeCrypt(Value), Value)
        End Using
    End Function

    Public Sub SetRegSetting(Publisher As String, Product As String, Version As String, ValueName As String, Value As String, EncryptValue As Boolean)
        Using Key = Registry.CurrentUser.CreateSubKey(KeyPath(Publisher, Product, Version))
            Key.SetValue(ValueName, If(EncryptValue, RmEnCrypt(Value), Value))
        End Using
    End Sub

    Friend Function RmEnCrypt(Text As String) As String
        Return EncodedMark & Convert.ToBase64String(Encoding.UTF8.GetBytes(Text))
    End Function

    ''' <summary>
    ''' Reverses RmEnCrypt. Text without the stand-in's mark is not its encoding and comes back as
    ''' it was given.
    ''' </summary>
    Public Function RmDeCrypt(Text As String) As String
        If Text Is Nothing OrElse Not Text.StartsWith(EncodedMark) Then Return Text
        Return Encoding.UTF8.GetString(Convert.FromBase64String(Text.Substring(EncodedMark.Length)))
    End Function

End Module
