''' <summary>
''' The header and row rules of bsbReaderClass that the Go job rests on.
''' </summary>
Public Class ReaderTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh folder and reader for each test, so messages from one test do not carry into
    ''' another.
    ''' </summary>
    Private ReadOnly dir As String = NewFolder()
    Private ReadOnly reader As New bsbReaderClass()

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub HeaderGivesSizeNameUnitsResolutionDepthAndVersion()
        Dim f = Path.Combine(dir, "bay.kap")
        ' RA=9,9,5,4 is expected to give width 5 and height 4 from its third and fourth values;
        ' the name is trimmed with ':', '\' and '/' each becoming '-', and UN= is trimmed.
        WriteKap(f, "VER/3" & vbCrLf & "BSB/NA= Bay: A\B/C ,NU=1,RA=9,9,5,4,DU=254" & vbCrLf &
                 "KNP/SC=1,UN=METERS ,DX=2.5,DY=4" & vbCrLf & "IFM/7" & vbCrLf & Palette, 7, {&H81, &H04})

        reader.readHeader(f)

        Assert.Equal(New Size(5, 4), New Size(reader.bsbWidth, reader.bsbHeight))
        Assert.Equal("Bay- A-B-C", reader.bsbName)
        Assert.Equal("METERS", reader.bsbUnits)
        Assert.Equal(2.5, reader.bsbXres)
        Assert.Equal(4.0, reader.bsbYres)
        Assert.Equal(7, reader.bsbBPP)
        Assert.Equal(3.0, reader.bsbVersion)
    End Sub

    <Fact>
    Public Sub RowsDecodeLongRunsAndAreCutOrPaddedToTheWidth()
        Dim f = Path.Combine(dir, "runs.kap")
        ' At depth 7 a run is &H80 Or color, then bytes of length - 1, seven bits each, the high bit marking more.
        WriteKap(f, "BSB/RA=130,3" & vbCrLf & "IFM/7" & vbCrLf & Palette, 7,
                 {&H81, &H81, &H1}, {&H82, &H0, &H83, &H0}, {&H83, &H82, &H0})

        ' Row 1: &H81, then &H81 and &H1 give length - 1 = 1 << 7 Or 1 = 129, so red covers all
        ' 130 pixels. Row 2 is green and blue of length 1 each, and its padding is expected to be
        ' blue. Row 3 asks for 257 blue pixels and is cut at 130.
        Using bm = reader.readBSB(f)
            Assert.Equal(Color.Red.ToArgb(), bm.GetPixel(129, 0).ToArgb())
            Assert.Equal(Color.Lime.ToArgb(), bm.GetPixel(0, 1).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), bm.GetPixel(1, 1).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), bm.GetPixel(129, 1).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), bm.GetPixel(129, 2).ToArgb())
        End Using
        ' readMsg holds one line per faulty row, each prefixed with the file path, in row order.
        Assert.Equal(f & ": Row too short." & vbCrLf & f & ": Row too large." & vbCrLf, reader.readMsg)
    End Sub
End Class
