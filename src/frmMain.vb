' Converts .kap chart files found in an input folder, and optionally its subfolders, into image
' files in an output folder. The Go handler runs the whole batch. It asks the shared
' bsbReaderClass instance, created on form load, to read each file, builds the output name, saves
' the bitmap and logs results through addMsg. The running and abort flags link that loop to the
' Escape key handler, which can only run while Application.DoEvents pumps messages between files.
Option Strict On

Imports System.Text

Public Class frmMain

    ''' <summary>
    ''' Set by Escape, checked after each file, and cleared both when a run starts and after an
    ''' abort.
    ''' </summary>
    Private abort As Boolean = False
    Private running As Boolean = False
    ''' <summary>
    ''' Holds the whole log, and addMsg rewrites the text box from it on every call.
    ''' </summary>
    Private msgText As StringBuilder = New StringBuilder()
    Private bsb As bsbReaderClass
    Private Const crlf As String = vbCrLf
 
    Private Sub cmdGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGo.Click

        ' A Go click that DoEvents pumps while a run is going is ignored.
        If running Then Exit Sub
        running = True
        ' An Escape pressed while no run was going does not abort this one.
        abort = False

        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = 100
        ProgressBar1.Visible = True

        Dim bm As Bitmap
        Dim fLst() As String
        Dim f As String
        Dim k As Integer
        Dim d As String, b As String
        Dim ignore As Boolean
        Dim s As System.IO.SearchOption

        If Me.chkRecurse.Checked Then
            s = IO.SearchOption.AllDirectories
        Else
            s = IO.SearchOption.TopDirectoryOnly
        End If

        Try
            fLst = System.IO.Directory.GetFiles(txInputFolder.Text, "*.kap", s)
        Catch ex As Exception
            addMsg(ex.Message)
            ProgressBar1.Visible = False
            running = False
            Exit Sub
        End Try

        For k = 0 To UBound(fLst)
            ' Shows the share of files started, so with 4 files k = 0..3 gives 0, 25, 50 and 75,
            ' and the bar is hidden before it reaches 100.
            ProgressBar1.Value = CInt(k / (UBound(fLst) + 1) * 100)

            f = fLst(k)
            Cursor = Cursors.WaitCursor
            bm = bsb.readBSB(f)
            ' The reader's message is logged even when it also returned a bitmap.
            If bsb.readMsg <> "" Then addMsg(bsb.readMsg)
            If bm IsNot Nothing Then

                d = txOutputFolder.Text
                If Not d.EndsWith(IO.Path.DirectorySeparatorChar) Then d = d & IO.Path.DirectorySeparatorChar
                b = IO.Path.GetFileNameWithoutExtension(f)
                ' A name like "chart_1" becomes "chart", and with chkAppend and a bsbName of
                ' "Harbor" the result is "chart Harbor" plus the chosen extension.
                If b.EndsWith("_1") Then b = b.Substring(0, Len(b) - 2)
                If chkAppend.Checked And Len(bsb.bsbName) > 0 Then b = b & " " & bsb.bsbName
                ' cmbFormat.Text is both the extension, dot included, and the key for picking the
                ' encoder below. Any other text throws, and that error is caught and logged.
                d = d & b & cmbFormat.Text

                ignore = False
                If Not chkOverwrite.Checked Then
                    If IO.File.Exists(d) Then
                        ignore = True
                        addMsg("Existing file was not overwritten: " & d)
                        addMsg(f & " was ignored.")
                    End If
                Else
                    ignore = False
                End If
                If Not ignore Then
                    Try
                        Select Case LCase(cmbFormat.Text)
                            Case ".png"
                                bm.Save(d, System.Drawing.Imaging.ImageFormat.Png)
                            Case ".jpg", ".jpeg"
                                bm.Save(d, System.Drawing.Imaging.ImageFormat.Jpeg)
                            Case ".tif", ".tiff"
                                bm.Save(d, System.Drawing.Imaging.ImageFormat.Tiff)
                            Case Else
                                Throw New NotSupportedException("Unsupported file format.")
                        End Select
                        addMsg("ok: " & f)
                    Catch ex As Exception
                        addMsg(d & ": " & ex.Message)
                    End Try
                End If
                ' The bitmap is disposed whether it was saved, skipped or failed to save.
                bm.Dispose()
            Else
                addMsg(f & " was ignored.")
            End If
            Application.DoEvents()
            ' Abort is checked only between files, so the current file always finishes.
            If abort Then GoTo exitLoop
        Next k

exitLoop:
        If abort Then
            abort = False
            ' GoTo leaves k at the file just finished, so k + 1 counts it; aborting after the
            ' first file reports "1 of N".
            addMsg("Process aborted after " & Format(k + 1, "#,0") & " of " & Format(UBound(fLst) + 1, "#,0") & " files.")
        Else
            ' With no matching files UBound is -1, the loop never runs, and this reports 0 files.
            addMsg("Done. " & (UBound(fLst) + 1) & " files processed.")
        End If
        Cursor = Cursors.Default
        ProgressBar1.Visible = False
        running = False
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, cmdGo.KeyDown, cmbFormat.KeyDown
        If e.KeyCode = Keys.Escape Then
            abort = True
        End If
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bsb = New bsbReaderClass()
        cmbFormat.SelectedIndex = 0
    End Sub

    Public Sub addMsg(ByVal msg As String)
        ' Avoids a doubled line break when the message already ends with one.
        If msg.EndsWith(crlf) Then
            msgText.Append(msg)
        Else
            msgText.Append(msg & crlf)
        End If

        rText1.Text = msgText.ToString
        ' Moves the caret to the end so the newest line scrolls into view.
        rText1.SelectionStart = Len(rText1.Text) - 1
        rText1.ScrollToCaret()
    End Sub

    Private Sub cmdBrowse_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowseOutput.Click, cmdBrowseInput.Click

        Dim f As New FolderBrowserDialog
        Dim r As DialogResult
        Dim t As TextBox

        If Sender Is cmdBrowseInput Then
            t = txInputFolder
        Else
            t = txOutputFolder
        End If

        ' An unusable path in the text box is ignored, and the dialog opens at its default
        ' location.
        Try
            f.SelectedPath = t.Text
        Catch
        End Try
        Try
            r = f.ShowDialog
        Catch ex As Exception
            Call MsgBox(ex.Message)
        End Try
        ' If ShowDialog threw, r keeps its default value, so the text box is left unchanged.
        If r = Windows.Forms.DialogResult.OK Then
            t.Text = f.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' The End statement stops the program at once rather than closing the form normally.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles cmdExit.Click
        End
    End Sub

End Class
