' Part of the PosUtilities stand-in (see PosUtilities.vb): not the maker's code.

''' <summary>
''' Sends text over TCP. The connection closes on Dispose, which ends the message for the receiver.
''' </summary>
Public Class Winsock
    Implements IDisposable

    Private m_Client As TcpClient

    Public Sub SendData(Address As String, Port As Integer, Text As String)
        m_Client = New TcpClient()
        m_Client.Connect(Address, Port)
        Dim Data = Encoding.UTF8.GetBytes(Text)
        m_Client.GetStream().Write(Data, 0, Data.Length)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Client IsNot Nothing Then m_Client.Close()
    End Sub

End Class
