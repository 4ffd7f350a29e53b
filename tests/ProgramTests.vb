Imports System.Diagnostics
Imports System.IO
Imports System.Text
Imports Xunit

Public Class ProgramTests

    ' Starts the built program in a terminal in the given folder, with stubs/ first on PATH,
    ' types the answer at the prompt and a key once the end and all that is awaited are shown, and
    ' returns what the terminal shows.
    Private Shared Function RunProgram(folder As String, answer As String, ParamArray awaited As String()) As String
        Dim program As String = GetType(MyData).Assembly.Location
        ' The stubs folder is located four directories above the test output directory.
        Dim stubs As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../stubs"))
        ' The script utility runs the program inside a pseudo-terminal, so its key reads get a
        ' terminal instead of a redirected stream. Its own recording goes to /dev/null.
        Dim info As New ProcessStartInfo("script", {"-qec", "dotnet '" & program & "'", "/dev/null"})
        info.WorkingDirectory = folder
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        ' Putting stubs first makes any command the program launches resolve to the stub copies.
        info.Environment("PATH") = stubs & ":" & info.Environment("PATH")
        Dim shown As New StringBuilder()
        ' Output arrives on a separate event thread, so both reading and appending lock the same
        ' builder.
        Dim snapshot As Func(Of String) = Function()
                                              SyncLock shown
                                                  Return shown.ToString()
                                              End SyncLock
                                          End Function
        Using p As Process = Process.Start(info)
            AddHandler p.OutputDataReceived, Sub(sender, e)
                                                 SyncLock shown
                                                     shown.AppendLine(e.Data)
                                                 End SyncLock
                                             End Sub
            p.BeginOutputReadLine()
            Dim typeAt As Action(Of String, String()) =
                Sub(key, prompts)
                    Dim waited As Stopwatch = Stopwatch.StartNew()
                    ' The loop polls every 50 ms until every expected text is shown. After 30
                    ' seconds it types anyway, so a hang shows up later in the exit assertion
                    ' together with the terminal text.
                    Do Until prompts.All(Function(prompt) snapshot().Contains(prompt)) OrElse waited.Elapsed.TotalSeconds > 30
                        Threading.Thread.Sleep(50)
                    Loop
                    p.StandardInput.Write(key)
                    p.StandardInput.Flush()
                End Sub
            typeAt(answer, {"(y|n)?"})
            ' "x" serves as the any-key press. It is sent only after the final prompt and any
            ' extra awaited text have appeared.
            typeAt("x", awaited.Append("Press any key").ToArray())
            ' Passing the snapshot as the message makes a timeout report what the terminal showed.
            Assert.True(p.WaitForExit(30000), snapshot())
            ' The untimed WaitForExit also waits for the redirected output to be fully read, so
            ' the final snapshot is complete.
            p.WaitForExit()
        End Using
        Return snapshot()
    End Function

    Private Shared Function NewFolder() As String
        ' Each test gets its own fresh temporary folder, so saved files never carry over between
        ' runs.
        Return Directory.CreateTempSubdirectory("notes").FullName
    End Function

    Private Shared Sub AssertAllNotesListed(shown As String)
        Assert.Contains("Version: 1.0", shown)
        ' Chr(64 + i) maps 1 through 26 to "A" through "Z"; for example, i = 13 gives "M".
        For i As Integer = 1 To 26
            Assert.Contains("ID: " & i & "; Text: " & Chr(64 + i), shown)
        Next
    End Sub

    <Fact>
    Public Sub SavesAndReloadsTheNotes()
        Dim folder As String = NewFolder()
        Dim shown As String = RunProgram(folder, "n")
        AssertAllNotesListed(shown)
        ' After answering "n", no XML should appear on screen.
        Assert.DoesNotContain("<Note", shown)
        ' On Unix, "D:\Notes.xml" is an ordinary file name, so Path.Combine places it inside the
        ' temporary folder.
        Dim xml As String = File.ReadAllText(Path.Combine(folder, "D:\Notes.xml"))
        For i As Integer = 1 To 26
            Assert.Contains("<Note ID=""" & i & """>" & Chr(64 + i) & "</Note>", xml)
        Next
    End Sub

    <Fact>
    Public Sub PrintsBothErrorsAndGoesOnWhenTheFileCannotBeUsed()
        Dim folder As String = NewFolder()
        ' A directory with the data file's name makes that path unusable as a file for the
        ' program.
        Directory.CreateDirectory(Path.Combine(folder, "D:\Notes.xml"))
        Dim shown As String = RunProgram(folder, "n")
        Dim asked As Integer = shown.IndexOf("Do you want")
        Dim ready As Integer = shown.IndexOf("Ready!")
        ' The first error must appear before the question, and the second between the question and
        ' "Ready!".
        Assert.Contains("Notes.xml", shown.Substring(0, asked))
        Assert.Contains("Notes.xml", shown.Substring(asked, ready - asked))
        Assert.Contains("Version: 1.0", shown)
        ' No notes are listed because none could be loaded.
        Assert.DoesNotContain("ID: ", shown)
    End Sub

    <Fact>
    Public Sub AnsweringYShowsTheXmlFileAndGoesOn()
        Dim shown As String = RunProgram(NewFolder(), "y", "</MyData>")
        Assert.Contains("<Note ID=""13"">M</Note>", shown)
        AssertAllNotesListed(shown)
    End Sub

End Class
