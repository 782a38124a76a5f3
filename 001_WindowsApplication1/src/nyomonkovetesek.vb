Imports MySql.Data.MySqlClient
Imports System.Net
''' <summary>
''' Shows a record's change history as one combined RTF document. Load picks a routine by
''' Form1.fomenu: "szerverek" runs szervernyomonkovetes, and "switch" or "egyeb" runs
''' sw_egyeb_nyomonkovetese. Each routine reads MySQL rows newest-first. For each row it adds a
''' highlighted header (time, machine name, IP), the stored RTF content and a separator line to a
''' scratch RichTextBox, then moves the result into RichTextBox1.
''' </summary>
Public Class nyomonkovetesek
    Dim richtextbox2 As New RichTextBox

    Private Sub nyomonkovetesek_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim gepnev As String, hostname As String
        Dim ipadressz As IPHostEntry
        Dim ipadresszarray() As Net.IPAddress

        gepnev = My.Computer.Name
        ipadressz = Dns.GetHostByName(My.Computer.Name)
        ipadresszarray = ipadressz.AddressList
        hostname = ipadresszarray(0).ToString

        Select Case Form1.fomenu
            Case "szerverek"
                Call szervernyomonkovetes()
            Case "switch"
                Call sw_egyeb_nyomonkovetese()
            Case "egyeb"
                Call sw_egyeb_nyomonkovetese()
        End Select
    End Sub

    Public Sub sw_egyeb_nyomonkovetese()
        Dim rtf1 As String
        Dim reader As MySql.Data.MySqlClient.MySqlDataReader
        Dim adat As String, adatid As String, ideje As String, gepnev As String, ipcim As String
        Dim searchString As String, rtf2 As String, erintettoke As String
        Dim RichTextBox2 As New RichTextBox
        Dim data As String


        ' Table names cannot be query parameters, so the table name is built from the menu value;
        ' for example, fomenu "switch" reads switch_valtozasa. Only the id is bound.
        searchString = "SELECT * FROM " & Form1.fomenu & "_valtozasa WHERE id = @id ORDER BY `ideje` DESC"

        Using conn As New MySqlConnection(Form1.connStr)
        Dim cmd As New MySqlCommand(searchString, conn)
        cmd.Parameters.AddWithValue("@id", Form1.id_egyeb)
        MsgBox(searchString)
        conn.Open()
        reader = cmd.ExecuteReader()

        ' Reset before reading so these hold defined values even when the query returns no rows.
        ideje = ""
        adatid = ""
        adat = ""
        data = ""
        Do While reader.Read
            ' GetString throws on a NULL column, so each row needs values in all six columns read
            ' here.
            adat = reader.GetString("adatrtf")
            adatid = reader.GetString("id")
            ideje = reader.GetString("ideje")
            gepnev = reader.GetString("gepnev")
            ipcim = reader.GetString("ipcim")
            erintettoke = reader.GetString("megnevezes")
            ' Separator block appended after each entry: a bold italic line of dashes in Calibri.
            rtf2 = "{\rtf1\ansi\ansicpg1250\deff0\deflang1038{\fonttbl{\f0\fnil\fcharset238 Calibri;}{\f1\fnil\fcharset0 Calibri;}}" & _
"{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\sa200\sl276\slmult1\b\i\f0\fs28 " & _
"--------------------------------------------------------------------------------------------" & _
"\par\lang1033\b0\i0\f1\fs22\par}"

            ' Header block for each change: time, machine name and IP address in red text on a
            ' yellow highlight, using code page 1250 with accented letters written as \'hh
            ' escapes.
            rtf1 = "{\rtf1\ansi\ansicpg1250\deff0\deflang1038{\fonttbl{\f0\fnil\fcharset238 Calibri;}{\f1\fnil\fcharset0 Calibri;}}" & _
                   "{\colortbl ;\red255\green0\blue0;\red255\green255\blue0;}" & _
                   "{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\sl240\slmult1\cf1\highlight2\b\f0\fs28 M\'f3dos\'edt\'e1s ideje:\tab\b0\i " & ideje & _
                   "\b\i0\par G\'e9p n\'e9ve:\tab\tab\b0\i " & gepnev & "\b\i0\par IP c\'edme:\tab\tab\b0\i " & ipcim & "\cf0\highlight0\b\i0\par \pard\sa200\sl276\slmult1\tab\i  \par\lang1033\b0\i0\f1\fs22\par}"
            ' RichTextBox1 acts as a parser. Its Rtf output is inserted at the scratch box's
            ' caret, and each insert leaves the caret after itself, so the pieces pile up in row
            ' order.
            RichTextBox1.Rtf = rtf1
            RichTextBox2.SelectedRtf = RichTextBox1.Rtf
            RichTextBox1.Clear()

            ' The stored column must itself be valid RTF; otherwise setting Rtf throws an
            ' ArgumentException and ends the routine.
            RichTextBox1.Rtf = adat
            RichTextBox2.SelectedRtf = RichTextBox1.Rtf
            RichTextBox1.Clear()

            RichTextBox1.Rtf = rtf2
            RichTextBox2.SelectedRtf = RichTextBox1.Rtf
            RichTextBox1.Clear()
        Loop
        ' The caption uses the megnevezes of the last row read. With no rows, erintettoke is
        ' Nothing and the caption is only the suffix.
        Me.Text = erintettoke & "  módosításai"
        RichTextBox1.Rtf = RichTextBox2.Rtf
        RichTextBox2.Clear()
        reader.Close()
        conn.Close()
        End Using
        RichTextBox1.Visible = True
        RichTextBox1.Focus()

    End Sub
    Public Sub szervernyomonkovetes()
        Dim rtf1 As String
        Dim adat As String, adatid As String, ideje As String, gepnev As String, ipcim As String
        Dim searchString As String, rtf2 As String
        Dim RichTextBox2 As New RichTextBox
        Dim data As String
        Dim reader As MySql.Data.MySqlClient.MySqlDataReader

        ' The value "minden" lists every change for the server. Any other value is used as an
        ' adatid; for example, "3" keeps only rows with sz.adatid = 3.
        Select Case Form1.valtozasszerver
            Case "minden"
                searchString = "SELECT sz.ideje, sz.szerverid,sz.adatid, sz.adat, sz.gepnev, sz.ipcim FROM `szerverek`.`szerveradatok_valtozasa` sz, szerverek.szerverek a WHERE a.szerver = @szerver and a.id = sz.szerverid ORDER BY sz.`ideje` DESC"
            Case Else
                searchString = _
"SELECT sz.ideje, sz.szerverid,sz.adatid, sz.adat, sz.gepnev, sz.ipcim FROM `szerverek`.`szerveradatok_valtozasa` sz, szerverek.szerverek a WHERE a.szerver = @szerver and a.id = sz.szerverid and sz.adatid = @adatid ORDER BY sz.`ideje` DESC"
        End Select

        Using conn As New MySqlConnection(Form1.connStr)
        Dim cmd As New MySqlCommand(searchString, conn)
        cmd.Parameters.AddWithValue("@szerver", Form1.szervernevnode)
        ' Both parameters are bound whichever query was chosen, although the "minden" query has no
        ' @adatid placeholder.
        cmd.Parameters.AddWithValue("@adatid", Form1.valtozasszerver)
        conn.Open()
        reader = cmd.ExecuteReader()

        ideje = ""
        adatid = ""
        adat = ""
        data = ""
        ' Here the caption comes from the selected server name before reading, so it is set even
        ' when no rows come back.
        Me.Text = Form1.szervernevnode & "  módosításai"

        Do While reader.Read
            ' Content comes from column adat here rather than adatrtf. The per-row assembly below
            ' repeats the one in sw_egyeb_nyomonkovetese.
            adat = reader.GetString("adat")
            adatid = reader.GetString("adatid")
        
            ideje = reader.GetString("ideje")
            gepnev = reader.GetString("gepnev")
            ipcim = reader.GetString("ipcim")
           
            rtf2 = "{\rtf1\ansi\ansicpg1250\deff0\deflang1038{\fonttbl{\f0\fnil\fcharset238 Calibri;}{\f1\fnil\fcharset0 Calibri;}}" & _
"{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\sa200\sl276\slmult1\b\i\f0\fs28 " & _
"--------------------------------------------------------------------------------------------" & _
"\par\lang1033\b0\i0\f1\fs22\par}"

            rtf1 = "{\rtf1\ansi\ansicpg1250\deff0\deflang1038{\fonttbl{\f0\fnil\fcharset238 Calibri;}{\f1\fnil\fcharset0 Calibri;}}" & _
                   "{\colortbl ;\red255\green0\blue0;\red255\green255\blue0;}" & _
                   "{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\sl240\slmult1\cf1\highlight2\b\f0\fs28 M\'f3dos\'edt\'e1s ideje:\tab\b0\i " & ideje & _
                   "\b\i0\par G\'e9p n\'e9ve:\tab\tab\b0\i " & gepnev & "\b\i0\par IP c\'edme:\tab\tab\b0\i " & ipcim & "\cf0\highlight0\b\i0\par \pard\sa200\sl276\slmult1\tab\i  \par\lang1033\b0\i0\f1\fs22\par}"
            RichTextBox1.Rtf = rtf1
            RichTextBox2.SelectedRtf = RichTextBox1.Rtf
            RichTextBox1.Clear()

            RichTextBox1.Rtf = adat
            RichTextBox2.SelectedRtf = RichTextBox1.Rtf
            RichTextBox1.Clear()

            RichTextBox1.Rtf = rtf2
            RichTextBox2.SelectedRtf = RichTextBox1.Rtf
            RichTextBox1.Clear()
        Loop
        RichTextBox1.Rtf = RichTextBox2.Rtf
        RichTextBox2.Clear()
        reader.Close()
        conn.Close()
        End Using
        RichTextBox1.Visible = True
        RichTextBox1.Focus()

    End Sub

End Class
