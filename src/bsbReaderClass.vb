''' <summary>
''' Decodes a raster chart file into a System.Drawing.Bitmap. readBSB drives the work: readHeader
''' parses the text header into the public fields and the palette arrays, and then the whole file is
''' loaded into fBytes. For each image row, getRow uses the row-offset table to find the run-length
''' data and expand it into palette indices, which readBSB maps to pixel bytes. getRow depends on
''' fBytes and the palette that readBSB has already filled, and every step adds its problems to
''' readMsg instead of throwing.
''' </summary>
Public Class bsbReaderClass
    Public bsbBPP As Byte
    Public bsbVersion As Double
    Public bsbWidth As Integer
    Public bsbHeight As Integer
    Public bsbXres As Double
    Public bsbYres As Double
    Public bsbUnits As String
    Public bsbName As String
    Public readMsg As String
    Private Const crlf = vbCrLf

    ''' <summary>
    ''' Palette lookup indexed by the colour number from an RGB/ header entry; getRow's indices
    ''' select an entry from all three arrays.
    ''' </summary>
    Private pRed(256) As Byte
    Private pGreen(256) As Byte
    Private pBlue(256) As Byte
    Private nColors As Integer

    ''' <summary>
    ''' Whole file contents, held only while readBSB decodes rows and emptied afterwards.
    ''' </summary>
    Private fBytes As Byte()

    ''' <summary>
    ''' Resets the metadata fields, then fills them by regex from the text header; tags that are not
    ''' found keep their reset values, and bsbBPP defaults to 4.
    ''' </summary>
    Public Sub readHeader(ByRef fName As String)
        bsbBPP = 4
        bsbVersion = 0
        bsbWidth = 0
        bsbHeight = 0
        bsbXres = 0
        bsbYres = 0
        bsbName = ""
        Dim fullHeader = System.IO.File.ReadAllText(fName)
        ' The text header stops at the first Chr(26) character, so matches are only searched
        ' before the binary data.
        Dim hEnd = InStr(fullHeader, Chr(26))
        If (hEnd > 0) Then
            fullHeader = Mid(fullHeader, 1, hEnd - 1)
        End If
        Dim i As Integer
        nColors = 0
        Dim m As System.Text.RegularExpressions.Match
        Dim mc As System.Text.RegularExpressions.MatchCollection
        mc = System.Text.RegularExpressions.Regex.Matches(fullHeader, "rgb\/ *(\d+), *(\d+), *(\d+), *(\d+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
        For Each m In mc
            i = CInt(m.Groups(1).Value)
            ' Only indices 1 to 256 are stored; other entries are skipped and are not counted in
            ' nColors.
            If ((i > 0) And (i <= UBound(pRed))) Then
                pRed(i) = CByte(m.Groups(2).Value)
                pGreen(i) = CByte(m.Groups(3).Value)
                pBlue(i) = CByte(m.Groups(4).Value)
                nColors = nColors + 1
            End If
        Next
        ' The four-number form takes width and height from the last two values, so
        ' "RA=0,0,1000,800" gives 1000 by 800. If that form fails, the two-number form uses its
        ' first two values.
        m = System.Text.RegularExpressions.Regex.Match(fullHeader, "ra=(\d+),(\d+),(\d+),(\d+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If (m.Success) Then
            bsbWidth = CInt(m.Groups(3).Value)
            bsbHeight = CInt(m.Groups(4).Value)
        Else
            m = System.Text.RegularExpressions.Regex.Match(fullHeader, "ra=(\d+),(\d+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If (m.Success) Then
                bsbWidth = CInt(m.Groups(1).Value)
                bsbHeight = CInt(m.Groups(2).Value)
            End If
        End If
        ' The name ends at the first comma or newline. Separators and path characters are then
        ' replaced, for example "A/B:C" becomes "A-B-C".
        m = System.Text.RegularExpressions.Regex.Match(fullHeader, "na=(.+?)[,\n]", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If (m.Success) Then
            bsbName = m.Groups(1).Value
            If (Not IsNothing(bsbName)) Then
                bsbName = bsbName.Trim
            Else
                bsbName = ""
            End If
            bsbName = bsbName.Replace(";", ",")
            bsbName = bsbName.Replace(":", "-")
            bsbName = bsbName.Replace("\", "-")
            bsbName = bsbName.Replace("/", "-")
        End If
        m = System.Text.RegularExpressions.Regex.Match(fullHeader, "un=(.+?)[,\n]", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If (m.Success) Then
            bsbUnits = m.Groups(1).Value
            If (Not IsNothing(bsbUnits)) Then
                bsbUnits = bsbUnits.Trim
            Else
                bsbUnits = ""
            End If
        End If
        ' Accepts whole or decimal numbers such as "dx=12" or "dx=3.5".
        m = System.Text.RegularExpressions.Regex.Match(fullHeader, "dx=(\d+\.?\d*)", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If (m.Success) Then
            bsbXres = CDbl(m.Groups(1).Value)
        End If
        m = System.Text.RegularExpressions.Regex.Match(fullHeader, "dy=(\d+\.?\d*)", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If (m.Success) Then
            bsbYres = CDbl(m.Groups(1).Value)
        End If
        m = System.Text.RegularExpressions.Regex.Match(fullHeader, "ifm\/(\d+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If (m.Success) Then
            bsbBPP = CByte(m.Groups(1).Value)
        End If
        m = System.Text.RegularExpressions.Regex.Match(fullHeader, "ver\/(\d+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If (m.Success) Then
            bsbVersion = CDbl(m.Groups(1).Value)
        End If
        ' The header is still read in full, so the caller only learns of the missing size through
        ' readMsg.
        If ((bsbWidth <= 0) Or (bsbHeight <= 0)) Then
            readMsg = readMsg & fName & ": Could not read width or height (RA=)." & crlf
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing if the bit depth is above 7 or no bitmap can be created; row decode problems
    ''' are only reported in readMsg.
    ''' </summary>
    Public Function readBSB(ByVal fName As String) As System.Drawing.Bitmap
        Dim i, j As Integer
        Dim dd As Integer
        Dim b As System.Drawing.Bitmap
        readMsg = ""


        readHeader(fName)

        If (bsbBPP > 7) Then
            readMsg = readMsg & fName & ": Unsupported bit depth (IFM=)." & crlf
            Return Nothing
        End If

        ' A 24-bit bitmap is tried first, and if that throws, a 16-bit 565 bitmap half its size is
        ' used instead.
        Try
            b = New System.Drawing.Bitmap(bsbWidth, bsbHeight, Imaging.PixelFormat.Format24bppRgb)
        Catch ex As Exception
            Try
                b = New System.Drawing.Bitmap(bsbWidth, bsbHeight, Imaging.PixelFormat.Format16bppRgb565)
                readMsg = readMsg & fName & ": 16-bit color was used because of memory limits." & crlf
            Catch exx As Exception
                readMsg = readMsg & fName & ": Couldn't create bitmap." & crlf
                Return Nothing
            End Try
        End Try
        Dim r As New System.Drawing.Rectangle(0, 0, bsbWidth, bsbHeight)
        Dim bd As System.Drawing.Imaging.BitmapData = b.LockBits(r, Imaging.ImageLockMode.ReadWrite, b.PixelFormat)
        ' Has one more slot than the width because getRow can write index bsbWidth.
        Dim row(bsbWidth) As Byte
        Dim bmpRow(bsbWidth * 3 + 4) As Byte
        fBytes = System.IO.File.ReadAllBytes(fName)
        Dim ptr As IntPtr = bd.Scan0
        ' Chooses the packing loop by the pixel format that was actually created.
        If (System.Drawing.Image.GetPixelFormatSize(b.PixelFormat) = 24) Then
            For j = 0 To (bsbHeight - 1)
                getRow(j, bsbWidth, bsbBPP, row, fName)
                For i = 0 To (bsbWidth - 1)
                    dd = i * 3
                    ' 24bpp rows store each pixel as blue, green, red in memory.
                    bmpRow(dd + 2) = pRed(row(i))
                    bmpRow(dd + 1) = pGreen(row(i))
                    bmpRow(dd + 0) = pBlue(row(i))
                Next
                System.Runtime.InteropServices.Marshal.Copy(bmpRow, 0, ptr, bsbWidth * 3)
                ' Stride can be negative, so its absolute value is used to step down one row;
                ' padding bytes at the end of a row are never written.
                ptr = ptr.ToInt64 + Math.Abs(bd.Stride)
            Next
        Else
            For j = 0 To (bsbHeight - 1)
                getRow(j, bsbWidth, bsbBPP, row, fName)
                For i = 0 To (bsbWidth - 1)
                    dd = i * 2
                    ' The high byte holds the top five red bits and the top three green bits. The
                    ' low byte, stored first, holds the next three green bits and the top five
                    ' blue bits.
                    bmpRow(dd + 1) = ((pRed(row(i)) And &HF8) Or (pGreen(row(i)) >> 5))
                    bmpRow(dd + 0) = (((pGreen(row(i)) << 3) And &HE0) Or (pBlue(row(i)) >> 3))
                Next
                System.Runtime.InteropServices.Marshal.Copy(bmpRow, 0, ptr, bsbWidth * 2)
                ptr = ptr.ToInt64 + Math.Abs(bd.Stride)
            Next
        End If

        ' Frees the file and row buffers before the bitmap is returned.
        ReDim fBytes(-1)
        ReDim bmpRow(-1)
        b.UnlockBits(bd)


        Return b
    End Function

    ''' <summary>
    ''' Expands row iRow into rowData(0..bsbWidth) as palette indices. On any read error it returns
    ''' early and leaves the rest of rowData with values from the previous row.
    ''' </summary>
    Public Sub getRow(ByVal iRow As Integer, ByVal bsbWidth As Integer, ByVal bsbDepth As Integer, ByRef rowData() As Byte, ByVal fName As String)
        ' Static, so it is built once. mask(depth) keeps the low 7 - depth bits of a run byte,
        ' which hold the run count.
        Static mask() As Byte = {&H0, &H3F, &H1F, &HF, &H7, &H3, &H1, &H0}
        Dim bv As Byte
        Dim a As Integer
        Dim l As Integer
        Dim rl, rle, rlv As Integer
        Dim xi As Integer = -1
        Dim dwOffset As UInteger
        Dim lastByte As Long = UBound(fBytes)
        If (lastByte < 3) Then
            readMsg = readMsg & fName & ": EOF error in row " & iRow & crlf
            Return
        End If
        ' The last four bytes of the file give, big-endian, the position of a table of 4-byte row
        ' offsets.
        dwOffset = getDWord(fBytes, UBound(fBytes) - 3, False)
        ' CLng stops large offsets from overflowing. For row 5, the entry read starts at table +
        ' 20.
        If ((CLng(dwOffset) + CLng(iRow) * 4 + 3) > lastByte) Then
            readMsg = readMsg & fName & ": Bad row offset in row " & iRow & crlf
            Return
        End If
        dwOffset = getDWord(fBytes, dwOffset + iRow * 4, False)
        If (dwOffset > lastByte) Then
            readMsg = readMsg & fName & ": Bad row offset in row " & iRow & crlf
            Return
        End If

        ' Each row begins with a number spread over bytes; bytes with the high bit set continue
        ' it. It is used only in error messages.
        a = fBytes(dwOffset)
        l = a
        While (a >= &H80)
            If (dwOffset >= lastByte) Then
                readMsg = readMsg & fName & ": EOF error in row " & iRow & crlf
                Return
            End If
            dwOffset = dwOffset + 1
            a = fBytes(dwOffset)
            l = (l << 7) + a
        End While

        If (dwOffset >= lastByte) Then
            readMsg = readMsg & fName & ": EOF error in row " & l & crlf
            Return
        End If
        dwOffset = dwOffset + 1
        bv = fBytes(dwOffset)
        ' Runs continue until a zero byte ends the row.
        While (bv <> 0)
            If (dwOffset >= UBound(fBytes)) Then
                readMsg = readMsg & fName & ": EOF error in row " & l & crlf
                Return
            End If

            ' Example at depth 4: byte &H35 gives colour (&H35 And &H7F) >> 3 = 6 and count bits
            ' 5. The count is stored minus one, so this run is 6 pixels.
            rlv = bv And &H7F
            rlv = rlv >> (7 - bsbDepth)
            rle = bv And mask(bsbDepth)
            ' Continuation bytes add 7 more count bits each, for runs longer than one byte can
            ' hold.
            While (bv >= &H80)
                If (dwOffset >= lastByte) Then
                    readMsg = readMsg & fName & ": EOF error in row " & l & crlf
                    Return
                End If
                dwOffset = dwOffset + 1
                bv = fBytes(dwOffset)
                rle = (rle << 7) + (bv And &H7F)
            End While
            rle = rle + 1

            ' Pixels beyond rowData's last slot are dropped with a message, and decoding moves on
            ' to the next run.
            For rl = 1 To rle
                If (xi < bsbWidth) Then
                    xi = xi + 1
                    rowData(xi) = CByte(rlv)
                Else
                    readMsg = readMsg & fName & ": Row too large." & crlf
                    Exit For
                End If
            Next
            If (dwOffset >= lastByte) Then
                readMsg = readMsg & fName & ": EOF error in row " & l & crlf
                Return
            End If
            dwOffset = dwOffset + 1
            bv = fBytes(dwOffset)
        End While

        ' A short row is filled to the end with the colour of the last run.
        If (xi < (bsbWidth - 1)) Then
            readMsg = readMsg & fName & ": Row too short." & crlf
            While (xi < bsbWidth)
                xi = xi + 1
                rowData(xi) = CByte(rlv)
            End While
        End If

    End Sub

    ''' <summary>
    ''' With intel set, the four bytes are read with BitConverter; otherwise they are read
    ''' big-endian, so 00 00 01 2C gives 300.
    ''' </summary>
    Private Function getDWord(ByRef b As Byte(), ByRef i As Integer, ByRef intel As Boolean) As UInteger
        Dim dwOffset As UInteger
        If (intel) Then
            dwOffset = BitConverter.ToUInt32(b, i)
        Else
            dwOffset = b(i + 0)
            dwOffset = dwOffset << 8
            dwOffset = dwOffset + b(i + 1)
            dwOffset = dwOffset << 8
            dwOffset = dwOffset + b(i + 2)
            dwOffset = dwOffset << 8
            dwOffset = dwOffset + b(i + 3)
        End If
        Return dwOffset
    End Function


End Class
