' Stand-in for the devBiz.Net.Mail component's POP3 mailbox, which this repository does not hold.
' The POP3 session is MailKit's.
Imports MailKit.Net.Pop3
Imports MailKit.Security

Public Class POP3
    Public Host As String
    Public Username As String
    Public Password As String
    Public LastError As String = ""
    Public PageSize As Integer = 10
    Public Page As Integer = 1
    Private client As Pop3Client

    ' Opens a plain POP3 session on port 110 and logs in; on failure LastError says why.
    Public Function Connect() As Boolean
        Try
            client = New Pop3Client
            client.Connect(Host, 110, SecureSocketOptions.None)
            client.Authenticate(Username, Password)
            Return True
        Catch ex As Exception
            LastError = ex.Message
            Return False
        End Try
    End Function

    ' Ends the session, so that deletions take effect.
    Public Sub Disconnect()
        If client IsNot Nothing AndAlso client.IsConnected Then client.Disconnect(True)
        client = Nothing
    End Sub

    Public ReadOnly Property NumberOfMessages() As Integer
        Get
            Return client.Count
        End Get
    End Property

    Public ReadOnly Property PageCount() As Integer
        Get
            Return (NumberOfMessages + PageSize - 1) \ PageSize
        End Get
    End Property

    ' Zero-based index of the first message on the page.
    Public ReadOnly Property PageStart() As Integer
        Get
            Return (Page - 1) * PageSize
        End Get
    End Property

    ' Zero-based index of the last message on the page.
    Public ReadOnly Property PageEnd() As Integer
        Get
            Return Math.Min(PageStart + PageSize, NumberOfMessages) - 1
        End Get
    End Property

    ' The message at a zero-based index.
    Default Public ReadOnly Property Item(ByVal index As Integer) As MailMessage
        Get
            Dim msg As New MailMessage
            msg.Load(client.GetMessage(index))
            msg.MessageSize = client.GetMessageSize(index)
            Return msg
        End Get
    End Property

    ' Marks the message with this 1-based number for deletion.
    Public Sub DeleteMessage(ByVal number As Integer, ByVal flag As Boolean)
        client.DeleteMessage(number - 1)
    End Sub

    ' The stand-in has no licence: it runs in free mode.
    Public ReadOnly Property LicenseMode() As Integer
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property MachineCode() As String
        Get
            Dim hash() As Byte = System.Security.Cryptography.MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(Environment.MachineName))
            Return BitConverter.ToString(hash, 0, 8).Replace("-", "")
        End Get
    End Property
End Class
