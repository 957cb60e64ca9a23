Imports System.Reflection
Namespace devInbox
Module utils

    ''' <summary>
    ''' Whole kilobytes, truncated, never below 1: 500 bytes gives "1 K" and 2,560,000 gives "2,500
    ''' K".
    ''' </summary>
    Function GetSizeText(ByVal lSize As Long) As String
        lSize = lSize \ 1024
        If lSize < 1 Then lSize = 1
        Return lSize.ToString("#,#") & " K"
    End Function

    ''' <summary>
    ''' Returns Major.Minor.Build of the mail assembly plus the LicenseMode of a late-bound POP3
    ''' instance, or "0.0" when the assembly cannot be loaded.
    ''' </summary>
    Public Function GetVersion() As String
        Dim asm As Assembly = System.Reflection.Assembly.LoadWithPartialName("devBiz.Net.Mail")
        If Not asm Is Nothing Then
            Dim oPOP3 As Object = asm.CreateInstance("devBiz.Net.Mail.POP3")
            Return asm.GetName.Version.Major & "." & _
                            asm.GetName.Version.Minor & "." & _
                            asm.GetName.Version.Build & "." & _
                            oPOP3.LicenseMode
        Else
            Return "0.0"
        End If


    End Function

End Module
End Namespace
