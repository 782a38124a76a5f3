Imports MySql.Data.MySqlClient

Public Class Form1
    ''' <summary>
    ''' Names the list to show and is set by the start screen before listafeltoltes is called.
    ''' "szerverek" selects the server query; any other value becomes the table prefix in front of
    ''' _valtozasa.
    ''' </summary>
    Public fomenu As String = ""
    Public connStr As String = "Server=localhost;Database=szerverek;Uid=melnezo;Pwd=melnezo;Charset=utf8mb4"
    ''' <summary>
    ''' These three fields are set on a double-click, just before the nyomonkovetesek window is
    ''' created. szervernevnode holds the chosen server's name, valtozasszerver holds one adatid or
    ''' "minden" for all its changes, and id_egyeb holds the chosen item's id.
    ''' </summary>
    Public szervernevnode As String = ""
    Public valtozasszerver As String = "minden"
    Public id_egyeb As String = ""

    ' Fills the tree with what fomenu names: the servers, each with the adatid values of its
    ' changes under it, or the items of switch_valtozasa or egyeb_valtozasa.
    Public Sub listafeltoltes()
        Dim searchString As String
        Dim reader As MySqlDataReader
        Dim szervernode As TreeNode = Nothing
        Dim elemnode As TreeNode

        If fomenu = "szerverek" Then
            ' The LEFT JOIN keeps a server with no changes as one row with a NULL adatid. Sorting
            ' by server keeps each server's rows together for the loop below.
            searchString = "SELECT a.szerver, sz.adatid FROM szerverek a LEFT JOIN szerveradatok_valtozasa sz ON sz.szerverid = a.id " & _
                           "GROUP BY a.szerver, sz.adatid ORDER BY a.szerver, sz.adatid"
        Else
            searchString = "SELECT DISTINCT id, megnevezes FROM " & fomenu & "_valtozasa ORDER BY megnevezes"
        End If

        Dim conn As New MySqlConnection(connStr)
        Dim cmd As New MySqlCommand(searchString, conn)
        conn.Open()
        reader = cmd.ExecuteReader()

        TreeView1.Nodes.Clear()
        Do While reader.Read
            If fomenu = "szerverek" Then
                ' Rows arrive sorted by server, so a new name starts a new root. Rows (SRV-DB01,
                ' NULL), (SRV-WEB01, 1), (SRV-WEB01, 2) give two roots, the second with children 1
                ' and 2.
                If szervernode Is Nothing OrElse szervernode.Text <> reader.GetString("szerver") Then
                    szervernode = TreeView1.Nodes.Add(reader.GetString("szerver"))
                End If
                If Not reader.IsDBNull(reader.GetOrdinal("adatid")) Then szervernode.Nodes.Add(reader.GetString("adatid"))
            Else
                elemnode = TreeView1.Nodes.Add(reader.GetString("megnevezes"))
                ' The id is kept in Tag because the double-click handler reads it from there.
                elemnode.Tag = reader.GetString("id")
            End If
        Loop
        reader.Close()
        conn.Close()
        TreeView1.ExpandAll()
        Me.Text = "Melnezo SPD - " & fomenu
    End Sub

    Private Sub TreeView1_NodeMouseDoubleClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseDoubleClick
        If fomenu = "szerverek" Then
            If e.Node.Parent Is Nothing Then
                szervernevnode = e.Node.Text
                valtozasszerver = "minden"
            Else
                szervernevnode = e.Node.Parent.Text
                valtozasszerver = e.Node.Text
            End If
        Else
            id_egyeb = e.Node.Tag
        End If
        Dim ablak As New nyomonkovetesek
        ablak.Show()
    End Sub

    ' Every change is stamped with its time (ideje): warns when this computer's date differs
    ' from the database server's.
    Public Sub datumellenorzes()
        Dim conn As New MySqlConnection(connStr)
        Dim cmd As New MySqlCommand("SELECT NOW()", conn)
        Dim szerverido As DateTime

        conn.Open()
        ' ExecuteScalar returns an Object, which is converted implicitly to DateTime.
        szerverido = cmd.ExecuteScalar()
        conn.Close()
        ' Only the dates are compared, so clocks that differ by some hours on the same day raise
        ' no warning.
        If szerverido.Date <> Now.Date Then
            MsgBox("A számítógép dátuma (" & Now.ToShortDateString & ") eltér az adatbázis-szerver dátumától (" & _
                   szerverido.ToShortDateString & ")!", MsgBoxStyle.Exclamation)
        End If
    End Sub

End Class
