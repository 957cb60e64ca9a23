' Reports whether a mail component assembly can be found and loaded, and shows its details on the
' form. Loading the form runs CheckInstall, which looks the assembly up by partial name and fills
' labels with its full name, location and cache status. It then creates a POP3 object through late
' binding and reads a machine code and a licence mode from it. The machine code is kept in a field
' so the registration link can append it to its query string later.
Option Explicit On 
Imports System.Reflection

Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

#End Region

    <STAThread()> Public Shared Sub Main()
        Application.Run(New frmMain)
    End Sub

    ''' <summary>
    ''' Set only when the assembly loads, and read later by the registration link handler, so it
    ''' depends on CheckInstall having run first.
    ''' </summary>
    Private sMC As String

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        CheckInstall()

    End Sub

    Public Sub CheckInstall()
        Dim asm As [Assembly]

        ' Partial-name lookup can resolve from the application folder or the global assembly
        ' cache; Nothing here selects the failure branch below.
        asm = [Assembly].LoadWithPartialName("devBiz.Net.Mail")

        If Not asm Is Nothing Then
            lblStatus.Text = "devMail.Net successfuly loaded."
            lblStatus.ForeColor = System.Drawing.Color.Green

            txtFullName.Text = asm.FullName

            lblLocation.Text = asm.Location

            If asm.GlobalAssemblyCache Then
                lblGAC.Text = "Yes"
            Else
                lblGAC.Text = "No"
            End If

            ' Declared as Object so member calls on the POP3 instance bind at run time, and the
            ' form compiles without a reference to the assembly.
            Dim e As Object
            Dim sVersion As String
            Dim oMode As Object

            e = asm.CreateInstance("devBiz.Net.Mail.POP3")

            sVersion = asm.GetName.Version.Major() & "." & asm.GetName.Version.Minor() & "." & asm.GetName.Version.Build()

            sMC = e.MachineCode

            txtMC.Text = sMC
            lblMC.Visible = True
            txtMC.Visible = True

            oMode = e.LicenseMode

            ' Mode 0 shows the limited-mode text and reveals the registration link; 2 and 4 name
            ' specific licence kinds; any other value is reported as full mode.
            If oMode = 0 Then
                lblLicense.Text = "devMail.Net v" & sVersion & " runs in FREE mode. (Limited functionality)"

                lblDesc.Text = "For FULL functionality, please post your license file to the registry. Alternatively, you can copy your license file to your application's bin folder. (For this exe, it's " & New System.IO.FileInfo(Application.ExecutablePath).Directory.ToString & " folder.)"

                lblGet.Text = "You can get a free demo license at devMail.Net site."
                LinkLabel2.Visible = True
            ElseIf oMode = 2 Then
                lblLicense.Text = "devMail.Net v" & sVersion & " runs in FULL mode. (Royalty Free Developer License)"
            ElseIf oMode = 4 Then
                lblLicense.Text = "devMail.Net v" & sVersion & " runs in FULL mode. (Demo license)"
            Else
                lblLicense.Text = "devMail.Net v" & sVersion & " runs in FULL mode."
            End If
        Else
            lblStatus.Text = "Unable to load devMail.Net."
            lblStatus.ForeColor = System.Drawing.Color.Red

            lblLicense.Text = "Please contact devMail.Net support."

            ' The folder named is the one holding the running executable, taken from its full
            ' path.
            lblDesc.Text = ".NET Framework is not able to locate the devMail.Net assembly. Please copy devBiz.Net.Mail.dll to your application's bin folder. (For this exe, it's " & New System.IO.FileInfo(Application.ExecutablePath) _
            .Directory.ToString & " folder.) You can also try to copy devBiz.Net.Mail.dll to Global Assembly Cache (GAC) manually. (GAC folder is usually located at C:\Windows\Assembly or C:\WinNT\Assembly )"
        End If

    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked

        ' Appends the stored machine code as the mc query value.
        System.Diagnostics.Process.Start("http://www.mailvendor.example/register.aspx?mc=" & sMC)

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://www.mailvendor.example")

    End Sub
End Class
