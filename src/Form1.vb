Imports System.Net, System.IO, System.Threading

Public Class Form1

    ''' <summary>
    ''' Win32 INI reader. The caller passes a StringBuilder as the buffer and its capacity as nSize.
    ''' The return value is the number of characters copied.
    ''' </summary>
    Private Declare Ansi Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" _
    (ByVal lpApplicationName As String, ByVal lpKeyName As String, _
    ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, _
    ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Reads Key from Section of the INI file in the Text folder beside the executable. The API
    ''' gets an empty default, so a missing key copies 0 characters and the function returns
    ''' defaultValue (Nothing unless given). Values longer than the 256-character buffer are cut
    ''' short.
    ''' </summary>
    Private Function GetINI(ByVal Section As String, ByVal Key As String, Optional ByVal defaultValue As String = Nothing) As String
        Dim intCharCount As Integer
        Dim objResult As New System.Text.StringBuilder(256)
        intCharCount = GetPrivateProfileString(Section, Key, "", objResult, objResult.Capacity, Application.StartupPath & "\Text\someChatConfig.ini")
        If intCharCount > 0 Then
            GetINI = objResult.ToString.Substring(0, intCharCount)
        Else
            GetINI = defaultValue
        End If
    End Function
    ''' <summary>
    ''' Raised while the background update runs, so Timer1_Tick leaves the buttons alone.
    ''' DownloadFileRequirements clears it at the end, whether it succeeded or failed.
    ''' </summary>
    Dim isUpdating As Boolean
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        BeginTransfers()
    End Sub
    ''' <summary>
    ''' Shared start for update and repair. The buttons are disabled and isUpdating is set before
    ''' the work is queued, so no tick can re-enable them mid-transfer.
    ''' </summary>
    Private Sub BeginTransfers()
        Button3.Enabled = False
        Button1.Enabled = False
        Button2.Enabled = False
        isUpdating = True
        WriteText("Downloading file requirements...")
        ' The work runs on a thread-pool thread, and its control changes go through
        ' SetFormProperty.
        ThreadPool.QueueUserWorkItem(AddressOf Me.DownloadFileRequirements)
    End Sub
    ''' <summary>
    ''' Appends one line and moves the caret to the end so the box scrolls to the newest message.
    ''' </summary>
    Private Sub WriteText(ByRef theText As String)
        'write text to txtReport
        TxtReport.Text = TxtReport.Text & theText & ControlChars.NewLine
        TxtReport.SelectionLength = 0
        TxtReport.SelectionStart = Len(TxtReport.Text)
        TxtReport.ScrollToCaret()

    End Sub

    ''' <summary>
    ''' Installed version, loaded in Form1_Load. Only requirement lines with a higher number are
    ''' applied.
    ''' </summary>
    Dim myVersion As Integer = 0
    Dim DownloadUrl As String = "https://updates.example/proj/ano/"

    ''' <summary>
    ''' Fills the download and delete queues (the list boxes) from requirements.txt, drains the
    ''' download queue, then deletes, then reports the result.
    ''' </summary>
    Private Sub DownloadFileRequirements()
        Try
            'each line of requirements.txt: version|path, a path beginning with - is to be deleted
            Dim theRequirements As String
            Using newClient As New WebClient
                theRequirements = newClient.DownloadString(DownloadUrl & "requirements.txt")
            End Using
            Dim newVersion As Integer = myVersion
            ' Removing CR lets both CRLF and LF files split cleanly into lines.
            For Each theLine As String In Split(Replace(theRequirements, vbCr, ""), vbLf)
                Dim theParts() As String = Split(Trim(theLine), "|")
                Dim theVersion As Double = Val(theParts(0))
                ' With myVersion 100048, "100050|Text/a.ini" queues a download and
                ' "100050|-old.dll" queues old.dll for deletion. A line like "100040|x", a blank
                ' line, or one without exactly one "|" is skipped.
                If UBound(theParts) = 1 AndAlso theVersion > myVersion Then
                    If theParts(1).StartsWith("-") Then
                        Me.SetFormProperty(, , , Mid(theParts(1), 2))
                    Else
                        Me.SetFormProperty(, , , , theParts(1))
                    End If
                    ' Keeps the highest version seen, so myVersion moves straight to it once all
                    ' files are handled.
                    If theVersion > newVersion Then newVersion = theVersion
                End If
            Next

            ' The head of LstDownload is the current file and is removed only after its download
            ' ends. An exception stops the loop and leaves the rest of the queue in place.
            Do Until LstDownload.Items.Count = 0
                Dim thePath As String = LstDownload.Items(0)
                ' "Text/a.ini" becomes StartupPath\Text\a.ini.
                Dim theDestination As String = Application.StartupPath & "\" & Replace(thePath, "/", "\")
                ' The parent folder is everything before the last backslash.
                makeDirectory(theDestination.Substring(0, InStrRev(theDestination, "\") - 1))
                DownloadFile(DownloadUrl & thePath, theDestination)
                Me.SetFormProperty(, , , , , True)
            Loop
            DeleteFiles()

            If newVersion > myVersion Then
                myVersion = newVersion
                Me.SetFormProperty("Update complete! Your version is now: " & myVersion)
            Else
                Me.SetFormProperty("Your files are up to date.")
            End If
        Catch ex As Exception
            Me.SetFormProperty("Update failed: " & ex.Message)
        End Try
        ' Reached on success and on failure, so the next timer tick re-enables the buttons.
        isUpdating = False
    End Sub

    ''' <summary>
    ''' Streams one URL to a file in 1 KB blocks with progress. Its status message names the head of
    ''' LstDownload, so that entry must be the file being fetched.
    ''' </summary>
    Private Sub DownloadFile(ByRef FileSource As String, ByRef FileDestination As String)

        'Estibalishing Connection
        Dim Bytes(1023) As Byte : Application.DoEvents() 'allow transfer
        Me.SetFormProperty("Requesting " & LstDownload.Items(0) & "...") 'send message
        Dim newFileRequest As WebRequest, newFileResponse As WebResponse
        Dim newFileStream As Stream
        'New WebRequest
        newFileRequest = WebRequest.Create(FileSource)

        newFileResponse = newFileRequest.GetResponse()
        Using newFileResponse
            newFileStream = newFileResponse.GetResponseStream()

            'Download File
            Me.SetFormProperty("Downloading " & Format((newFileResponse.ContentLength / 1024), "#0.00") & "KB", 0, Math.Max(newFileResponse.ContentLength, 0))
            Dim Counter As Integer = 0

            Using CreatedFileStream As Stream = File.Create(FileDestination)
                While (True)
                    Dim amount As Integer = newFileStream.Read(Bytes, 0, 1024)

                    If amount <= 0 Then Exit While
                    CreatedFileStream.Write(Bytes, 0, amount)
                    ' Counter counts whole blocks, so on a short last read it runs ahead of the
                    ' bytes written. The check below keeps Value under Maximum.
                    Counter += 1024

                    If Counter < ProgressBar1.Maximum Then
                        Me.SetFormProperty(, Counter)
                    End If
                    Application.DoEvents()
                End While
                newFileStream.Close()
                CreatedFileStream.Close()
            End Using
        End Using

        ' Resets the bar to 0 of 1 after each file.
        Me.SetFormProperty("Download Complete!", 0, 1)

    End Sub
    Private Sub makeDirectory(ByRef thePath As String)
        ' Errors from MkDir are ignored, such as when the folder already exists.
        On Error Resume Next
        MkDir(thePath)
    End Sub
    ''' <summary>
    ''' Works through LstDelete from its head. With On Error Resume Next a failed Kill does not stop
    ''' the loop, and the entry is still removed, so the loop always advances.
    ''' </summary>
    Private Sub DeleteFiles()
        On Error Resume Next
        If LstDelete.Items.Count = 0 Then
            Exit Sub
        End If
        Me.SetFormProperty("Deleting unused files...")
        Do Until LstDelete.Items.Count = 0
            Me.SetFormProperty("Deleting " & LstDelete.Items(0))
            Dim targetPath As String = Application.StartupPath & "\" & Replace(LstDelete.Items(0), "/", "\")
            ' Only paths that resolve inside the startup folder are deleted. "../x.dll" resolves
            ' outside, is skipped, and is still dropped from the queue.
            If IsInsideStartupPath(targetPath) Then Kill(targetPath)
            Me.SetFormProperty(, , , , , , True)
        Loop
        Me.SetFormProperty("Deletion complete!")
    End Sub
    Private Function IsInsideStartupPath(ByVal thePath As String) As Boolean
        Try
            ' The trailing separator stops a sibling folder whose name merely starts with the
            ' startup path from matching as a prefix.
            Dim basePath As String = Path.GetFullPath(Application.StartupPath).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            Return Path.GetFullPath(thePath).StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch
            ' A path that GetFullPath cannot resolve counts as outside.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Mirrors SetFormProperty's parameters so Invoke can call it again with the same arguments.
    ''' </summary>
    Private Delegate Sub FormPropertyDelegate(ByVal TxtReport_Text As String, ByVal ProgressBar1_Value As Integer,
    ByVal ProgressBar1_Maximum As Integer, ByVal LstDelete_Item As String, ByVal LstDownload_Item As String, _
     ByVal RemoveDownload As Boolean, ByVal RemoveDelete As Boolean)

    ''' <summary>
    ''' Single entry point for UI changes from the worker. Off the UI thread it re-enters itself
    ''' through Invoke, which waits until the UI thread has run it. -2 and Nothing mean leave
    ''' unchanged, and an empty string acts like Nothing because Len returns 0.
    ''' </summary>
    Private Sub SetFormProperty(Optional ByVal TxtReport_Text As String = Nothing,
    Optional ByVal ProgressBar1_Value As Integer = -2, _
    Optional ByVal ProgressBar1_Maximum As Integer = -2, Optional ByVal LstDelete_Item As String = Nothing, Optional ByVal LstDownload_Item As String = Nothing, _
    Optional ByVal RemoveDownload As Boolean = False, Optional ByVal RemoveDelete As Boolean = False)
        'safe thread lol

        If Me.InvokeRequired Then
            Dim d As New FormPropertyDelegate(AddressOf SetFormProperty)
            Me.Invoke(d, New Object() {TxtReport_Text, ProgressBar1_Value,
                   ProgressBar1_Maximum, LstDelete_Item, LstDownload_Item, RemoveDownload, RemoveDelete})
        Else
            If Len(TxtReport_Text) Then Me.WriteText(TxtReport_Text)
            If ProgressBar1_Value <> -2 Then Me.ProgressBar1.Value = ProgressBar1_Value
            If ProgressBar1_Maximum <> -2 Then Me.ProgressBar1.Maximum = ProgressBar1_Maximum
            If Len(LstDelete_Item) Then Me.LstDelete.Items.Add(LstDelete_Item)
            If Len(LstDownload_Item) Then Me.LstDownload.Items.Add(LstDownload_Item)

            ' Each flag pops the head of its queue, and on an empty queue it does nothing.
            If RemoveDownload = True Then
                If Not LstDownload.Items.Count = 0 Then
                    Me.LstDownload.Items.RemoveAt(0)
                End If
            End If

            If RemoveDelete = True Then
                If Not LstDelete.Items.Count = 0 Then
                    Me.LstDelete.Items.RemoveAt(0)
                End If
            End If

        End If
    End Sub

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' A missing Version key yields 100048. Lower values are raised to it, with a repair
        ' suggested.
        myVersion = Val(GetINI("Updater", "Version", "100048"))
        ' A missing eVersion gives Val of Nothing, which is 0.
        Dim ExpectedVersion As Integer = Val(GetINI("Updater", "eVersion"))
        Dim msg As String
        If myVersion < 100048 Then
            'old version
            msg = "Your version is not at expected value. It is suggested you use the 'Repair Files' option."
            myVersion = 100048 'assume
        Else
            msg = "Your version is: " & myVersion & ", expected version is: " & ExpectedVersion
        End If
        WriteText(msg)

    End Sub
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        ' Static keeps the flag across ticks, so each message is written once per change of state.
        Static hasShownClosedWarning As Boolean = False
        If isUpdating Then Exit Sub 'this is handled when we finish updating.
        Dim LiveAno As Boolean = False
        ' Searches all processes for a main window title equal to a fixed string, and while one is
        ' found all buttons stay off.
        For Each theProcess As Process In Process.GetProcesses
            If theProcess.MainWindowTitle = "AlphaNOmega_C" Then
                'running
                LiveAno = True
                Exit For
            End If
        Next
        If LiveAno = False Then
            Button1.Enabled = True
            Button2.Enabled = True
            Button3.Enabled = True
            If hasShownClosedWarning Then
                WriteText("you may now access update or repair.")
                hasShownClosedWarning = False
            End If

        Else
            Button1.Enabled = False
            Button2.Enabled = False
            Button3.Enabled = False
            If hasShownClosedWarning = False Then
                WriteText("Waiting for Alpha & Omega to close...")
                hasShownClosedWarning = True
            End If

        End If

    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        ' Hides the form, starts the executable in the startup folder minimized, then ends the
        ' updater.
        Me.Hide()
        Shell(Application.StartupPath & "\Alpha & Omega.exe", AppWinStyle.MinimizedFocus)
        End
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        ' Dropping the version just below the load-time floor makes every line numbered 100048 or
        ' higher count as newer, so repair fetches them again.
        myVersion = 100047
        BeginTransfers()


    End Sub
End Class
