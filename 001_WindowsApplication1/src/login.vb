Imports MySql.Data.MySqlClient
Imports System.Text
Imports System.Security.Cryptography
Imports System.Net.NetworkInformation
Imports Microsoft.Win32


''' <summary>
''' Lets the program start in one of two ways: by decrypting a marker file with a key built from
''' this machine's network adapter address, or by typing a password that is checked against a salted
''' PBKDF2 hash held in the app settings. mac stores the adapter address in the shared password
''' field, and both Encoding and Decoding read that field. Decoding calls mehet when decryption
''' gives text and kilepes when it does not. mehet hides the form and opens the start screen, and
''' kilepes reports the error and exits.
''' </summary>
Public Class login
    Dim kodoltszoveg As Integer = 0
    Dim nic As NetworkInterface
    Dim password As String
    Private Sub login_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs)

    End Sub

    ''' <summary>
    ''' When the marker file exists, the form is disabled and hidden before anyone sees it, and
    ''' Decoding decides whether to continue or exit. Otherwise the form is shown for password
    ''' entry.
    ''' </summary>
    Private Sub login_Load1(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        If My.Computer.FileSystem.FileExists("C:\Program Files\MelnezoSM\Sec\Melnezo.chr") Then
            Enabled = False
            Opacity = 100
            Visible = False
            Call Decoding()
        Else
            Enabled = True
            Opacity = 100
            Visible = True
        End If

    End Sub
    Public Sub ellenorzes()
        If My.Computer.FileSystem.FileExists("c:\Program Files\MelnezoSM\Sec\Melnezo.chr") Then
            Call Decoding()

            Me.Hide()
            Opacity = 0
            Form1.Show()
            Form1.datumellenorzes()
        End If
    End Sub
    Private Sub TextBox1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Dim hang = CreateObject("SAPI.spvoice")

        If e.KeyCode = Keys.Escape Then Me.Close()
        If e.KeyCode = Keys.Enter Then
            ' The setting holds two Base64 parts separated by a colon: the salt first, then the
            ' expected derived key.
            Dim jelszo() As String = Configuration.ConfigurationManager.AppSettings("jelszo").Split(":"c)
            ' PBKDF2 with 10000 iterations yields 20 bytes, whose Base64 form is 28 characters;
            ' only an exact match with the stored part passes.
            If Convert.ToBase64String(New Rfc2898DeriveBytes(TextBox1.Text, Convert.FromBase64String(jelszo(0)), 10000).GetBytes(20)) = jelszo(1) Then
                Call mehet()
            Else
                hang.Speak("Access denide!")
                TextBox1.Text = ""
            End If
        End If

    End Sub
    Public Sub mehet()
        Me.Enabled = False
        Me.Visible = False
        Opacity = 0
        Form1.datumellenorzes()
        inditokepernyo.Show()

    End Sub
    Public Sub kilepes()
        MsgBox("Hibás a kódolt fájl!!!", MsgBoxStyle.Critical)
        MsgBox("Próbáld meg kitörölni!", MsgBoxStyle.Information)
        Application.Exit()

    End Sub


    ''' <summary>
    ''' Keeps only the first adapter's address; with no adapters the password field is left
    ''' unchanged.
    ''' </summary>
    Public Sub mac()

        Dim nics() As NetworkInterface = NetworkInterface.GetAllNetworkInterfaces()
        For Each nic As NetworkInterface In nics
            password = String.Format(nic.GetPhysicalAddress.ToString())
            Exit For
        Next

    End Sub
    Public Sub Encoding()
        Dim code As String = "MelnezoQL"
        Call mac()
        Dim encText As String

        ' Get the MAC
        'the key is a series of repeats of the mac.

        Dim Security As New Simple3Des(password & password & password & password)

        encText = Security.EncryptData(code)

        ' Write these down in a file...

        My.Computer.FileSystem.WriteAllText("c:\Program Files\MelnezoSM\Sec\Melnezo.chr", encText, False)

    End Sub

    Public Sub Decoding()
        Dim data = My.Computer.FileSystem.ReadAllText("c:\Program Files\MelnezoSM\Sec\Melnezo.chr")
        Call mac()

        'this might not work on pc failure or change...
        Dim Security As New Simple3Des(password & password & password & password)
        Dim plainText As String

        Try
            plainText = Security.DecryptData(data)
        Catch ex As System.Security.Cryptography.CryptographicException

        End Try
        ' A failed decryption leaves plainText as Nothing, which VB treats as equal to an empty
        ' string, so both cases end in kilepes.
        If plainText = "" Then
            Call kilepes()
        Else
            Call mehet()
        End If

    End Sub

End Class
