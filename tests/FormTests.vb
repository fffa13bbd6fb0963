''' <summary>
''' The jobs of the window, run through its own controls. Needs a display (xvfb-run -a).
''' </summary>
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own empty source and
    ''' output folders and its own window, and Dispose removes them afterwards.
    ''' </summary>
    Private ReadOnly srcDir As String = NewFolder()
    Private ReadOnly outDir As String = NewFolder()
    Private ReadOnly form As New frmMain()

    ''' <summary>
    ''' Shows the window before any test presses a button, then points both folder boxes at this
    ''' instance's folders; controls are found by name among the form's direct children.
    ''' </summary>
    Public Sub New()
        form.Show()
        form.Controls("txInputFolder").Text = srcDir
        form.Controls("txOutputFolder").Text = outDir
    End Sub

    ''' <summary>
    ''' Closes the window first, then deletes both folders with everything the run wrote into them,
    ''' subfolders included.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Directory.Delete(srcDir, True)
        Directory.Delete(outDir, True)
    End Sub

    ''' <summary>
    ''' Assertions only check that a message appears somewhere in this box, so they do not depend on
    ''' the order of messages.
    ''' </summary>
    Private Function Log() As String
        Return form.Controls("rText1").Text
    End Function

    Private Sub Tick(name As String, value As Boolean)
        CType(form.Controls(name), CheckBox).Checked = value
    End Sub

    <Fact>
    Public Sub GoConvertsEveryChartAndReportsTheUnreadable()
        ' Row 1 red, green, blue; row 2 three blue: at depth 4 a run byte is color << 3 Or (length - 1).
        WriteKap(Path.Combine(srcDir, "harbour.kap"), "BSB/NA=Harbour; North,NU=1" & vbCrLf & "    RA=3,2,DU=254" & vbCrLf & Palette, 4, {&H8, &H10, &H18}, {&H1A})
        ' &H9 is color 1 with length 2, filling the 2x1 chart; it sits in a subfolder, and the
        ' assertions below expect it converted with the form's default settings.
        WriteKap(Path.Combine(srcDir, "sub", "coast_1.kap"), "BSB/NA=Coast" & vbCrLf & "    RA=2,1" & vbCrLf & Palette, 4, {&H9})
        ' Has no RA= entry, so the run is expected to report the missing size and skip the file.
        WriteKap(Path.Combine(srcDir, "nosize.kap"), "BSB/NA=No size" & vbCrLf & Palette, 4, {&H8})
        ' Depth 8 is expected to be rejected as unsupported, though its header is otherwise valid.
        WriteKap(Path.Combine(srcDir, "deep.kap"), "BSB/NA=Deep,RA=1,1" & vbCrLf & "IFM/8" & vbCrLf & Palette, 8, {&H8})

        CType(form.Controls("cmdGo"), Button).PerformClick()

        ' The output name is the file name, a space, then the NA= name with ';' turned into ',';
        ' each pixel is checked against its palette entry.
        Using bm As New Bitmap(Path.Combine(outDir, "harbour Harbour, North.png"))
            Assert.Equal(New Size(3, 2), bm.Size)
            Assert.Equal(Color.Red.ToArgb(), bm.GetPixel(0, 0).ToArgb())
            Assert.Equal(Color.Lime.ToArgb(), bm.GetPixel(1, 0).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), bm.GetPixel(2, 0).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), bm.GetPixel(0, 1).ToArgb())
        End Using
        ' The _1 suffix of coast_1 is dropped and its image lands directly in the output folder;
        ' only two images are written, yet all four sources count as processed.
        Assert.True(File.Exists(Path.Combine(outDir, "coast Coast.png")))
        Assert.Equal(2, Directory.GetFiles(outDir).Length)
        Assert.Contains("ok: " & Path.Combine(srcDir, "harbour.kap"), Log())
        Assert.Contains("nosize.kap: Could not read width or height (RA=).", Log())
        Assert.Contains("nosize.kap was ignored.", Log())
        Assert.Contains("deep.kap: Unsupported bit depth (IFM=).", Log())
        Assert.Contains("Done. 4 files processed.", Log())

        ' A source folder that does not exist is reported, not thrown.
        form.Controls("txInputFolder").Text = Path.Combine(srcDir, "missing")
        CType(form.Controls("cmdGo"), Button).PerformClick()
        Assert.Contains("missing", Log())
    End Sub

    <Fact>
    Public Sub GoHonoursFormatSubfoldersNamesAndOverwrite()
        ' With the chart name not appended, harbour_1.kap is expected to come out as plain
        ' harbour.tif, the _1 suffix still removed.
        WriteKap(Path.Combine(srcDir, "harbour_1.kap"), "BSB/NA=Harbour,RA=1,1" & vbCrLf & Palette, 4, {&H8})
        WriteKap(Path.Combine(srcDir, "lake.kap"), "BSB/NA=Lake,RA=1,1" & vbCrLf & Palette, 4, {&H8})
        WriteKap(Path.Combine(srcDir, "sub", "coast.kap"), "BSB/NA=Coast,RA=1,1" & vbCrLf & Palette, 4, {&H8})
        ' A file already at lake's target name must survive, since overwriting is switched off.
        File.WriteAllText(Path.Combine(outDir, "lake.tif"), "kept")
        form.Controls("cmbFormat").Text = ".tif"
        ' Without recursion sub/coast.kap is left out, so only the two top-level charts count as
        ' processed.
        Tick("chkRecurse", False)
        Tick("chkAppend", False)
        Tick("chkOverwrite", False)

        CType(form.Controls("cmdGo"), Button).PerformClick()

        Using bm As New Bitmap(Path.Combine(outDir, "harbour.tif"))
            ' Checks that the image really is TIFF by its format Guid, not only by its extension.
            Assert.Equal(Imaging.ImageFormat.Tiff.Guid, bm.RawFormat.Guid)
        End Using
        Assert.Equal("kept", File.ReadAllText(Path.Combine(outDir, "lake.tif")))
        Assert.Contains("Existing file was not overwritten: " & Path.Combine(outDir, "lake.tif"), Log())
        ' The output holds harbour.tif and the untouched lake.tif, and nothing for coast.
        Assert.Equal(2, Directory.GetFiles(outDir).Length)
        Assert.Contains("Done. 2 files processed.", Log())
    End Sub

    <Fact>
    Public Sub EscapeAbortsTheRunAfterTheCurrentChart()
        For Each name In {"a", "b", "c"}
            WriteKap(Path.Combine(srcDir, name & ".kap"), "BSB/NA=" & name & ",RA=1,1" & vbCrLf & Palette, 4, {&H8})
        Next
        Dim go = CType(form.Controls("cmdGo"), Button)
        ' OnKeyDown is protected, so reflection raises the Escape key event on the Go button as a
        ' key press would.
        Dim escape As Action = Sub() GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(go, {New KeyEventArgs(Keys.Escape)})
        ' Handled at the run's first message pump, as a key press on the focused Go button would be.
        form.BeginInvoke(escape)

        go.PerformClick()

        ' Escape takes effect once the first chart is written, so exactly one image exists and two
        ' charts remain unconverted.
        Assert.Contains("Process aborted after 1 of 3 files.", Log())
        Assert.Single(Directory.GetFiles(outDir))

        ' Escape while no run is going leaves the next run whole.
        escape()
        go.PerformClick()
        Assert.Contains("Done. 3 files processed.", Log())
    End Sub

    <Fact>
    Public Sub BrowsePutsTheChosenFolderInItsBox()
        Dim chosen = Directory.CreateDirectory(Path.Combine(srcDir, "charts")).FullName
        form.Controls("txOutputFolder").Text = chosen
        ' This Windows Forms timer ticks on the UI thread while the modal folder dialog pumps
        ' messages, polling until a second form is open.
        Dim pick As New Timer With {.Interval = 500}
        ' Once the folder dialog is open on the box's folder, clear the box and press OK.
        AddHandler pick.Tick, Sub()
                                  ' Any open form other than the main window is taken to be the
                                  ' folder dialog.
                                  Dim dialog = Application.OpenForms.OfType(Of Form).FirstOrDefault(Function(d) d IsNot form)
                                  If dialog IsNot Nothing Then
                                      pick.Stop()
                                      ' With the box cleared, the final assertion can only pass if
                                      ' the text comes from the dialog's selection.
                                      form.Controls("txOutputFolder").Text = ""
                                      dialog.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                  End If
                              End Sub
        pick.Start()

        CType(form.Controls("cmdBrowseOutput"), Button).PerformClick()

        ' The output box holds the chosen folder, and the input box is left as the constructor set
        ' it.
        Assert.Equal(chosen, form.Controls("txOutputFolder").Text)
        Assert.Equal(srcDir, form.Controls("txInputFolder").Text)
    End Sub
End Class
