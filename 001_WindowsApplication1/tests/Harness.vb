Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Answers each modal dialog as it opens, keeping its text; starts every test without a key file
' and with fresh default forms.
Public Class Harness
    Implements IDisposable

    Public Const KULCSFAJL As String = "c:\Program Files\MelnezoSM\Sec\Melnezo.chr"
    Public ReadOnly Dialogs As New List(Of String)
    Public Answer As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.OK
    Public ReadOnly Kimenet As New IO.StringWriter
    ''' <summary>
    ''' Polls every 20 ms. A modal dialog runs its own message loop, so ticks still arrive while the
    ''' code under test is blocked inside it.
    ''' </summary>
    Private WithEvents Idozito As New Timer With {.Interval = 20}

    Public Sub New()
        ' Both the path and its spelling with a capital C are removed, since on a case-sensitive
        ' file system they are two separate files.
        IO.File.Delete(KULCSFAJL)
        IO.File.Delete("C" & KULCSFAJL.Substring(1))
        ' Console output, including what SpVoice.Speak writes, is captured in Kimenet.
        Console.SetOut(Kimenet)
        Idozito.Start()
    End Sub

    Private Sub Idozito_Tick(sender As Object, e As EventArgs) Handles Idozito.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso x.Visible).ToList()
            ' A message box keeps its text in a private msgbox_text field; other dialogs are
            ' recorded by their title.
            Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dialogs.Add(If(fi Is Nothing, f.Text, CStr(fi.GetValue(f))))
            Answer(f)
        Next
    End Sub

    Friend Shared ReadOnly Property Forms As Global.WindowsApplication1.My.MyProject.MyForms
        Get
            Return Global.WindowsApplication1.My.MyProject.Forms
        End Get
    End Property

    ' Calls a control's protected On… method, as a key press or a double-click does.
    Public Shared Sub Raise(c As Control, sMethod As String, e As EventArgs)
        c.GetType().GetMethod(sMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {e})
    End Sub

    Public Shared Sub Enter(szoveg As String)
        Forms.login.TextBox1.Text = szoveg
        Raise(Forms.login.TextBox1, "OnKeyDown", New KeyEventArgs(Keys.Enter))
    End Sub

    ' Joins the two spellings of the key file, as start.sh does.
    Public Shared Sub Link()
        ' Makes the capital-C path a symbolic link to KULCSFAJL, so either spelling reaches the
        ' same file.
        Process.Start("ln", "-s '" & KULCSFAJL & "' 'C" & KULCSFAJL.Substring(1) & "'").WaitForExit()
    End Sub

    Public Shared Sub Sql(parancs As String)
        ' The statement is wrapped in double quotes, so it must not contain any itself.
        Process.Start("mariadb", "-e """ & parancs & """").WaitForExit()
    End Sub

    Public Shared Function Ablak(Of T As Form)() As T
        ' Returns the most recently opened form of type T, or Nothing when none is open.
        Return Application.OpenForms.OfType(Of T)().LastOrDefault()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Application.DoEvents()
        Idozito.Stop()
        ' The forms are copied first, because disposing a form removes it from OpenForms during
        ' the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        ' Clearing the default instances makes the next access create fresh forms.
        Forms.Form1 = Nothing
        Forms.login = Nothing
        Forms.inditokepernyo = Nothing
    End Sub
End Class
