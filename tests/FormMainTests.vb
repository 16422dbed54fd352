' FormMain's jobs. Each test creates FormMain without showing it, so Load's product check doesn't
' run, and raises the events that its handlers are joined to, as a user's actions would.
Public Class FormMainTests
    Implements IDisposable

    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "wavconverter-tests-" + Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(work)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(work, True)
    End Sub

    ''' <summary>
    ''' Protected On&lt;Event&gt; methods are declared on Control, so invoking one through
    ''' reflection fires the same handlers a user's action would; eventName must match an existing
    ''' On method exactly.
    ''' </summary>
    Private Shared Sub Raise(target As Control, eventName As String, args As EventArgs)
        GetType(Control).GetMethod("On" + eventName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {args})
    End Sub

    ''' <summary>
    ''' The result holds the texts of message boxes the click raised; dialog receives any other
    ''' modal form, such as the folder picker.
    ''' </summary>
    Private Shared Function Click(button As Button, Optional dialog As Action(Of Form) = Nothing) As List(Of String)
        Return Answer(Sub() Raise(button, "Click", EventArgs.Empty), dialog)
    End Function

    ''' <summary>
    ''' FileDrop is the format a file drag from the desktop supplies; the allowed and current
    ''' effects are both Copy, and key state and coordinates are zero.
    ''' </summary>
    Private Shared Function Drop(form As FormMain, ParamArray paths As String()) As List(Of String)
        Dim data As New DataObject(DataFormats.FileDrop, paths)
        Return Answer(Sub() Raise(form.GcListB, "DragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)))
    End Function

    Private Shared Function Listed(form As FormMain) As String()
        Return form.GcListB.Items.Cast(Of ListViewItem)().Select(Function(item) item.Text).ToArray()
    End Function

    ' Runs action while a timer on this thread answers each modal box that it opens: a message box
    ' is closed and its message returned; any other dialog is handed to dialog.
    Private Shared Function Answer(action As Action, Optional dialog As Action(Of Form) = Nothing) As List(Of String)
        ' answered keeps a box that is still closing from being handled again on a later tick.
        Dim messages As New List(Of String)
        Dim answered As New List(Of Form)
        ' A Forms timer ticks through the message loop, and a modal box runs its own loop on this
        ' thread, so ticks still arrive while action() waits inside ShowDialog.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    ' ToList copies the open forms first, because closing a box inside the loop
                    ' changes Application.OpenForms.
                    For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible AndAlso Not answered.Contains(f)).ToList()
                        answered.Add(box)
                        ' Only a form with a private msgbox_text field is treated as a message
                        ' box; any other modal form needs dialog to be given, since dialog(box) is
                        ' called with no check.
                        Dim message = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        If message Is Nothing Then
                            dialog(box)
                        Else
                            messages.Add(CStr(message.GetValue(box)))
                            box.Close()
                        End If
                    Next
                End Sub
            ' Disposing at End Using stops the timer once action returns.
            timer.Start()
            action()
        End Using
        Return messages
    End Function

    ' Mono's folder dialog: returns the folder it opened at; given a folder, chooses it and accepts.
    Private Shared Function FolderDialog(box As Form, Optional choose As String = Nothing) As String
        ' Single requires exactly one TreeView directly on the dialog form.
        Dim tree = box.Controls.OfType(Of TreeView)().Single()
        ' The tree's private field leads back to the FolderBrowserDialog, whose SelectedPath can
        ' be read and set.
        Dim dialog = CType(tree.GetType().GetField("parentDialog", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(tree), FolderBrowserDialog)
        ' This is read before any change, so the caller sees the folder the dialog opened at.
        Dim opened = dialog.SelectedPath
        If choose Is Nothing Then
            box.Close()
        Else
            dialog.SelectedPath = choose
            ' Accepting through AcceptButton makes ShowDialog return with the chosen path, while
            ' Close leaves it unchosen.
            box.AcceptButton.PerformClick()
        End If
        Return opened
    End Function

    Private Shared Sub WriteWav(file As String, bits As Integer)
        ' 800 mono samples at 8000 Hz last 0.1 s; at 16 bits the data chunk is 1600 bytes and the
        ' RIFF size is 36 + 1600 = 1636.
        Dim bytesPerSample = bits \ 8, samples = 800
        Using w As New BinaryWriter(IO.File.Create(file))
            ' The fields give a 16-byte fmt chunk: PCM format 1, one channel, 8000 Hz, byte rate,
            ' block align and bit depth, for a 44-byte header in all.
            w.Write("RIFF".ToCharArray()) : w.Write(36 + samples * bytesPerSample) : w.Write("WAVEfmt ".ToCharArray()) : w.Write(16)
            w.Write(CShort(1)) : w.Write(CShort(1)) : w.Write(8000) : w.Write(8000 * bytesPerSample) : w.Write(CShort(bytesPerSample)) : w.Write(CShort(bits))
            w.Write("data".ToCharArray()) : w.Write(samples * bytesPerSample)
            For k = 0 To samples - 1
                ' The amplitude is 2^(bits-2), a quarter of full scale (16384 at 16 bits); keeping
                ' only the low bytesPerSample bytes of the Int32 yields 2- or 3-byte samples.
                w.Write(BitConverter.GetBytes(CInt(Math.Sin(k / 10.0) * 2 ^ (bits - 2))), 0, bytesPerSample)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub DroppedSoundFilesAreListed()
        Using form As New FormMain
            ' The expected list keeps the drop order and accepts the upper-case .WAV extension.
            Assert.Empty(Drop(form, "/music/a.mp3", "/music/b.WAV", "/music/c.wma"))
            Assert.Equal({"/music/a.mp3", "/music/b.WAV", "/music/c.wma"}, Listed(form))
        End Using
    End Sub

    <Fact>
    Public Sub DropRefusesOtherFilesWithItsMessage()
        Using form As New FormMain
            Dim boxes = Drop(form, "/music/notes.txt", "/music/d.mp3")
            Assert.StartsWith("notes.txtはリストに追加できません。", Assert.Single(boxes))
            Assert.Equal({"/music/d.mp3"}, Listed(form))
        End Using
    End Sub

    <Fact>
    Public Sub OnlyFileDropsAreTaken()
        Using form As New FormMain
            ' Effect starts as None for files and as Copy for text, so each assertion shows that
            ' the handler set it.
            Dim files As New DragEventArgs(New DataObject(DataFormats.FileDrop, {"/music/a.mp3"}), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
            Dim text As New DragEventArgs(New DataObject(DataFormats.Text, "/music/a.mp3"), 0, 0, 0, DragDropEffects.All, DragDropEffects.Copy)
            Raise(form.GcListB, "DragEnter", files)
            Raise(form.GcListB, "DragEnter", text)
            Assert.Equal(DragDropEffects.Copy, files.Effect)
            Assert.Equal(DragDropEffects.None, text.Effect)
            ' Dropping text data anyway adds no row and opens no box.
            Assert.Empty(Answer(Sub() Raise(form.GcListB, "DragDrop", text)))
            Assert.Empty(Listed(form))
        End Using
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheList()
        Using form As New FormMain
            Drop(form, "/music/a.mp3", "/music/b.wav")
            Click(form.BtnCls)
            Assert.Empty(Listed(form))
        End Using
    End Sub

    <Fact>
    Public Sub ChosenFolderFillsTheBoxAndOpensTheDialogNextTime()
        Using form As New FormMain
            ' The first click chooses work; the second only captures where the dialog opened,
            ' which shows the last choice is passed back.
            Click(form.BtnFolderRef, Sub(box) FolderDialog(box, work))
            Assert.Equal(work, form.TxtBFolderName.Text)
            Dim shown As String = Nothing
            Click(form.BtnFolderRef, Sub(box) shown = FolderDialog(box))
            Assert.Equal(work, shown)
        End Using
    End Sub

    <Fact>
    Public Sub ConvertWritesA16BitWavOfEachFile()
        Dim source = Directory.CreateDirectory(Path.Combine(work, "in")).FullName
        Dim target = Directory.CreateDirectory(Path.Combine(work, "out")).FullName
        WriteWav(Path.Combine(source, "sixteen.wav"), 16)
        WriteWav(Path.Combine(source, "twentyfour.wav"), 24)
        Dim mp3 = Path.Combine(source, "日本語 曲.mp3")
        ' The mp3 name has non-ASCII characters and a space, which tests how paths are passed to
        ' the conversion.
        Using ffmpeg = Process.Start(New ProcessStartInfo("ffmpeg", "-v error -f lavfi -i sine=duration=0.3 """ + mp3 + """") With {.UseShellExecute = False})
            ffmpeg.WaitForExit()
        End Using
        Using form As New FormMain
            Drop(form, Path.Combine(source, "sixteen.wav"), Path.Combine(source, "twentyfour.wav"), mp3)
            form.TxtBFolderName.Text = target
            ' While the bar shows a file under way, a click on Clear or Convert would run inside the loop.
            Dim clickableWhileConverting As New List(Of Boolean)
            ' The timer can tick only while the conversion lets the message loop run, and the
            ' NotEmpty check below requires that it does.
            Using watch As New Timer With {.Interval = 1, .Enabled = True}
                AddHandler watch.Tick, Sub() If form.ProgressBarConvert.Value > 0 Then clickableWhileConverting.Add(form.BtnCls.Enabled Or form.BtnConvert.Enabled)
                Assert.Equal({"変換が完了しました。"}, Click(form.BtnConvert))
            End Using
            Assert.NotEmpty(clickableWhileConverting)
            Assert.DoesNotContain(True, clickableWhileConverting)
            Assert.True(form.BtnCls.Enabled And form.BtnConvert.Enabled)
            Assert.Equal(0, form.ProgressBarConvert.Value)
        End Using
        Assert.Equal(3, Directory.GetFiles(target).Length)
        For Each name In {"sixteen", "twentyfour", "日本語 曲"}
            Dim wav = File.ReadAllBytes(Path.Combine(target, name + ".wav"))
            Assert.Equal("RIFF", Text.Encoding.ASCII.GetString(wav, 0, 4))
            ' Offset 34 holds bits per sample in the 44-byte header, so every output must be
            ' 16-bit, including the 24-bit input.
            Assert.Equal(16, BitConverter.ToInt16(wav, 34))
            Assert.True(wav.Length > 1000, name)
        Next
    End Sub

    <Fact>
    Public Sub ConvertAsksForFilesThenForAFolder()
        Using form As New FormMain
            form.TxtBFolderName.Text = work
            ' Files are checked before the folder: with a folder set, the file message comes
            ' first.
            Assert.Equal({"リストボックスにファイルが設定されていません。"}, Click(form.BtnConvert))
            Drop(form, "/music/a.mp3")
            form.TxtBFolderName.Text = ""
            Assert.Equal({"保存先フォルダーを設定してください。"}, Click(form.BtnConvert))
            Assert.Equal(0, form.ProgressBarConvert.Value)
        End Using
        ' Neither refused attempt may write anything into work.
        Assert.Empty(Directory.GetFileSystemEntries(work))
    End Sub

End Class
