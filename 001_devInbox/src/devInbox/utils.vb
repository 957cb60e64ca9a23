Imports System.Reflection
Namespace devInbox
Module utils

    Function GetSizeText(ByVal lSize As Long) As String
        lSize = lSize \ 1024
        If lSize < 1 Then lSize = 1
        Dim UnitText As String = lSize.ToString("#,#")
        Return UnitText & " K"
    End Function

    Public Function GetVersion() As String
        Dim rass As Assembly = System.Reflection.Assembly.LoadWithPartialName("devBiz.Net.Mail")
        If Not rass Is Nothing Then
            Dim o As Object = rass.CreateInstance("devBiz.Net.Mail.POP3")
            Dim sVersion As String = rass.GetName.Version.Major & "." & _
                            rass.GetName.Version.Minor & "." & _
                            rass.GetName.Version.Build & "." & _
                            o.LicenseMode
            Return sVersion
        Else
            Return "0.0"
        End If


    End Function

End Module
End Namespace
