' Converts mp3, wma and wav files dropped onto a list into wav files in a chosen folder. Dropped
' paths go through fileNames into fileadd, which keeps only the three extensions. The convert
' button walks the list and opens each file with the VWSound library to read its bits per sample.
' 24-bit files go to an external sox process that writes 16-bit output, and every other file goes
' through the VWFileConvert library, whose status is polled until done. On load the form looks for
' a set of registry keys and, unless one particular key exists, a set of DLL files, and ends the
' program when none are found.
Imports Microsoft.Win32



Public Class FormMain

    ''' <summary>
    ''' Filled in place by VWSoundGetFileInfo through its ByRef argument, so the field order and
    ''' types must match what that library writes; only BitsPerSample is read in this form, to pick
    ''' the converter.
    ''' </summary>
    Structure VWFILEINFO
        Dim TotalTime As Long
        Dim BitsPerSec As Integer
        Dim SamplesPerSec As Integer
        Dim BitsPerSample As Integer
        Dim Channels As Integer
        Dim FormatTag As Integer
        Dim bVBR As Integer
    End Structure

    ''' <summary>
    ''' Passed together with MsgBoxSetForeground in every MsgBox call of this form, so each message
    ''' opens above other windows.
    ''' </summary>
    Const MB_TOPMOST As Integer = &H40000
    '変換関連
    Dim fileNames() As String
    ''' <summary>
    ''' Holds the last folder picked in the browse dialog; it starts as Nothing, so the first dialog
    ''' opens at its default location.
    ''' </summary>
    Private tempopendir0 As String
    ''' <summary>
    ''' MarshalAs LPWStr hands the paths over as UTF-16 strings. VWSoundOpen is declared the same way.
    ''' </summary>
    Private Declare Unicode Function VWFileConvert Lib "VWFileConvert.dll" Alias "VWFileConvert" (ByVal VWhand As IntPtr, _
              <MarshalAs(UnmanagedType.LPWStr)> ByVal VPathfrom As String, _
              <MarshalAs(UnmanagedType.LPWStr)> ByVal VPathto As String, _
              ByVal VCodec As Integer, _
              ByVal VSamp As Integer, _
              ByVal VBit As Integer, _
              ByVal VRate As Integer, _
              ByVal Vhwnd As IntPtr) As Integer
    ''' <summary>
    ''' Returns the converter handle that VWFileConvert, VWFileConvertGetStatus and
    ''' VWFileConvertUnInit take for one file's conversion.
    ''' </summary>
    Private Declare Function VWFileConvertInit Lib "VWFileConvert.dll" Alias "VWFileConvertInit" () As IntPtr
    Private Declare Function VWFileConvertUnInit Lib "VWFileConvert.dll" Alias "VWFileConvertUnInit" (ByVal hwnd As IntPtr) As Integer
    ''' <summary>
    ''' Writes the conversion progress into nn by reference; the convert loop treats 100 as finished
    ''' and any nonzero return value as an error.
    ''' </summary>
    Private Declare Function VWFileConvertGetStatus Lib "VWFileConvert.dll" Alias "VWFileConvertGetStatus" (ByVal hwnd As IntPtr, _
                             ByRef nn As Integer) As Integer
    '判定用
    Private Declare Function VWSoundClose Lib "VWSound.dll" Alias "VWSoundClose" (ByVal handle As IntPtr) As Integer
    ''' <summary>
    ''' Start and end are always passed as 0 here; the returned handle is only used to read file
    ''' info and is released by VWSoundClose at the end of each loop pass.
    ''' </summary>
    Private Declare Unicode Function VWSoundOpen Lib "VWSound.dll" Alias "VWSoundOpen" (<MarshalAs(UnmanagedType.LPWStr)> ByVal filename As String, ByVal nstart As Long, ByVal nend As Long, ByVal hwnd As IntPtr) As IntPtr
    Private Declare Function VWSoundGetFileInfo Lib "VWSound.dll" Alias "VWSoundGetFileInfo" (ByVal handle As IntPtr, ByRef fileinfo As VWFILEINFO) As Integer

    ''' <summary>
    ''' Both handles are overwritten for every file in the convert loop, so they only hold the
    ''' values of the file being processed.
    ''' </summary>
    Private hwndf As IntPtr
    Private hwndrec As IntPtr
    Private wfileinfo As VWFILEINFO

    ''' <summary>
    ''' Any error in the dialog jumps to trapfolder and ends the handler silently, leaving the
    ''' folder text box unchanged.
    ''' </summary>
    Private Sub BtnFolderRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFolderRef.Click
        On Error GoTo trapfolder
        Dim fbd As New FolderBrowserDialog
        fbd.Description = "保存先フォルダーを設定してください。"
        fbd.SelectedPath = tempopendir0
        fbd.ShowNewFolderButton = True
        If fbd.ShowDialog(Me) = DialogResult.OK Then

            ' The text box is what BtnConvert_Click reads as the output folder; tempopendir0 only
            ' seeds the next dialog.
            TxtBFolderName.Text = fbd.SelectedPath
            tempopendir0 = fbd.SelectedPath
        End If
trapfolder:
    End Sub

    Private Sub BtnCls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCls.Click
        '登録クリア
        GcListB.Items.Clear()
    End Sub

    Private Sub BtnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnConvert.Click
        Dim soxcommand As String
        Dim targetfile As String
        Dim sourcefile As String
        ' Any runtime error in the conversion, or a conversion that fails, shows one message, then
        ' End stops the whole application. Files already written stay in the folder.
        On Error GoTo endconvert
        '変換開始
        If GcListB.Items.Count <= 0 Then
            MsgBox("リストボックスにファイルが設定されていません。", MB_TOPMOST Or MsgBoxStyle.MsgBoxSetForeground, "WAVコンバータ")
            Exit Sub
        End If

        'フォルダー情報を取得
        Dim tempopath As String

        tempopath = TxtBFolderName.Text

        If tempopath = "" Then
            MsgBox("保存先フォルダーを設定してください。", MB_TOPMOST Or MsgBoxStyle.MsgBoxSetForeground, "WAVコンバータ")
            Exit Sub
        End If

        ' Makes sure a file name can be appended directly, e.g. "D:\out" becomes "D:\out\" while
        ' "D:\out\" is left as is.
        If Not tempopath.EndsWith("\") Then
            tempopath = tempopath + "\"
        End If

        Dim k As Integer

        ProgressBarConvert.Value = 0

        '24bit wav用 sox.exe "%1" -b 16 "%2"
        Dim windowsdir As String
        Dim windowsdrive As String

        ' Only the drive part of the Windows folder is kept, so sox is looked up on that drive
        ' whatever folder Windows is installed in.
        windowsdir = Environment.GetFolderPath(Environment.SpecialFolder.Windows)
        windowsdrive = Strings.Left(windowsdir, 2)
        ' Sox must sit at a fixed folder on the Windows drive. For example, "C:\Windows" gives
        ' "C:" and then "C:\SolreZo\sox.exe".
        soxcommand = windowsdrive + "\SolreZo\sox.exe"

        ' Clear and Convert stay disabled while the files are converted, since DoEvents below would
        ' otherwise run their clicks in the middle of this loop.
        BtnCls.Enabled = False
        BtnConvert.Enabled = False
        For k = 0 To GcListB.Items.Count - 1
            ' Sets the bar to the middle of the current file's share. With 4 files, k = 0 gives
            ' 12.5, which CInt rounds to 12, and k = 1 gives 37.5, which rounds to 38; the bar
            ' never reaches 100 and is reset to 0 after the loop.
            ProgressBarConvert.Value = CInt(((k + 0.5) / GcListB.Items.Count) * 100)
            sourcefile = GcListB.Items.Item(k).Text
            ' The output name is the source's base name plus ".wav" in the chosen folder. Two
            ' sources with the same base name, such as a.mp3 and a.wma, map to the same target
            ' path.
            targetfile = System.IO.Path.GetFullPath(tempopath + System.IO.Path.GetFileNameWithoutExtension(sourcefile) + ".wav")
            ' The form's window handle is passed to the library; the returned handle is closed by
            ' VWSoundClose after the file has been converted.
            hwndrec = VWSoundOpen(sourcefile, 0, 0, Me.Handle)
            ' A file that can't be probed leaves the info empty, not holding the previous file's.
            wfileinfo = New VWFILEINFO
            VWSoundGetFileInfo(hwndrec, wfileinfo)
            ' Only a value of exactly 24 takes the sox branch; any other value, including the 0
            ' left by a file that could not be read, goes to VWFileConvert.
            If wfileinfo.BitsPerSample = 24 Then
                'soxで処理

                Dim myproc As System.Diagnostics.Process
                Dim sInfo As System.Diagnostics.ProcessStartInfo

                sInfo = New System.Diagnostics.ProcessStartInfo()
                '実行するファイルのパスを指定する
                sInfo.FileName = System.IO.Path.GetFullPath(soxcommand)
                ' Redirecting standard streams requires UseShellExecute to be False, and
                ' CreateNoWindow keeps sox's console hidden while it runs.
                sInfo.RedirectStandardInput = True
                sInfo.RedirectStandardOutput = True
                sInfo.UseShellExecute = False
                sInfo.CreateNoWindow = True
                'アプリケーションを実行する時の引数を指定する
                sInfo.Arguments = """" + sourcefile + """ -b 16 """ + targetfile + """"
                ' Sox starts in the application's own folder, so any relative path it meets
                ' resolves there rather than in the current directory.
                sInfo.WorkingDirectory = My.Application.Info.DirectoryPath
                'アプリケーションを起動する
                myproc = System.Diagnostics.Process.Start(sInfo)
                '起動したプロセスが終了するまで待機する
                myproc.WaitForExit()
                '起動したプロセスが終了していなければ
                If myproc.HasExited = False Then
                    'プロセスを終了する
                    myproc.Kill()
                End If
                ' A sox that failed goes to the error message below.
                If myproc.ExitCode <> 0 Then GoTo endconvert
                ' Reached only when sox exits with code 0, since a nonzero code jumps to the error
                ' message before this line.
                myproc.Dispose()
            Else


                ' A new converter handle is made for each file and released after that file's
                ' status reaches 100. A nonzero result from either call goes to the error message below.
                hwndf = VWFileConvertInit()
                ' The codec, sample, bit and rate arguments are the same constants for every file;
                ' the info read from the source above is not passed on.
                If VWFileConvert(hwndf, sourcefile, targetfile, 0, 2, 0, 0, hwndf) <> 0 Then GoTo endconvert
                Dim m As Integer
                ' Resetting m for each file keeps the previous file's final status of 100 from
                ' ending this file's wait at once.
                m = 0

                ' The loop exits once the status reported for this handle reaches 100, and
                ' DoEvents keeps the form painting while it waits.
                While m < 100
                    ' The wait has no time limit and ends only when the status reaches 100 or the
                    ' call returns nonzero.
                    If VWFileConvertGetStatus(hwndf, m) <> 0 Then GoTo endconvert
                    Application.DoEvents()
                End While


                ' The return value of UnInit is not checked, so a failure here does not stop the
                ' loop.
                VWFileConvertUnInit(hwndf)

            End If
            ' Runs after both branches, so the probe handle is released whichever converter was
            ' used.
            VWSoundClose(hwndrec)
        Next
        ' The buttons are re-enabled only on this success path; the error path ends the
        ' application instead.
        BtnCls.Enabled = True
        BtnConvert.Enabled = True

        ProgressBarConvert.Value = 0
        MsgBox("変換が完了しました。", MB_TOPMOST Or MsgBoxStyle.MsgBoxSetForeground, "WAVコンバータ")
        ' Explorer is opened on the folder text as typed, without the trailing backslash added
        ' above.
        Process.Start("explorer.exe", TxtBFolderName.Text)
        Exit Sub
' Every jump from a failed call or a runtime error inside the loop lands here, including ones
' raised from the sox branch.
endconvert:
        MsgBox("エラーが発生しました。", MB_TOPMOST Or MsgBoxStyle.MsgBoxSetForeground, "WAVコンバータ")
        End
    End Sub


    ''' <summary>
    ''' The dropped data is an Object that is stored into the String array by late-bound conversion;
    ''' any error on the way jumps past fileadd and drops nothing.
    ''' </summary>
    Private Sub GcListB_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles GcListB.DragDrop
        On Error GoTo errerofdragdrop
        fileNames = e.Data.GetData(DataFormats.FileDrop, False)

        Call fileadd()
errerofdragdrop:
    End Sub

    ''' <summary>
    ''' Only drops that carry file paths get the Copy effect, so DragDrop is reached only for file
    ''' drops.
    ''' </summary>
    Private Sub GcListB_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles GcListB.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Reads the array set by GcListB_DragDrop, so it must run right after that assignment.
    ''' </summary>
    Private Sub fileadd()
        On Error GoTo errerofadd
        Dim k As Integer
        Dim fileext As String
        Dim tempofileName As String
        ' An empty array gives no passes, and any error ends the loop silently, leaving the files
        ' already added in the list.
        For k = 0 To fileNames.Length - 1
            tempofileName = fileNames(k)
            fileext = System.IO.Path.GetExtension(tempofileName)
            ' The extension is compared in lower case, so "Song.MP3" is accepted. Duplicates are
            ' not checked, so a file dropped twice appears twice and is converted twice.
            If fileext.ToLower = ".mp3" Or fileext.ToLower = ".wav" Or fileext.ToLower = ".wma" Then
                GcListB.Items.Add(fileNames(k))
            Else
                ' Each rejected file shows its own message box, so dropping many unsupported files
                ' gives one box per file.
                MsgBox(System.IO.Path.GetFileName(fileNames(k)) + "はリストに追加できません。" + vbCrLf + "変換可能なファイルは、mp3ファイル、wmaファイル、wavファイルのみです。", MB_TOPMOST Or MsgBoxStyle.MsgBoxSetForeground, "WAVコンバータ")
            End If
        Next
        Exit Sub
errerofadd:

    End Sub

    ''' <summary>
    ''' Any exception during the checks jumps to chek and ends the handler, so the form then opens
    ''' without the checks ending the program.
    ''' </summary>
    Private Sub FormMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo chek

        Dim key As RegistryKey
        Dim subKey As String = "Software\Microsoft\Windows NT\CurrentVersion\Vs001"
        ' レジストリキーを開く
        key = Registry.CurrentUser
        ' OpenSubKey opens read-only and returns Nothing when the key does not exist, which is
        ' what the later checks test.
        key = key.OpenSubKey(subKey, False)
        Dim key2 As RegistryKey
        Dim subKey2 As String = "Software\Microsoft\Windows NT\CurrentVersion\Vs002"
        key2 = Registry.CurrentUser
        key2 = key2.OpenSubKey(subKey2, False)
        Dim key3 As RegistryKey
        Dim subKey3 As String = "Software\Microsoft\Windows NT\CurrentVersion\Vs003"
        key3 = Registry.CurrentUser
        key3 = key3.OpenSubKey(subKey3, False)
        Dim key4 As RegistryKey
        Dim subKey4 As String = "Software\Microsoft\Windows NT\CurrentVersion\Vs004"
        key4 = Registry.CurrentUser
        key4 = key4.OpenSubKey(subKey4, False)
        Dim key5 As RegistryKey
        Dim subKey5 As String = "Software\Microsoft\Windows NT\CurrentVersion\Vs005"
        key5 = Registry.CurrentUser
        key5 = key5.OpenSubKey(subKey5, False)
        Dim key6 As RegistryKey
        Dim subKey6 As String = "Software\Microsoft\Windows NT\CurrentVersion\Vs006"
        key6 = Registry.CurrentUser
        key6 = key6.OpenSubKey(subKey6, False)
        Dim key7 As RegistryKey
        Dim subKey7 As String = "Software\Microsoft\Windows NT\CurrentVersion\Vs007"
        key7 = Registry.CurrentUser
        key7 = key7.OpenSubKey(subKey7, False)
        Dim key11 As RegistryKey
        Dim subKey11 As String = "Software\Microsoft\Windows NT\CurrentVersion\Vs101"
        key11 = Registry.CurrentUser
        key11 = key11.OpenSubKey(subKey11, False)
        Dim key12 As RegistryKey
        Dim subKey12 As String = "Software\Microsoft\Windows NT\CurrentVersion\Vs102"
        key12 = Registry.CurrentUser
        key12 = key12.OpenSubKey(subKey12, False)
        Dim key13 As RegistryKey
        Dim subKey13 As String = "Software\Microsoft\Windows NT\CurrentVersion\Vs103"
        key13 = Registry.CurrentUser
        key13 = key13.OpenSubKey(subKey13, False)

        Dim subkeywordex As String
        Dim keywordex As RegistryKey
        subkeywordex = "Software\Microsoft\Office\Word\Addins\SolreZo.WordBenriButtons"
        ' レジストリキーを開く
        keywordex = Registry.CurrentUser
        keywordex = keywordex.OpenSubKey(subkeywordex, False)

        Dim key14 As RegistryKey
        Dim subKey14 As String = "Software\Microsoft\Windows NT\CurrentVersion\Vs104"
        key14 = Registry.CurrentUser
        key14 = key14.OpenSubKey(subKey14, False)
        Dim key15 As RegistryKey
        Dim subKey15 As String = "Software\Microsoft\Windows NT\CurrentVersion\Vs105"
        key15 = Registry.CurrentUser
        key15 = key15.OpenSubKey(subKey15, False)
        Dim key16 As RegistryKey
        Dim subKey16 As String = "Software\Microsoft\Windows NT\CurrentVersion\Vs106"
        key16 = Registry.CurrentUser
        key16 = key16.OpenSubKey(subKey16, False)


        ' The program ends only when all fourteen keys are missing; a single key that exists lets
        ' loading continue.
        If key Is Nothing And key2 Is Nothing And key3 Is Nothing And key4 Is Nothing And key5 Is Nothing And key6 Is Nothing And key7 Is Nothing And key11 Is Nothing And key12 Is Nothing And key13 Is Nothing And key14 Is Nothing And key15 Is Nothing And key16 Is Nothing And keywordex Is Nothing Then
            MsgBox("該当するボイステクノ商品がインストールされていません", MB_TOPMOST Or MsgBoxStyle.MsgBoxSetForeground, "ボイスコンバータ")
            End
        End If

        ' When this one key exists, the DLL file checks below are skipped entirely.
        If keywordex IsNot Nothing Then
            Exit Sub
        End If

        Dim myPlatform As System.PlatformID
        Dim myVersion As System.Version

        '    '------------------------------------------------------------------------------
        '    ' 実行されているOSのプラットフォームIDとバージョンを取得
        '    '------------------------------------------------------------------------------
        myPlatform = Environment.OSVersion.Platform
        myVersion = Environment.OSVersion.Version

        Dim xp As Integer
        ' xp becomes 1 for major version 5 and 2 for major version 6, and stays 0 otherwise, for
        ' example for major version 10 or a non-NT platform.
        Select Case myPlatform
            Case PlatformID.Win32NT
                Select Case myVersion.Major
                    Case 5
                        xp = 1
                    Case 6
                        xp = 2
                End Select
            Case Else
                ' Win95またはWin98
        End Select

        Dim temp10file1 As String
        Dim temp10file2 As String
        Dim temp10file3 As String
        Dim temp10file4 As String
        Dim temp10file5 As String
        Dim temp10file6 As String
        Dim temp10file7 As String
        Dim temp10file11 As String
        Dim temp10file12 As String
        Dim temp10file13 As String
        Dim temp10file14 As String
        Dim temp10file15 As String
        Dim temp10file16 As String
        ' Only xp = 1 looks in the system folder; 2 and 0 both take the per-user local application
        ' data path below.
        If xp = 1 Then

            temp10file1 = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\mtvt901.dll"
            temp10file2 = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\mtvt902.dll"
            temp10file3 = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\mtvt903.dll"
            temp10file4 = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\mtvt904.dll"
            temp10file5 = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\mtvt905.dll"
            temp10file6 = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\mtvt906.dll"
            temp10file7 = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\mtvt907.dll"
            temp10file11 = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\mtvt911.dll"
            temp10file12 = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\mtvt912.dll"
            temp10file13 = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\mtvt913.dll"
            temp10file14 = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\mtvt914.dll"
            temp10file15 = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\mtvt915.dll"
            temp10file16 = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\mtvt916.dll"
        Else

            temp10file1 = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Microsoft\Windows\mtvt901.dll"
            temp10file2 = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Microsoft\Windows\mtvt902.dll"
            temp10file3 = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Microsoft\Windows\mtvt903.dll"
            temp10file4 = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Microsoft\Windows\mtvt904.dll"
            temp10file5 = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Microsoft\Windows\mtvt905.dll"
            temp10file6 = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Microsoft\Windows\mtvt906.dll"
            temp10file7 = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Microsoft\Windows\mtvt907.dll"
            temp10file11 = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Microsoft\Windows\mtvt911.dll"
            temp10file12 = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Microsoft\Windows\mtvt912.dll"
            temp10file13 = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Microsoft\Windows\mtvt913.dll"
            temp10file14 = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Microsoft\Windows\mtvt914.dll"
            temp10file15 = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Microsoft\Windows\mtvt915.dll"
            temp10file16 = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Microsoft\Windows\mtvt916.dll"
        End If

        ' The program ends only when none of the thirteen files exist; finding any one of them
        ' lets the form open.
        If System.IO.File.Exists(temp10file1) = False And System.IO.File.Exists(temp10file2) = False And System.IO.File.Exists(temp10file3) = False And System.IO.File.Exists(temp10file4) = False And System.IO.File.Exists(temp10file5) = False And System.IO.File.Exists(temp10file6) = False And System.IO.File.Exists(temp10file7) = False And System.IO.File.Exists(temp10file11) = False And System.IO.File.Exists(temp10file12) = False And System.IO.File.Exists(temp10file13) = False And System.IO.File.Exists(temp10file14) = False And System.IO.File.Exists(temp10file15) = False And System.IO.File.Exists(temp10file16) = False Then
            MsgBox("該当するボイステクノ商品がインストールされていません", MB_TOPMOST Or MsgBoxStyle.MsgBoxSetForeground, "ボイスコンバータ")
            End
        End If
        Exit Sub
chek:

    End Sub

End Class
