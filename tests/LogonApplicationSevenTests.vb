Imports System.IO
Imports System.Xml.Linq
Imports Xunit

' Runs the built program under Mono on the X display and drives it with xdotool, on a fresh
' copy of stubs/ for each test. One class, so that the runs never share the display.
Public Class LogonApplicationSevenTests
    Implements IDisposable

    ''' <summary>
    ''' Root is four directory levels above the test assembly's directory; Exe takes the name of the
    ''' parent of that assembly directory and looks for the program under a folder of the same name
    ''' in src/bin.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", ".."))
    Private Shared ReadOnly Exe As String = Path.Combine(Root, "src", "bin", New DirectoryInfo(AppContext.BaseDirectory).Parent.Name, "net48", "LogonApplicationSeven.exe")
    ''' <summary>
    ''' This is the key directory under the registry folder that Start hands to Mono; OEMBackground
    ''' reads the values.xml file inside it.
    ''' </summary>
    Private Const BackgroundKey As String = "registry/LocalMachine/software/microsoft/windows/currentversion/authentication/logonui/background"
    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own random temporary
    ''' directory, and Dispose removes it.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private App As Process

    Public Sub New()
        ' Dir does not exist yet, so cp -r creates Dir as the copy of stubs itself rather than as
        ' a subfolder of it.
        Run("cp", "-r", Path.Combine(Root, "stubs"), Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' App is Nothing when a test never started the program; the wait ensures the process is
        ' gone before its working directory is deleted.
        If App IsNot Nothing AndAlso Not App.HasExited Then App.Kill()
        App?.WaitForExit()
        Directory.Delete(Dir, True)
    End Sub

    Private Shared Function Run(file As String, ParamArray args As String()) As String
        Dim p = Process.Start(New ProcessStartInfo(file, args) With {.RedirectStandardOutput = True})
        ' Output is read to the end before waiting, so a child that fills the pipe cannot stall
        ' the wait.
        Dim output = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return output
    End Function

    Private Sub Start(ParamArray args As String())
        ' Mono receives the program path first, then the test's switches, each as a separate
        ' argument.
        Dim info As New ProcessStartInfo("mono", {Exe}.Concat(args)) With {.WorkingDirectory = Dir, .RedirectStandardOutput = True}
        ' Mono then matches paths regardless of case and backslashes, and the next two variables
        ' send the program's Windows folder and registry into the test copy.
        info.Environment("MONO_IOMAP") = "all"
        info.Environment("windir") = Path.Combine(Dir, "windir")
        info.Environment("MONO_REGISTRY_PATH") = Path.Combine(Dir, "registry")
        App = Process.Start(info)
    End Sub

    Private Shared Function Find(name As String) As String
        ' The anchors require an exact title match; xdotool prints one window id per line, the
        ' last one is taken, and Nothing means no such window.
        Return Run("xdotool", "search", "--name", "^" & name & "$").Split(vbLf, StringSplitOptions.RemoveEmptyEntries).LastOrDefault()
    End Function

    Private Shared Function WaitFor(name As String) As String
        ' 150 tries at 200 ms each gives about 30 seconds before the timeout.
        For i = 1 To 150
            Dim id = Find(name)
            If id IsNot Nothing Then Return id
            Threading.Thread.Sleep(200)
        Next
        ' The message lists every window name found, to show what was on screen instead.
        Throw New TimeoutException("No window named " & name & ": " & Run("xdotool", "search", "--name", ".", "getwindowname", "%@"))
    End Function

    Private Shared Sub Click(name As String)
        Dim id = WaitFor(name)
        ' The pause gives the new window time to settle, then the click lands 5 pixels in from its
        ' top-left corner.
        Threading.Thread.Sleep(500)
        Run("xdotool", "mousemove", "--window", id, "5", "5", "click", "1")
    End Sub

    ' Reads the lock stand-in's output and the exit code once the program has ended by itself.
    Private Function Ended() As String
        Dim output = App.StandardOutput.ReadToEnd()
        ' The exit is awaited for at most 20000 ms.
        Assert.True(App.WaitForExit(20000))
        Assert.Equal(0, App.ExitCode)
        Return output
    End Function

    Private Function OEMBackground() As String
        Return XDocument.Load(Path.Combine(Dir, BackgroundKey, "values.xml")).Root.Element("value").Value
    End Function

    <Fact>
    Public Sub StartsInSpanishWithAPicturePathHoldingASpace()
        ' The renamed file holds a space, and the name is passed below as two separate arguments,
        ' "my" and "picture.jpg".
        File.Move(Path.Combine(Dir, "backgroundDefault.jpg"), Path.Combine(Dir, "my picture.jpg"))
        Start("/sp", "/f", "my", "picture.jpg")
        WaitFor("Logon a usar 1.0.0")
        For Each caption In {"Usar este Logon", "Acerca de", "Restaurar logon de Windows"}
            Assert.NotNull(Find(caption))
        Next
        Assert.Null(Find("Error"))
    End Sub

    <Fact>
    Public Sub MissingPictureShowsErrorAndEnds()
        Start("/en", "/f", "missing.jpg")
        WaitFor("Error")
        Click("OK")
        Ended()
    End Sub

    <Fact>
    Public Sub SwitchWithoutFileNameWarnsOnceThenFallsBackToTheDefaultPath()
        ' The /f switch is given with no file name after it.
        Start("/en", "/f")
        WaitFor("LogonApplicationSeven")
        Click("OK")
        WaitFor("Error")
        Click("OK")
        Ended()
    End Sub

    <Fact>
    Public Sub UseThisLogonInstallsThePictureAndLocks()
        Start("/en", "/f", "backgroundDefault.jpg")
        Click("Use this logon")
        WaitFor("Logon")
        ' The picture must be copied byte for byte into the backgrounds folder under the test's
        ' windir.
        Assert.Equal(File.ReadAllBytes(Path.Combine(Dir, "backgroundDefault.jpg")), File.ReadAllBytes(Path.Combine(Dir, "windir/System32/oobe/info/backgrounds/backgroundDefault.jpg")))
        Click("OK")
        Assert.Contains("user32.dll,LockWorkStation", Ended())
        Assert.Equal("1", OEMBackground())
    End Sub

    <Fact>
    Public Sub RestoreWindowsLogonSwitchesTheValueOffAndLocks()
        Dim values = Path.Combine(Dir, BackgroundKey, "values.xml")
        ' The stored value is set to 1 first, so the check at the end shows the button switched it
        ' back to 0.
        File.WriteAllText(values, File.ReadAllText(values).Replace(">0<", ">1<"))
        Start("/en", "/f", "backgroundDefault.jpg")
        Click("Restore Windows logon")
        WaitFor("Logon")
        Click("OK")
        Assert.Contains("user32.dll,LockWorkStation", Ended())
        Assert.Equal("0", OEMBackground())
    End Sub

    <Fact>
    Public Sub AboutShowsABoxAndKeepsTheWindowOpen()
        Start("/en", "/f", "backgroundDefault.jpg")
        Click("About")
        WaitFor("LogonApplicationSeven")
        Click("OK")
        Threading.Thread.Sleep(1000)
        Assert.NotNull(Find("Logon to use 1.0.0"))
        Assert.False(App.HasExited)
    End Sub

    <Fact>
    Public Sub UseThisLogonWithoutTheKeyShowsErrorAndKeepsTheWindowOpen()
        Directory.Delete(Path.Combine(Dir, BackgroundKey), True)
        Start("/en", "/f", "backgroundDefault.jpg")
        Click("Use this logon")
        WaitFor("Error")
        Click("OK")
        Threading.Thread.Sleep(1000)
        Assert.NotNull(Find("Logon to use 1.0.0"))
        ' Output is read only after the kill, so it holds everything the program printed; no lock
        ' call may appear, and the deleted key must not come back.
        App.Kill()
        Assert.DoesNotContain("LockWorkStation", App.StandardOutput.ReadToEnd())
        Assert.False(Directory.Exists(Path.Combine(Dir, BackgroundKey)))
    End Sub

    <Fact>
    Public Sub UseThisLogonWhenTheCopyFailsShowsErrorAndKeepsTheWindowOpen()
        ' A directory standing at the target file's path makes the copy fail.
        Directory.CreateDirectory(Path.Combine(Dir, "windir/System32/oobe/info/backgrounds/backgroundDefault.jpg"))
        Start("/en", "/f", "backgroundDefault.jpg")
        Click("Use this logon")
        WaitFor("Error")
        Click("OK")
        Threading.Thread.Sleep(1000)
        ' No "Logon" box may appear after the failed copy.
        Assert.Null(Find("Logon"))
        Assert.NotNull(Find("Logon to use 1.0.0"))
    End Sub
End Class
