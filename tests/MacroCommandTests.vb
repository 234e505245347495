Imports System.IO
Imports System.Text
Imports RootPro.RootProCAD
Imports RootPro.RootProCAD.Geometry
Imports Xunit

''' <summary>
''' The add-in as the stand-in host starts it; dialogs and message boxes are answered by xdotool.
''' </summary>
Public Class MacroCommandTests
    Private Const LoadCommand As String = "座標をCSVファイルから読み込む"
    Private Const SaveCommand As String = "座標をCSVファイルに書き込む"
    Private Shared ReadOnly ShiftJis As Encoding = Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Each test gets its own file name in the temp folder, because xUnit builds a new instance of
    ''' this class for every test, so tests never share a CSV file or a host.
    ''' </summary>
    Private ReadOnly csvPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".csv")
    ''' <summary>
    ''' The host is started as a field initializer. Each test therefore begins with the add-in
    ''' already started and its two macro commands registered.
    ''' </summary>
    Private ReadOnly host As AddInHost = StartedHost()

    Private Shared Function StartedHost() As AddInHost
        Dim host As New AddInHost()
        host.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RCAddInPointCSVFileVB.dll"))
        Return host
    End Function

    ''' <summary>For each pair of a window name and xdotool arguments, waits for the window, then acts.</summary>
    Private Shared Sub Answer(ParamArray steps As String())
        Dim script As New StringBuilder()
        ' The steps are read as (window name, arguments) pairs, so the count must be even, or
        ' steps(i + 1) runs past the end of the array.
        For i As Integer = 0 To steps.Length - 1 Step 2
            ' The name is anchored with ^ and $, so only an exact title matches. --sync blocks
            ' until such a window is visible. The steps run in order, so a later window is
            ' answered only after the earlier one.
            script.Append("sleep 1; xdotool search --sync --onlyvisible --name '^" & steps(i) & "$' >/dev/null; xdotool " & steps(i + 1) & "; ")
        Next
        ' The process is not waited for. That is why Answer must be called before Run: the script
        ' is then already waiting when the command opens its dialog.
        Process.Start("sh", "-c """ & script.ToString() & """")
    End Sub

    ''' <summary>xdotool arguments that type the CSV's full path into a dialog, then press the key.</summary>
    Private Function TypedPath(key As String) As String
        ' The result is meant to follow "xdotool " in the script, and the embedded "; xdotool key"
        ' turns it into two commands: typing the path, then pressing the key.
        Return "type " & csvPath & "; xdotool key " & key
    End Function

    Private Sub RunLoad(target As AddInHost)
        ' The Open dialog gets the path followed by Return, and the message box titled OK is then
        ' closed with Return.
        Answer("Open", TypedPath("Return"), "OK", "key Return")
        Assert.True(target.Run(LoadCommand))
    End Sub

    Private Shared Function Points(host As AddInHost) As String
        Return String.Join(" ", host.PointMarkers())
    End Function

    Private Sub AddPoints(ParamArray xys As Double())
        For i As Integer = 0 To xys.Length - 1 Step 2
            host.Document.CurrentDrawing.Shapes.AddPointMarker(New Point2d With {.X = xys(i), .Y = xys(i + 1)})
        Next
    End Sub

    <Fact>
    Public Sub StartRegistersTheTwoCommandsAndShutdownRemovesThem()
        Assert.Equal({LoadCommand, SaveCommand}, host.CommandManager.MacroCommands.Select(Function(c) c.Key))
        host.Shutdown()
        Assert.Empty(host.CommandManager.MacroCommands)
    End Sub

    <Fact>
    Public Sub LoadAddsTwoFieldLinesAndStopsAtAnEmptyLine()
        ' Only two-field lines are kept. "5,6,7" and "8" are skipped, "9,10" is kept, and the
        ' empty line ends reading, so "11,12" is never added.
        File.WriteAllText(csvPath, "1,2" & vbCrLf & "3.5,-4" & vbCrLf & "5,6,7" & vbCrLf & "8" & vbCrLf & "9,10" & vbCrLf & vbCrLf & "11,12" & vbCrLf, ShiftJis)
        RunLoad(host)
        Assert.Equal("1,2 3.5,-4 9,10", Points(host))
    End Sub

    <Fact>
    Public Sub SaveOverwritesTheFileWithPointsThatLoadBack()
        AddPoints(1.5, -2, 3, 4)
        ' The old content is longer than the new output, so the exact-content check below fails if
        ' saving does not replace the whole file.
        File.WriteAllText(csvPath, "an older and longer content")
        ' ctrl+a selects whatever name the Save dialog offers, so typing replaces it. Two windows
        ' titled OK follow, and each is closed with Return.
        Answer("Save", "key ctrl+a; xdotool " & TypedPath("Return"), "OK", "key Return", "OK", "key Return")
        Assert.True(host.Run(SaveCommand))
        Assert.Equal("1.5,-2" & vbCrLf & "3,4" & vbCrLf, File.ReadAllText(csvPath, ShiftJis))
        ' A second, fresh host with an empty drawing loads the file back. Its markers must equal
        ' the ones that were saved.
        Dim loaded As AddInHost = StartedHost()
        RunLoad(loaded)
        Assert.Equal(Points(host), Points(loaded))
    End Sub

    <Fact>
    Public Sub CancelLeavesDrawingAndFileAsTheyWere()
        AddPoints(1, 2)
        File.WriteAllText(csvPath, "5,6" & vbCrLf)
        ' Escape cancels the dialog, yet Run still returns True because the command exists. The
        ' check is that nothing changed.
        Answer("Open", TypedPath("Escape"))
        Assert.True(host.Run(LoadCommand))
        Answer("Save", "key ctrl+a; xdotool " & TypedPath("Escape"))
        Assert.True(host.Run(SaveCommand))
        Assert.Equal("1,2", Points(host))
        Assert.Equal("5,6" & vbCrLf, File.ReadAllText(csvPath))
    End Sub

    <Fact>
    Public Sub SaveExaminesNoMoreThan10000Shapes()
        ' This adds 10001 markers, with X running from 1 to 10001, and the file must end up
        ' holding exactly 10000 lines.
        For i As Integer = 1 To 10001
            AddPoints(i, 0)
        Next
        Answer("Save", "key ctrl+a; xdotool " & TypedPath("Return"), "OK", "key Return")
        Assert.True(host.Run(SaveCommand))
        Assert.Equal(10000, File.ReadAllLines(csvPath).Length)
    End Sub
End Class
