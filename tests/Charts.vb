''' <summary>
''' Writes small BSB/KAP charts for the tests: the header text, its end mark, the bit depth,
''' each row (its number, the given run bytes, a closing zero), then the row offset table.
''' </summary>
Module Charts
    Public Const Palette As String = "RGB/1,255,0,0" & vbCrLf & "RGB/2,0,255,0" & vbCrLf & "RGB/3,0,0,255" & vbCrLf

    Public Sub WriteKap(path As String, header As String, depth As Byte, ParamArray rows As Byte()())
        Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        Dim s As New MemoryStream()
        Dim head = Text.Encoding.ASCII.GetBytes(header)
        s.Write(head, 0, head.Length)
        s.Write({26, 0, depth}, 0, 3)
        Dim offsets As New List(Of Long)
        For r = 0 To rows.Length - 1
            offsets.Add(s.Position)
            s.WriteByte(CByte(r + 1))
            s.Write(rows(r), 0, rows(r).Length)
            s.WriteByte(0)
        Next
        offsets.Add(s.Position)
        For Each o In offsets
            s.Write({CByte(o >> 24), CByte((o >> 16) And 255), CByte((o >> 8) And 255), CByte(o And 255)}, 0, 4)
        Next
        File.WriteAllBytes(path, s.ToArray())
    End Sub

    Public Function NewFolder() As String
        Dim d = IO.Path.Combine(IO.Path.GetTempPath(), "bsb" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function
End Module
