''' <summary>
''' Start screen shown after login. Three buttons each store a list name in Form1's default
''' instance, refill its tree and bring it forward, a fourth writes the key file through
''' login.Encoding, and closing the screen ends the application.
''' </summary>
Public Class inditokepernyo

    Private Sub menuvalasztas(ByVal fomenu As String)
        ' fomenu must be set first, because listafeltoltes picks its query from it.
        Form1.fomenu = fomenu
        Form1.listafeltoltes()
        Form1.Show()
        Form1.Activate()
    End Sub

    Private Sub ButtonSzerverek_Click(sender As System.Object, e As System.EventArgs) Handles ButtonSzerverek.Click
        Call menuvalasztas("szerverek")
    End Sub

    Private Sub ButtonSwitch_Click(sender As System.Object, e As System.EventArgs) Handles ButtonSwitch.Click
        Call menuvalasztas("switch")
    End Sub

    Private Sub ButtonEgyeb_Click(sender As System.Object, e As System.EventArgs) Handles ButtonEgyeb.Click
        Call menuvalasztas("egyeb")
    End Sub

    ' Writes the key file, so the next start on this computer needs no password.
    Private Sub ButtonGep_Click(sender As System.Object, e As System.EventArgs) Handles ButtonGep.Click
        login.Encoding()
    End Sub

    Private Sub inditokepernyo_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Application.Exit()
    End Sub
End Class
