''' <summary>
''' A fresh copy of the stubs/ stand-in machine, with its own copy of the build output (and so of
''' FindCAD.txt) in app/. Start runs FindCAD.exe there as a child process, as a user does; the
''' dialogs are answered with xdotool on the display the tests run in.
''' </summary>
Public Class StandIn
    Implements IDisposable

    Public Const HKCU As String = "home/.mono/registry/CurrentUser/"
    Public Const HKLM As String = "registry/LocalMachine/"
    Public Const Sid As String = "S-1-5-21-3623811015-3361044348-30300820-1013"
    Public Const HKU As String = "registry/Users/" & Sid & "/"
    Public Const Acad As String = "software/autodesk/autocad/r23.1/acad-3001:409/"
    Public Const Appload As String = Acad & "profiles/<<unnamed profile>>/dialogs/appload/"
    Public Const BricsKey As String = "software/bricsys/bricscad/v20x64/en_us"
    Public Const UserLine As String = "(setvar ""CMDECHO"" 0)"

    ''' <summary>
    ''' Mono writes registry changes to its files 3 s after them. A process that ends on a message box
    ''' may die of a GDI+ error in a finalizer before its own exit-time write, so a box that ends the
    ''' program is answered only after this wait.
    ''' </summary>
    Public Const WriteDelay As Integer = 3500
    Private Shared ReadOnly Repo As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    Public ReadOnly Root As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    Public ReadOnly App As String = Root & "/app"
    Private Proc As Process

    Public Sub New()
        Run("cp", "-a " & Repo & "/stubs " & Root)
        Run("cp", "-a " & Repo & "/src/bin/Debug/net48 " & App)
        Dim key As String = Root & "/" & HKLM & BricsKey & "/values.xml"
        IO.File.WriteAllText(key, IO.File.ReadAllText(key).Replace("STUBROOT", Root))
    End Sub

    ''' <summary>Sets line n of this copy's FindCAD.txt to key=value, keeping its key.</summary>
    Public Sub SetLine(n As Integer, value As String)
        Dim lines() As String = IO.File.ReadAllLines(App & "/FindCAD.txt")
        lines(n - 1) = Split(lines(n - 1), "=")(0) & "=" & value
        IO.File.WriteAllLines(App & "/FindCAD.txt", lines)
    End Sub

    Public Sub Start(ParamArray args() As String)
        Dim psi As New ProcessStartInfo("mono", App & "/FindCAD.exe " & String.Join(" ", args)) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.EnvironmentVariables("MONO_REGISTRY_PATH") = Root & "/registry"
        psi.EnvironmentVariables("HOME") = Root & "/home"
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Proc = Process.Start(psi)
    End Sub

    ''' <summary>Runs FindCAD.exe with these arguments and expects it to end by itself.</summary>
    Public Sub RunAlone(ParamArray args() As String)
        Start(args)
        Assert.True(Ended(), "FindCAD.exe did not end by itself")
    End Sub

    Public Function Ended(Optional seconds As Integer = 30) As Boolean
        Return Proc.WaitForExit(seconds * 1000)
    End Function

    ''' <summary>The first visible window whose name matches the pattern, waited for; Nothing if none comes.</summary>
    Public Function Window(pattern As String, Optional seconds As Integer = 30) As String
        For i As Integer = 1 To seconds * 5
            Dim found As String = Run("xdotool", "search --onlyvisible --name """ & pattern & """")
            If found <> "" Then Return Split(found, vbLf)(0)
            Threading.Thread.Sleep(200)
        Next
        Return Nothing
    End Function

    ''' <summary>The name of the window that Window finds, as its text reads.</summary>
    Public Function Name(pattern As String) As String
        Return Run("xdotool", "getwindowname " & Window(pattern))
    End Function

    ''' <summary>Clicks inside the window whose name matches the pattern, at x, y from its corner.</summary>
    Public Sub Click(pattern As String, Optional x As Integer = 5, Optional y As Integer = 5)
        Dim id As String = Window(pattern)
        Assert.True(id IsNot Nothing, "no window " & pattern)
        Threading.Thread.Sleep(500) ' a window just shown takes a moment to accept clicks
        Run("xdotool", "mousemove --window " & id & " " & x & " " & y & " click 1")
    End Sub

    ''' <summary>Enter on the message box (captioned FindCAD): its default button, OK. (xdotool's names ignore case, so "OK" finds Ok too.)</summary>
    Public Sub PressEnterOnBox()
        Threading.Thread.Sleep(WriteDelay)
        Click("^FindCAD$")
        Run("xdotool", "key Return")
    End Sub

    Public ReadOnly Property Lsp As String
        Get
            Return IO.File.ReadAllText(Root & "/BricsCAD/Support/on_doc_load.lsp", Text.Encoding.GetEncoding(1252))
        End Get
    End Property

    ''' <summary>The value of a key in this copy's registry, key being its folder under Root.</summary>
    Public Function Value(key As String, name As String) As String
        Dim file As String = Root & "/" & key & "/values.xml"
        If Not IO.File.Exists(file) Then Return Nothing
        Return (From v In XDocument.Load(file).Root.Elements("value") Where v.@name = name Select text = v.Value).FirstOrDefault()
    End Function

    ''' <summary>Every file of the stand-in outside app/ (but Mono's own last-btime), with its content, to tell whether a run wrote anything.</summary>
    Public Function Snapshot() As String
        Return String.Join(vbLf, From f In IO.Directory.GetFiles(Root, "*", IO.SearchOption.AllDirectories)
                                 Where Not f.StartsWith(App) AndAlso Not f.EndsWith("last-btime") Order By f Select f & vbLf & IO.File.ReadAllText(f))
    End Function

    Private Shared Function Run(file As String, args As String) As String
        Dim p As Process = Process.Start(New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8})
        Dim out As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return out.Trim()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Proc IsNot Nothing AndAlso Not Proc.HasExited Then Proc.Kill()
        Run("rm", "-rf " & Root)
    End Sub
End Class
