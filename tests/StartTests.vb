<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the built program as a user does, with no other window of it open.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartShowsTheWindowAndExitEndsIt()
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "bsbReader.exe")
        Dim p = Diagnostics.Process.Start("mono", """" & exe & """")
        Dim search = Diagnostics.Process.Start("xdotool", "search --sync --name ""^BSB Converter$""")
        Assert.True(search.WaitForExit(60000), "no window named BSB Converter")
        For i = 1 To 30
            Diagnostics.Process.Start("xdotool", "search --name ""^BSB Converter$"" key --window %1 alt+x").WaitForExit()
            If p.WaitForExit(1000) Then Exit For
        Next
        Assert.True(p.HasExited, "Exit did not end the program")
        Assert.Equal(0, p.ExitCode)
    End Sub
End Class
