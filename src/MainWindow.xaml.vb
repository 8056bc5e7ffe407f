Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports System.Windows.Threading

''' <summary>
''' MainWindow is a WPF media window that plays and saves online videos by running dl.exe to turn
''' the user's page URL into a direct media URL. It can also play local MP4 files. Button1 and
''' Button2 share one Process and the fields below, and Button1 streams the resolved URL into
''' MediaElement1 while Button2 saves it to disk. A trial counter under HKCU\SOFTWARE\SYSTEM_X
''' limits how many downloads Button2 allows. After media starts, a DispatcherTimer keeps the
''' elapsed-time label and seek slider in step with playback every three seconds. Other buttons set
''' speed, play or pause, check for updates, or open Window3.
''' </summary>
Public Class MainWindow

    ''' <summary>
    ''' Holds dl.exe's whole standard output, which the code uses as the direct media URL.
    ''' </summary>
    Dim output As String
    ''' <summary>
    ''' One Process instance is reused by both URL handlers, which rewrite its StartInfo before each
    ''' Start.
    ''' </summary>
    Dim process As New Process()
    Dim par As String
    ''' <summary>
    ''' Updates the position display; it starts only after new media is set, and Button1 stops it
    ''' before resolving a new URL.
    ''' </summary>
    Dim timer As New Windows.Threading.DispatcherTimer
    Dim video_url As String
    ''' <summary>
    ''' These elapsed-time fields are written by timer_Tick, and MediaOpened declares locals with
    ''' the same names for the total duration.
    ''' </summary>
    Dim totaltimestring As String
    Dim totaltime_hours As Int32
    Dim totaltime_min As Int32
    Dim totaltime_sec As Int32

    Public Function DownloadFile(ByRef URL As String, ByRef DestinationPath As String)
        ' The arguments are no user name or password, the built-in progress UI shown, a 3000 ms
        ' connection timeout, and overwrite of an existing file allowed, which fits because the
        ' save dialog has already confirmed the target path.
        My.Computer.Network.DownloadFile(URL, DestinationPath, Nothing, Nothing, True, 3000, True)
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        MediaElement1.Stop()
        Dim loading1 As New Window2
        loading1.Show()
        timer.Stop()
        video_url = TextBox1.Text
        ' Stripping every double quote and then wrapping the URL in quotes keeps it as one
        ' argument, so a URL with spaces or quotes can't split into extra switches.
        par = " -g """ + video_url.Replace("""", "") + """"
        process.StartInfo.UseShellExecute = False
        process.StartInfo.RedirectStandardOutput = True
        process.StartInfo.RedirectStandardError = False
        process.StartInfo.CreateNoWindow = True
        process.StartInfo.FileName = "dl.exe"
        process.StartInfo.Arguments = par
        process.StartInfo.WorkingDirectory = ""
        process.Start()
        ' Output is read to the end before WaitForExit, because waiting first could block if the
        ' child fills the redirected pipe.
        output = process.StandardOutput.ReadToEnd()
        process.WaitForExit()
        Try


            loading1.Close()
            ' New Uri throws if dl.exe printed nothing or a non-URI, and the Catch then shows the
            ' network/URL message.
            MediaElement1.Source = New Uri(output)
            MediaElement1.Play()
            timer.Interval = New TimeSpan(0, 0, 0, 3, 0)
            ' Removing the handler before adding it keeps one Tick subscription however many times
            ' media is loaded.
            RemoveHandler timer.Tick, AddressOf timer_Tick
            AddHandler timer.Tick, AddressOf timer_Tick
            timer.Start()
        Catch ex As Exception
            MessageBox.Show("Check your network connection or URL entered.")
        End Try

    End Sub

    Private Sub timer_Tick(ByVal Sender As Object, ByVal e As EventArgs)
        ' Hours come from the truncated TotalHours, so times past a day still show, e.g. a
        ' position of 1:05:09 gives TotalHours 1.0858, Int 1, and "01:05:09".
        totaltime_hours = Int(MediaElement1.Position.TotalHours)
        totaltime_min = MediaElement1.Position.Minutes
        totaltime_sec = MediaElement1.Position.Seconds
        totaltimestring = totaltime_hours.ToString("00") & ":" & totaltime_min.ToString("00") & ":" & totaltime_sec.ToString("00")
        elapsedtimelabel.Content = totaltimestring
        ' The handler is detached while the slider is moved in code, because otherwise
        ' Slider1_ValueChanged would seek the media to where it already is.
        RemoveHandler Slider1.ValueChanged, AddressOf Slider1_ValueChanged
        Slider1.Value = MediaElement1.Position.TotalMilliseconds
        AddHandler Slider1.ValueChanged, AddressOf Slider1_ValueChanged
    End Sub

    Private Sub Window1_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim screenHeight As Double
        Dim screenWidth As Double
        screenHeight = System.Windows.SystemParameters.WorkArea.Height
        screenWidth = System.Windows.SystemParameters.WorkArea.Width

        ' The window is centred in the work area, e.g. a 1920x1040 area and an 800x600 window give
        ' Left 560 and Top 220.
        Me.Top = (screenHeight - Me.Height) / 2
        Me.Left = (screenWidth - Me.Width) / 2


    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button5.Click
        ' SpeedRatio multiplies the playback rate, so 0.5 plays at half speed, and the buttons
        ' below set other fixed rates.
        MediaElement1.SpeedRatio = 0.5
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button6.Click
        MediaElement1.SpeedRatio = 1
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button7.Click
        MediaElement1.SpeedRatio = 1.5
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button8.Click
        MediaElement1.SpeedRatio = 1.75
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button9.Click
        MediaElement1.SpeedRatio = 2
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button10.Click
        MediaElement1.SpeedRatio = 3
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button3.Click
        MediaElement1.Play()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button4.Click
        MediaElement1.Pause()
    End Sub

    Private Sub Slider1_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Double)) Handles Slider1.ValueChanged
        ' The slider's unit is milliseconds, matching Maximum from MediaOpened, so dragging to
        ' 30000 seeks to 0:30.
        MediaElement1.Position = TimeSpan.FromMilliseconds(e.NewValue)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button2.Click
        Dim regkey1 As Microsoft.Win32.RegistryKey
        ' Opened writable because the else branch writes back the incremented counter.
        regkey1 = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\SYSTEM_X", True)
        If regkey1 Is Nothing Then
            ' When the key is missing, this click only creates it with Runtime "0" and returns
            ' without downloading.
            My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\\SYSTEM_X")
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\SYSTEM_X", "Runtime", "0")
        Else
            Dim value As Object
            value = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\SYSTEM_X", _
                                                  "Runtime", Nothing)
            ' With the limit at five, a counter of 5 or more stops here before dl.exe runs.
            If value >= 5 Then
                MessageBox.Show("You have exceeded the maximum number of downloads in trial version. This Copy of software is not Licensed ! Please contact sales@videotool.example or use Installer in order to register the product.", "Unregistered copy", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If

            Dim loading1 As New Window2
            loading1.Show()
            video_url = TextBox1.Text
            par = " -g """ + video_url.Replace("""", "") + """"
            process.StartInfo.UseShellExecute = False
            process.StartInfo.RedirectStandardOutput = True
            process.StartInfo.RedirectStandardError = False
            process.StartInfo.CreateNoWindow = True
            process.StartInfo.FileName = "dl.exe"
            process.StartInfo.Arguments = par
            process.StartInfo.WorkingDirectory = ""
            process.Start()
            output = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            ' An empty output means dl.exe resolved nothing, so no save dialog is shown.
            If output = "" Then
                loading1.Close()

                MessageBox.Show("Check your network connection or URL entered.")
            Else
                loading1.Close()
                Dim dlg As New Microsoft.Win32.SaveFileDialog()

                dlg.Filter = "MP4 Files (.mp4)|*.mp4"
                Dim result As Boolean? = dlg.ShowDialog()

                Dim filename As String
                If result = True Then
                    filename = dlg.FileName
                    Try
                        ' Downloads the resolved media URL, not the page URL the user typed, to
                        ' the chosen path.
                        DownloadFile(output, filename)

                    Catch ex As Exception
                        MessageBox.Show("Invalid URL to the program.!")
                    End Try
                End If
            End If

            ' The counter rises on every pass past the limit check, even when resolution fails or
            ' the dialog is cancelled.
            value = value + 1
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\SYSTEM_X", _
                                          "Runtime", value)
        End If

    End Sub

    Private Sub MediaElement1_MediaOpened(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MediaElement1.MediaOpened
        ' Slider1 spans the whole duration in milliseconds, e.g. a 90-second clip gives Maximum
        ' 90000.
        Slider1.Maximum = MediaElement1.NaturalDuration.TimeSpan.TotalMilliseconds
        Slider1.Value = 0
        Dim totaltime_hours As Int32
        Dim totaltime_min As Int32
        Dim totaltime_sec As Int32
        Dim totaltimestring As String

        ' Uses the same hh:mm:ss format as timer_Tick, but from NaturalDuration, for the
        ' total-length label.
        totaltime_hours = Int(MediaElement1.NaturalDuration.TimeSpan.TotalHours)
        totaltime_min = MediaElement1.NaturalDuration.TimeSpan.Minutes
        totaltime_sec = MediaElement1.NaturalDuration.TimeSpan.Seconds
        totaltimestring = totaltime_hours.ToString("00") & ":" & totaltime_min.ToString("00") & ":" & totaltime_sec.ToString("00")
        totaltimelabel.Content = totaltimestring
    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button11.Click
        MediaElement1.SpeedRatio = 0.75
    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button12.Click
        MediaElement1.SpeedRatio = 1.25
    End Sub

    Private Sub Slider2_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Double)) Handles Slider2.ValueChanged
        ' MediaElement volume runs from 0 to 1, so Slider2's range decides how much of that span
        ' the user can reach.
        MediaElement1.Volume = Slider2.Value
    End Sub

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button13.Click
        Dim file_dialog As New Microsoft.Win32.OpenFileDialog()
        file_dialog.Filter = "MP4 Files (.mp4)|*.mp4"
        Dim result As Boolean? = file_dialog.ShowDialog()

        Dim vid_filename As String
        If result = True Then
            vid_filename = file_dialog.FileName
            Try
                ' A full local path becomes a file URI, and the timer then starts as it does for
                ' streamed media.
                MediaElement1.Source = New Uri(vid_filename)
                MediaElement1.Play()
                timer.Interval = New TimeSpan(0, 0, 0, 3, 0)
                RemoveHandler timer.Tick, AddressOf timer_Tick
                AddHandler timer.Tick, AddressOf timer_Tick
                timer.Start()

            Catch ex As Exception
                MessageBox.Show("Invalid file.!")
            End Try
        End If
    End Sub
    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button14.Click

        Dim currentver As Integer
        Dim asm As Assembly = Assembly.GetEntryAssembly()
        Dim asmname As AssemblyName = asm.GetName()
        Dim ver As Version = asmname.Version
        ' Only the minor part of the running assembly's version is compared, e.g. version 1.3
        ' gives 3.
        Dim subver As Integer = ver.Minor
        Try
            Dim Request As HttpWebRequest = HttpWebRequest.Create("https://www.videotool.example/vimeo/currentversion.txt")
            Using Response As HttpWebResponse = Request.GetResponse
                Using sr As New StreamReader(Response.GetResponseStream)
                    ' The response body must be a bare integer, and any network or conversion
                    ' failure ends in the catch below.
                    currentver = sr.ReadToEnd()
                End Using
            End Using
        Catch ex As System.Exception
            MessageBox.Show("No Network Available !")
            Exit Sub

        End Try
        ' A remote value of 4 against a local minor of 3 offers the installer download, and an
        ' equal or lower value reports the latest version.
        If currentver > subver Then
            MessageBox.Show("Newer version available")

            Dim save_dialog As New Microsoft.Win32.SaveFileDialog()
            save_dialog.Filter = "Exe Files (.exe)|*.exe"
            Dim result As Boolean? = save_dialog.ShowDialog()

            Dim filename As String
            If result = True Then
                filename = save_dialog.FileName

                Try
                    ' Reuses DownloadFile, so the installer shows progress and overwrites the
                    ' chosen file.
                    DownloadFile("https://www.videotool.example/vimeo/setup.exe", filename)

                Catch ex As Exception
                    MessageBox.Show("Download Interrrupted !")
                End Try
            End If
        Else
            MessageBox.Show("You are using latest version !")
        End If

    End Sub

    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button15.Click

        Dim about As New Window3
        ' Show keeps the about window modeless, so the player stays usable while it is open.
        about.Show()


    End Sub
End Class
