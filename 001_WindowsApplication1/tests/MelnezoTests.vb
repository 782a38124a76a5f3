Imports System.Net.NetworkInformation
Imports System.Security.Cryptography

''' <summary>
''' xUnit creates a new instance for each test and disposes it afterwards. Each test therefore gets
''' its own Harness: no key file, empty dialog list and fresh forms.
''' </summary>
Public Class MelnezoTests
    Implements IDisposable

    Private h As New Harness

    Public Sub Dispose() Implements IDisposable.Dispose
        h.Dispose()
    End Sub

    Private Shared Sub Belepes()
        Harness.Forms.login.Show()
        ' Typing the accepted password and pressing Enter is the path every test past the login
        ' takes.
        Harness.Enter("galaxis")
    End Sub

    Private Shared Sub DuplaKattintas(fa As TreeView, node As TreeNode)
        ' A left-button double-click (two clicks) at 0,0 on the given node, raised as the tree
        ' itself would raise it.
        Harness.Raise(fa, "OnNodeMouseDoubleClick", New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 2, 0, 0))
    End Sub

    <Fact>
    Public Sub Jelszo_ElrejtiALogint_EsMegnyitjaAzInditokepernyot()
        Belepes()

        Assert.False(Harness.Forms.login.Visible)
        Assert.True(Harness.Ablak(Of inditokepernyo)().Visible)
        Assert.Empty(h.Dialogs)
        ' The settings hold only a salted hash of the password; the program holds no copy of it.
        Dim latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)
        ' Code page 28591 maps every byte to exactly one character. This turns a search for the
        ' UTF-16 bytes of the text inside the assembly file into a plain substring search.
        Assert.DoesNotContain(latin1.GetString(Text.Encoding.Unicode.GetBytes("galaxis")), IO.File.ReadAllText(GetType(login).Assembly.Location, latin1))
    End Sub

    <Fact>
    Public Sub RosszJelszo_MegszolalEsUrit_AzEscBezar()
        Dim ablak As login = Harness.Forms.login
        ablak.Show()

        Harness.Enter("rossz")

        ' The rejection is spoken through SpVoice, whose output lands in Kimenet.
        Assert.Equal("Access denide!", h.Kimenet.ToString().Trim())
        Assert.Equal("", ablak.TextBox1.Text)
        Assert.True(ablak.Visible)
        Assert.Null(Harness.Ablak(Of inditokepernyo)())
        ' Escape on the password box closes and disposes the login form.
        Harness.Raise(ablak.TextBox1, "OnKeyDown", New KeyEventArgs(Keys.Escape))
        Assert.True(ablak.IsDisposed)
    End Sub

    <Fact>
    Public Sub GepMegjegyzese_MegirjaAKulcsfajlt()
        Belepes()

        Harness.Ablak(Of inditokepernyo)().ButtonGep.PerformClick()

        ' The key is the first network interface's MAC address repeated four times, and the file
        ' must decrypt to MelnezoQL.
        Dim mac As String = NetworkInterface.GetAllNetworkInterfaces()(0).GetPhysicalAddress.ToString()
        Assert.Equal("MelnezoQL", New Simple3Des(mac & mac & mac & mac).DecryptData(IO.File.ReadAllText(Harness.KULCSFAJL)))
    End Sub

    <Fact>
    Public Sub Kulcsfajllal_JelszoNelkulIndul()
        ' The key file is written before login is shown. Showing login then skips the password:
        ' the form stays invisible and disabled while the start screen opens.
        Harness.Forms.login.Encoding()
        Harness.Link()

        Harness.Forms.login.Show()

        Assert.Equal(0, Harness.Forms.login.Opacity)
        Assert.False(Harness.Forms.login.Enabled)
        Assert.True(Harness.Ablak(Of inditokepernyo)().Visible)
    End Sub

    <Fact>
    Public Sub MasKulccsalKeszultKulcsfajl_HibatJelezEsKilep()
        ' A file encrypted under another key makes DecryptData throw. The test expects exactly
        ' these two dialogs, in this order, and no start screen.
        IO.File.WriteAllText(Harness.KULCSFAJL, New Simple3Des("masik gep").EncryptData("MelnezoQL"))
        Harness.Link()

        Harness.Forms.login.Show()

        Assert.Equal({"Hibás a kódolt fájl!!!", "Próbáld meg kitörölni!"}, h.Dialogs)
        Assert.Null(Harness.Ablak(Of inditokepernyo)())
    End Sub

    <Fact>
    Public Sub Szerverek_MindenValtozasUjabbElol_AdatElemCsakAzAdottat()
        Belepes()
        Harness.Ablak(Of inditokepernyo)().ButtonSzerverek.PerformClick()
        Dim fa As TreeView = Harness.Forms.Form1.TreeView1
        Assert.Equal({"SRV-DB01", "SRV-WEB01"}, fa.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        ' The second server, SRV-WEB01, has the changes with adatid 1 and 2 in the sample data.
        Assert.Equal({"1", "2"}, fa.Nodes(1).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))

        ' Double-clicking a root sets valtozasszerver to "minden", so every change of the server
        ' is shown, newest first, as the IndexOf order checks.
        DuplaKattintas(fa, fa.Nodes(1))

        Dim ablak As nyomonkovetesek = Harness.Ablak(Of nyomonkovetesek)()
        Dim szoveg As String = ablak.RichTextBox1.Text
        Assert.Equal("SRV-WEB01  módosításai", ablak.Text)
        Assert.True(0 <= szoveg.IndexOf("OS: Debian 12") AndAlso szoveg.IndexOf("OS: Debian 12") < szoveg.IndexOf("RAM: 16 GB") AndAlso szoveg.IndexOf("RAM: 16 GB") < szoveg.IndexOf("RAM: 8 GB"))
        Assert.Contains("Módosítás ideje:" & vbTab & "11/20/2026 10:00:00", szoveg)
        Assert.Contains("NOC-PC", szoveg)
        Assert.Contains("IP címe:" & vbTab & vbTab & "127.0.0.2", szoveg)
        Assert.Contains("-----", szoveg)

        ' Double-clicking the child with adatid 1 shows that change alone. Its RAM line is
        ' present, while the newer change's OS line is absent.
        DuplaKattintas(fa, fa.Nodes(1).Nodes(0))

        szoveg = Harness.Ablak(Of nyomonkovetesek)().RichTextBox1.Text
        Assert.Contains("RAM: 8 GB", szoveg)
        Assert.DoesNotContain("OS: Debian 12", szoveg)
    End Sub

    <Theory>
    <InlineData("ButtonSwitch", "switch", "SW-CORE01", "Firmware 15.4", "Firmware 15.2")>
    <InlineData("ButtonEgyeb", "egyeb", "UPS-01", "New battery pack", "New battery pack")>
    Public Sub SwitchEsEgyeb_ALekerdezesUtanAzElemValtozasai(gomb As String, tabla As String, elem As String, ujabb As String, regebbi As String)
        Belepes()
        CType(Harness.Ablak(Of inditokepernyo)().Controls(gomb), Button).PerformClick()
        Dim fa As TreeView = Harness.Forms.Form1.TreeView1
        Assert.Equal(elem, fa.Nodes(0).Text)

        DuplaKattintas(fa, fa.Nodes(0))

        Dim ablak As nyomonkovetesek = Harness.Ablak(Of nyomonkovetesek)()
        Dim szoveg As String = ablak.RichTextBox1.Text
        ' For switch and egyeb, the only dialog raised shows the query text, parameterised by @id
        ' and sorted by ideje descending.
        Assert.Equal({"SELECT * FROM " & tabla & "_valtozasa WHERE id = @id ORDER BY `ideje` DESC"}, h.Dialogs)
        Assert.Equal(elem & "  módosításai", ablak.Text)
        ' For egyeb the newer and older texts are equal, so comparing against LastIndexOf with <=
        ' still passes when they coincide.
        Assert.True(0 <= szoveg.IndexOf(ujabb) AndAlso szoveg.IndexOf(ujabb) <= szoveg.LastIndexOf(regebbi))
    End Sub

    <Fact>
    Public Sub Datumellenorzes_CsakElteroDatumnalFigyelmeztet()
        Harness.Forms.Form1.datumellenorzes()
        Assert.Empty(h.Dialogs)

        ' UTC+13 and UTC-12 are 25 hours apart, so their dates always differ. If UTC+13 falls on
        ' the local date, UTC-12 cannot, and the server date is guaranteed to differ.
        Harness.Sql("SET GLOBAL time_zone = '" & If(DateTime.UtcNow.AddHours(13).Date <> Now.Date, "+13:00", "-12:00") & "'")
        ' SET GLOBAL affects only new sessions, so the pools are cleared to force a fresh
        ' connection.
        MySql.Data.MySqlClient.MySqlConnection.ClearAllPools()
        Try
            Harness.Forms.Form1.datumellenorzes()
        Finally
            ' Restoring the time zone in Finally keeps it from leaking into other tests when the
            ' call throws.
            Harness.Sql("SET GLOBAL time_zone = 'SYSTEM'")
        End Try

        ' Single also checks that exactly one warning appeared, namely the one after the shift.
        Assert.StartsWith("A számítógép dátuma (" & Now.ToShortDateString & ") eltér", h.Dialogs.Single())
    End Sub

    <Fact>
    Public Sub Simple3Des_VisszafejtiAmitTitkosit_MasKulccsalHibat()
        Dim titkos As String = New Simple3Des("kulcs").EncryptData("MelnezoQL")

        Assert.NotEqual("MelnezoQL", titkos)
        Assert.Equal("MelnezoQL", New Simple3Des("kulcs").DecryptData(titkos))
        ' A different key string yields a different Key, so the padding check fails and
        ' CryptographicException is raised.
        Assert.Throws(Of CryptographicException)(Function() New Simple3Des("masik gep").DecryptData(titkos))
    End Sub
End Class
