Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Windows.Forms
Imports WindowsApplication1
Imports Xunit

' Runs Form1 as the program does, against the update server's stand-in (stubs/updates),
' which the README's test command starts. One class, so that the forms never run side by side.
' Application.StartupPath is the test host's folder: the files each test puts there are removed again.
Public Class Form1Tests
    Implements IDisposable

    Private ReadOnly InstallPath As String = Application.StartupPath

    Public Sub New()
        ' The constructor runs the same cleanup as Dispose, so each test starts without Text or
        ' data folders left behind by an earlier test or an aborted run.
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each theFolder As String In {"Text", "data"}
            ' The Exists check is needed because Directory.Delete throws on a missing folder. The
            ' True flag removes the folder's whole contents.
            If Directory.Exists(Path.Combine(InstallPath, theFolder)) Then Directory.Delete(Path.Combine(InstallPath, theFolder), True)
        Next
    End Sub

    Private Sub WriteFile(ByVal relativePath As String, ByVal text As String)
        Dim fullPath As String = Path.Combine(InstallPath, relativePath)
        ' Dispose removes the Text and data folders, so each write recreates the parent folders
        ' first. CreateDirectory does nothing if the folder is already there.
        Directory.CreateDirectory(Path.GetDirectoryName(fullPath))
        File.WriteAllText(fullPath, text)
    End Sub

    Private Shared Sub PumpUntil(ByVal condition As Func(Of Boolean))
        ' The 30-second deadline makes a stuck form fail the test with "timed out" instead of
        ' hanging the whole run.
        Dim deadline As DateTime = DateTime.Now.AddSeconds(30)
        Do Until condition()
            Assert.True(DateTime.Now < deadline, "timed out")
            ' The test thread owns the form, so Timer1's ticks and any other queued form work only
            ' run while this loop processes messages. The sleep keeps the wait from spinning.
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ' Shows the form and waits for Timer1 to enable the buttons.
    Private Shared Function StartForm() As Form1
        Dim theForm As New Form1
        theForm.Show()
        PumpUntil(Function() theForm.Button1.Enabled)
        Return theForm
    End Function

    Private Shared Sub ClickAndWait(ByVal theForm As Form1, ByVal theButton As Button)
        theButton.PerformClick()
        ' Button1 is used as the finished signal. The check that the click disabled it keeps the
        ' wait below from ending before the work has started.
        Assert.False(theForm.Button1.Enabled)
        PumpUntil(Function() theForm.Button1.Enabled)
    End Sub

    ''' <summary>
    ''' Each case gives the ini text to write, or Nothing to write none, plus a line the report must
    ''' contain. With no ini, the report is expected to show 100048 installed and 0 expected.
    ''' </summary>
    <Theory>
    <InlineData("[Updater]" & vbLf & "Version=100050" & vbLf & "eVersion=100052", "Your version is: 100050, expected version is: 100052")>
    <InlineData("[Updater]" & vbLf & "Version=100010", "It is suggested you use the 'Repair Files' option.")>
    <InlineData(Nothing, "Your version is: 100048, expected version is: 0")>
    Public Sub ReportsTheInstalledVersion(ByVal ini As String, ByVal expected As String)
        If ini IsNot Nothing Then WriteFile("Text/someChatConfig.ini", ini)
        Using theForm As Form1 = StartForm()
            Assert.Contains(expected, theForm.TxtReport.Text)
        End Using
    End Sub

    <Fact>
    Public Sub TimerEnablesTheButtonsWhileTheGameIsNotRunning()
        Using theForm As Form1 = StartForm()
            ' Uses non-short-circuit And, so both buttons are read and both must be enabled.
            Assert.True(theForm.Button2.Enabled And theForm.Button3.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub BeginUpdatingFetchesNewerFilesDeletesOldOnesAndThenIsUpToDate()
        ' Version 100049 is just below the 100050 that the report shows after updating. The file
        ' old.txt must be deleted by the update.
        WriteFile("Text/someChatConfig.ini", "[Updater]" & vbLf & "Version=100049")
        WriteFile("data/old.txt", "old")
        Using theForm As Form1 = StartForm()
            ClickAndWait(theForm, theForm.Button1)
            Assert.Contains("Update complete! Your version is now: 100050", theForm.TxtReport.Text)
            Assert.True(File.Exists(Path.Combine(InstallPath, "data", "units.txt")))
            ' maps.txt stays absent after updating from 100049, but the repair test gets it, so an
            ' update fetches only part of the files.
            Assert.False(File.Exists(Path.Combine(InstallPath, "data", "maps.txt")))
            Assert.False(File.Exists(Path.Combine(InstallPath, "data", "old.txt")))
            Assert.Equal(0, theForm.LstDownload.Items.Count + theForm.LstDelete.Items.Count)
            ' A second update with nothing left to fetch must report that the files are up to
            ' date.
            ClickAndWait(theForm, theForm.Button1)
            Assert.Contains("Your files are up to date.", theForm.TxtReport.Text)
        End Using
        ' A fresh form reading 100050 shows the update stored the new version in the ini.
        Using theForm As Form1 = StartForm()
            Assert.Contains("Your version is: 100050", theForm.TxtReport.Text)
        End Using
    End Sub

    <Fact>
    Public Sub RepairFilesFetchesEveryFile()
        ' The version is already current, yet repair must still fetch both files.
        WriteFile("Text/someChatConfig.ini", "[Updater]" & vbLf & "Version=100050")
        Using theForm As Form1 = StartForm()
            ClickAndWait(theForm, theForm.Button2)
            For Each theFile As String In {"data/maps.txt", "data/units.txt"}
                Assert.True(File.Exists(Path.Combine(InstallPath, theFile)), theFile)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub UnreachableServerIsReportedAndTheButtonsComeBack()
        Dim savedProxy As IWebProxy = WebRequest.DefaultWebProxy
        ' Routes requests that use the default proxy to a local port, so the update's downloads
        ' fail.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", 9)
        Try
            Using theForm As Form1 = StartForm()
                ClickAndWait(theForm, theForm.Button1)
                Assert.Contains("Update failed: ", theForm.TxtReport.Text)
            End Using
        Finally
            ' Restoring the proxy in Finally keeps later tests able to reach the server even if an
            ' assertion fails.
            WebRequest.DefaultWebProxy = savedProxy
        End Try
    End Sub
End Class
