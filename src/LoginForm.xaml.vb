Imports System.ComponentModel
Imports System.Threading
Imports System.IO
Imports System.Net
Imports System.Windows
Imports System.Windows.Input


Partial Public Class LoginForm

    ''' <summary>
    ''' Fs, sw and sr are shared by saveconfig, the Loaded handler and cmdlogin_Click. Each of those
    ''' methods assigns and closes them itself, so no method should assume they point at an open
    ''' stream.
    ''' </summary>
    Dim Fs As FileStream
    Dim sw As StreamWriter
    Dim sr As StreamReader
    ''' <summary>
    ''' This folder holds config.Dat and user.Dat, and the Loaded handler creates it before
    ''' saveconfig writes there. BackgroundWorker1_DoWork and deletefile spell the same folder as
    ''' literals, so changing this field alone does not move those files.
    ''' </summary>
    Dim Path As String = "C:\MKN_TV"
    ''' <summary>
    ''' New creates it with a one-second interval. It is started only after a successful login, and
    ''' its first tick closes this form and shows MainWindow.
    ''' </summary>
    Dim timer As System.Windows.Threading.DispatcherTimer
    Dim apiClient As API = New API()
    ''' <summary>
    ''' checkupdate replaces this with the result of apiClient.update(). splitfile, cmdYes1_Click
    ''' and cmdOk_Click then read Linkdownload and Downloadpage from that object.
    ''' </summary>
    Dim up As clsupdate = New clsupdate()
    ''' <summary>
    ''' This is untyped. checkupdate sets it to a Uri built from up.Linkdownload, and the download
    ''' worker passes it to WebRequest.Create. It stays Nothing when no update link was returned, so
    ''' the worker must only run after checkupdate has found one.
    ''' </summary>
    Dim downloadUri
    
       
    ''' <summary>
    ''' Worker 1 performs the update download off the UI thread. Neither worker sets
    ''' WorkerSupportsCancellation, so CancellationPending in the download loop stays False.
    ''' </summary>
    Private WithEvents BackgroundWorker1 As BackgroundWorker
    Private WithEvents BackgroundWorker2 As BackgroundWorker
    ''' <summary>
    ''' The worker uses both delegates to marshal calls to DownloadComplete and ChangeTexts through
    ''' Dispatcher.Invoke, because those methods touch WPF controls owned by the UI thread.
    ''' </summary>
    Delegate Sub DownloadCompleteSafe(cancelled As Boolean)
    Delegate Sub ChangeTextsSafe(length As Long, position As Long, percent As Long, speed As Double)

   
    ''' <summary>
    ''' This holds only a file name, not a full path. splitfile takes it from the last segment of
    ''' the download link, and the worker appends it to the folder when it creates the output file.
    ''' </summary>
    Dim whereToSave As String = ""
    ''' <summary>
    ''' This is the optional-update layout. cmdYes starts the in-app download, and cmdNo1 returns to
    ''' the login grid.
    ''' </summary>
    Public Sub showUnforceUpdate()
        cmdNo1.Visibility = Windows.Visibility.Visible
        cmdYes1.Visibility = Windows.Visibility.Hidden
        cmdNo.Visibility = Windows.Visibility.Hidden
        cmdYes.Visibility = Windows.Visibility.Visible
        cmdOk.Visibility = Windows.Visibility.Hidden
        cmdClose1.Visibility = Windows.Visibility.Hidden
    End Sub
    ''' <summary>
    ''' This is the forced-update layout. cmdNo is wired to cmdclose_Click, so declining closes the
    ''' form instead of continuing to the login grid.
    ''' </summary>
    Public Sub showforceUpdate()
        cmdNo1.Visibility = Windows.Visibility.Hidden
        cmdYes1.Visibility = Windows.Visibility.Hidden
        cmdNo.Visibility = Windows.Visibility.Visible
        cmdYes.Visibility = Windows.Visibility.Visible
        cmdOk.Visibility = Windows.Visibility.Hidden
        cmdClose1.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' This layout is used when the update check reports Status True. cmdOk opens the download page
    ''' and closes the form, and cmdClose1 only closes it.
    ''' </summary>
    Public Sub showillegal()
        cmdNo1.Visibility = Windows.Visibility.Hidden
        cmdYes1.Visibility = Windows.Visibility.Hidden
        cmdNo.Visibility = Windows.Visibility.Hidden
        cmdYes.Visibility = Windows.Visibility.Hidden
        cmdOk.Visibility = Windows.Visibility.Visible
        cmdClose1.Visibility = Windows.Visibility.Visible
    End Sub
    ''' <summary>
    ''' Queries the server and, when an update link exists, swaps the login grid for the message
    ''' grid with buttons chosen by ForceUpdate. Any exception, including a failed request, is
    ''' swallowed, so the form stays on the login grid.
    ''' </summary>
    Public Sub checkupdate()
        Try
            up = apiClient.update()
            If up.Status = False Then
                ' An empty link means there is nothing to download, so the login grid stays
                ' visible.
                If up.Linkdownload = "" Then
                    Exit Sub
                End If
                ' A malformed link throws UriFormatException here, and the empty Catch below
                ' absorbs it, leaving the login grid shown.
                downloadUri = New Uri(up.Linkdownload)
                ' This fills whereToSave and Label5 before the message grid appears, so both are
                ' ready before cmdYes can start the download.
                splitfile()
                ' A ForceUpdate of 0 offers an optional update. Any other value forces the update.
                If up.ForceUpdate = 0 Then
                    showMessage()
                    showUnforceUpdate()
                    Me.LbMessage.Text = up.Message
                    changeIcon(imgIcon, "Images/info.png")
                Else
                    showMessage()
                    showforceUpdate()
                    Me.LbMessage.Text = up.Message
                    changeIcon(imgIcon, "Images/messagebox_critical.png")
                End If
            ElseIf up.Status = True Then
                showMessage()
                showillegal()
                Me.LbMessage.Text = up.Message
                changeIcon(imgIcon, "Images/messagebox_critical.png")
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Opens the registration page in the default browser through the shell, and only after the
    ''' connectivity check passes.
    ''' </summary>
    Private Sub cmdregister_Click(sender As Object, e As RoutedEventArgs) Handles cmdregister.Click

        If InternetConnectionCheck.IsInternetConnected() = False Then
            MsgBox("Your Connection is down!" & vbNewLine & "Please, check your connection and try again!", MsgBoxStyle.Critical, "TeltaTec")
        Else
            Dim url As String = "http://tvservice.example/register/desktop"
            System.Diagnostics.Process.Start(url)
        End If
    End Sub
    ''' <summary>
    ''' Lets the user drag the window by any area that does not handle the click. DragMove throws
    ''' InvalidOperationException when the left button is no longer down, and the empty Catch
    ''' absorbs that.
    ''' </summary>
    Protected Overrides Sub OnMouseLeftButtonDown(e As System.Windows.Input.MouseButtonEventArgs)
        Try
            MyBase.OnMouseLeftButtonDown(e)
            Me.DragMove()
        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' cmdNo is bound here as well, so declining a forced update closes the login window.
    ''' </summary>
    Private Sub cmdclose_Click(sender As Object, e As RoutedEventArgs) Handles cmdclose.Click, cmdClose1.Click, cmdNo.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Module_Public.closesignal is set outside this class. While it is True, the form closes each
    ''' time it is activated.
    ''' </summary>
    Private Sub LoginForm_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        If Module_Public.closesignal Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Stops the timer so that a pending tick cannot open MainWindow after this form has closed.
    ''' </summary>
    Private Sub LoginForm_Closed(sender As Object, e As System.EventArgs) Handles Me.Closed
        timer.Stop()
    End Sub
    ''' <summary>
    ''' Refreshes the IP values through apiClient.saveIP, then writes publicIP, https and http to
    ''' config.Dat as three lines. Each line is the ToBase64 form of the value's UTF-8 bytes
    ''' followed by a fixed five-character suffix.
    ''' </summary>
    Public Sub saveconfig()
        apiClient.saveIP()
        Try
            ' These assignments overwrite the shared publicIP, https and http values with their
            ' encoded form. Code that reads them after saveconfig sees the encoded strings, and a
            ' second call would encode them again.
            publicIP = ToBase64(System.Text.Encoding.UTF8.GetBytes(publicIP)) + "ABqy1"
            https = ToBase64(System.Text.Encoding.UTF8.GetBytes(https)) + "AZyy1"
            http = ToBase64(System.Text.Encoding.UTF8.GetBytes(http)) + "aqP23"

            ' Both branches below open the file with FileMode.Create, which creates it or
            ' truncates an existing one. As a result, the previous three lines are replaced on
            ' every call.
            If Not System.IO.File.Exists(Path & "\config.Dat") Then
                Fs = New FileStream(Path & "\config.Dat", FileMode.Create)
                Fs.Close()
            End If
            If Dir(Path & "\config.Dat", FileAttribute.Normal) = "" Then
                Fs = New FileStream(Path & "\config.Dat", FileMode.Create)
            ElseIf Dir(Path & "\config.Dat", FileAttribute.Normal) <> "" Then
                Fs = New FileStream(Path & "\config.Dat", FileMode.Create)
            End If
            
            sw = New StreamWriter(Fs)
            sw.WriteLine(publicIP)
            sw.WriteLine(https)
            sw.WriteLine(http)
            sw.Close()
            Fs.Close()

        Catch ex As Exception
            Exit Sub
        End Try
        
    End Sub

    ''' <summary>
    ''' The startup order is: ping, fetch the key, clear old update files, check for an update, then
    ''' create the folder, save the config and prefill remembered credentials.
    ''' </summary>
    Private Sub LoginForm_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
     
        txtusn.BorderThickness = New Thickness(0, 0, 0, 0)
        txtusp.BorderThickness = New Thickness(0, 0, 0, 0)

        ' pingDNS and Apkey are shared values declared outside this class. They are filled here,
        ' before any login or update request is made.
        pingDNS = pingDomain()

        Apkey = apiClient.Getkey()

        ' Runs before checkupdate so that leftovers from an earlier update are removed before a
        ' new one can be downloaded.
        deletefile()
        checkupdate()


        Try
            If Not System.IO.Directory.Exists(Path) Then
                System.IO.Directory.CreateDirectory(Path)
            End If

            saveconfig()

            ' Makes sure user.Dat exists so that the read below can open it with FileMode.Open.
            If Not System.IO.File.Exists(Path & "\user.Dat") Then
                Fs = New FileStream(Path & "\user.Dat", FileMode.Create)
                Fs.Close()
            End If
            If Dir(Path & "\user.Dat", FileAttribute.Normal) <> "" Then
                Fs = New FileStream(Path & "\user.Dat", FileMode.Open)
                sr = New StreamReader(Fs)
                ' i starts at 0, and each line read grows arr by one through ReDim Preserve. arr
                ' therefore ends with exactly as many elements as the file has lines.
                Dim i As Integer

                Dim arr() As String
                While sr.EndOfStream = False
                    ReDim Preserve arr(i)
                    arr(i) = sr.ReadLine
                    i += 1
                End While

                sr.Close()
                Fs.Close()

                ' With an empty file the loop never runs and arr stays Nothing, so arr(0) throws
                ' and the Catch exits. A file with a single non-empty line fails at arr(1) in the
                ' same way. In both cases the method ends before the focus step.
                If Not arr(0) = "" Then
                    chkremember.IsChecked = True
                    ' Each stored line is the encoded value plus a five-character suffix, and Left
                    ' with Len minus 5 strips that suffix. For example, a 13-character line yields
                    ' its first 8 characters, which FromBase64 turns back into bytes that are read
                    ' as UTF-8.
                    Dim strUsername As String = Strings.Left(arr(0), Len(arr(0)) - 5)
                    Dim strPassword As String = Strings.Left(arr(1), Len(arr(1)) - 5)
                    txtusn.Text = System.Text.Encoding.UTF8.GetString(FromBase64(strUsername))
                    txtusp.Password = System.Text.Encoding.UTF8.GetString(FromBase64(strPassword))
                End If
            End If

            ' When both fields are prefilled, focus moves straight to the login button.
            If txtusn.Text <> "" And txtusp.Password <> "" Then
                Me.cmdlogin.Focus()
            End If

        Catch ex As Exception
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Validates the input, asks the server through GetUserAuthrize, then on success updates
    ''' user.Dat according to the remember checkbox and starts the timer that switches to
    ''' MainWindow.
    ''' </summary>
    Private Sub cmdlogin_Click(sender As Object, e As RoutedEventArgs) Handles cmdlogin.Click
        Dim getuser As User = New User()
        ' Every exit path below restores the login grid with showform. A successful login is the
        ' exception: it leaves the loading grid visible until the timer ticks.
        showloading()
        If InternetConnectionCheck.IsInternetConnected() = False Then
            showform()
            MsgBox("Your Connection is down!" & vbNewLine & "Please, check your connection and try again!", MsgBoxStyle.Critical, "TeltaTec")
            Exit Sub
        End If
        ' usrname is a shared value declared outside this class. It is set before validation, so
        ' it holds the typed name even when validation or the request fails.
        usrname = txtusn.Text


        If txtusn.Text = "" Then
            showform()
            MsgBox("Please, fill your Username!", MsgBoxStyle.Critical, "TeltaTec")
            txtusn.Focus()
            Exit Sub
        ElseIf txtusp.Password = "" Then
            showform()
            MsgBox("Please, fill your password", MsgBoxStyle.Critical, "TeltaTec")
            txtusp.Focus()
            Exit Sub
        End If

        ' The name and password are sent as typed. The encoding below affects only what is stored
        ' in user.Dat.
        getuser = apiClient.GetUserAuthrize(txtusn.Text, txtusp.Password.ToString)


        ' These encoded forms are written to user.Dat. The Loaded handler reverses them by
        ' dropping the five-character suffix and calling FromBase64.
        Dim searchUsername As String = txtusn.Text
        Dim searchPassword As String = txtusp.Password.ToString
        searchUsername = ToBase64(System.Text.Encoding.UTF8.GetBytes(searchUsername))
        searchPassword = ToBase64(System.Text.Encoding.UTF8.GetBytes(searchPassword))

        If getuser.IsAuthorize = True Then
            If Me.chkremember.IsChecked = True Then
                Try
                    ' Both branches open the file with FileMode.Create, so any earlier credentials
                    ' are replaced by the two new lines.
                    If Dir(Path & "\user.Dat", FileAttribute.Normal) = "" Then
                        Fs = New FileStream(Path & "\user.Dat", FileMode.Create)
                    ElseIf Dir(Path & "\user.Dat", FileAttribute.Normal) <> "" Then
                        Fs = New FileStream(Path & "\user.Dat", FileMode.Create)
                    End If
                    sw = New StreamWriter(Fs)
                    sw.WriteLine(searchUsername + "AZyy1")
                    sw.WriteLine(searchPassword + "aqP23")
                    sw.Close()
                    Fs.Close()
                Catch ex As Exception
                End Try

            Else
                ' When remember is unchecked, the file is overwritten with two empty lines. The
                ' Loaded handler then reads arr(0) as "" and skips prefilling.
                Try
                    If Dir(Path & "\user.Dat", FileAttribute.Normal) <> "" Then
                        Fs = New FileStream(Path & "\user.Dat", FileMode.Create)
                    End If
                    sw = New StreamWriter(Fs)
                    sw.WriteLine("")
                    sw.WriteLine("")
                    sw.Close()
                    Fs.Close()
                Catch ex As Exception
                End Try

             
            End If

            ' The login succeeded. The timer's first tick, about one second later, closes this
            ' form and opens MainWindow.
            timer.Start()
        Else
            ' Failed authorization clears both fields and returns focus to the username box so the
            ' user can retype.
            showform()
            txtusn.Clear()
            txtusp.Clear()
            txtusn.Focus()
            MsgBox("Invalid UserName or Password !", MsgBoxStyle.Critical, "TeltaTec")

        End If


    End Sub

    ''' <summary>
    ''' Opens the password-reset page in the browser, but only when the connection check passes.
    ''' </summary>
    Private Sub cmdforget_Click(sender As Object, e As RoutedEventArgs) Handles cmdforget.Click
        If InternetConnectionCheck.IsInternetConnected() = False Then
            MsgBox("Your Connection is down!" & vbNewLine & "Please, check your connection and try again!", MsgBoxStyle.Critical, "TeltaTec")
            Exit Sub
        End If
        Dim url As String = "http://tvservice.example/forgot-password"
        System.Diagnostics.Process.Start(url)
    End Sub


    ''' <summary>
    ''' The four grids work as one view. Each show method makes exactly one of gmain, gloding,
    ''' gdownload and gMessage visible and hides the other three.
    ''' </summary>
    Public Sub showform()

        gmain.Visibility = Windows.Visibility.Visible
        gloding.Visibility = Windows.Visibility.Hidden
        gdownload.Visibility = Windows.Visibility.Hidden
        gMessage.Visibility = Windows.Visibility.Hidden
    End Sub
    Public Sub showloading()
        gmain.Visibility = Windows.Visibility.Hidden
        gloding.Visibility = Windows.Visibility.Visible
        gdownload.Visibility = Windows.Visibility.Hidden
        gMessage.Visibility = Windows.Visibility.Hidden
    End Sub
    Public Sub showdownload()
        gmain.Visibility = Windows.Visibility.Hidden
        gloding.Visibility = Windows.Visibility.Hidden
        gdownload.Visibility = Windows.Visibility.Visible
        gMessage.Visibility = Windows.Visibility.Hidden
    End Sub
    Public Sub showMessage()
        gmain.Visibility = Windows.Visibility.Hidden
        gloding.Visibility = Windows.Visibility.Hidden
        gdownload.Visibility = Windows.Visibility.Hidden
        gMessage.Visibility = Windows.Visibility.Visible
    End Sub


#Region "New INIT update"
    ''' <summary>
    ''' The timer must exist before the form can close, because the Closed handler stops it
    ''' unconditionally. Creating it here, right after InitializeComponent, guarantees that.
    ''' </summary>
    Sub New()
        Me.InitializeComponent()
        timer = New System.Windows.Threading.DispatcherTimer
        timer.Interval = TimeSpan.FromSeconds(1)
        AddHandler timer.Tick, AddressOf timer_Tick
        Me.BackgroundWorker1 = New BackgroundWorker
        Me.BackgroundWorker2 = New BackgroundWorker
    End Sub
    ''' <summary>
    ''' Runs on the UI thread each second once the timer is started. A MainWindow is constructed on
    ''' every tick, but it is shown only while this form is still loaded. Closing the form triggers
    ''' the Closed handler, which stops the timer.
    ''' </summary>
    Sub timer_Tick(sender As Object, e As EventArgs)
        Dim objMainWindows = New MainWindow()
        If Me.IsLoaded Then
            Me.Close()
            objMainWindows.Show()
        End If
    End Sub
    ''' <summary>
    ''' Takes the text after the last '/' in the link. For example, "a/b/setup.exe" splits into
    ''' three parts, and whereToSave becomes "setup.exe". A link ending in '/' gives an empty last
    ''' part and an empty name.
    ''' </summary>
    Public Sub splitfile()
        Dim arr As String() = Split(up.Linkdownload, "/")
        whereToSave = System.IO.Path.GetFileName(arr(arr.Count - 1))
        Label5.Content = "File Name: " + whereToSave
        

    End Sub

    ''' <summary>
    ''' Removes a temp folder and an installer file left in the program folder by an earlier update.
    ''' Any failure ends the method silently so that startup continues.
    ''' </summary>
    Public Sub deletefile()
        Try
            Dim tempDir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "TeltaTec_1_3")

            If My.Computer.FileSystem.DirectoryExists(tempDir) = True Then
                My.Computer.FileSystem.DeleteDirectory(tempDir, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If

            If My.Computer.FileSystem.FileExists("C:\MKN_TV\TeltaTec_1_3.exe") = True Then
                My.Computer.FileSystem.DeleteFile("C:\MKN_TV\TeltaTec_1_3.exe")
            End If
            
        Catch ex As Exception
            Exit Sub
        End Try
        
    End Sub
    


    ''' <summary>
    ''' Runs on the UI thread through Dispatcher.Invoke. After a cancellation it shows a message and
    ''' resets the progress bar and labels for another try. After success it starts the uninstaller
    ''' executable by its bare file name, closes the form, and End terminates the whole application,
    ''' so the reset lines are never reached.
    ''' </summary>
    Public Sub DownloadComplete(cancelled As Boolean)
        Try
            If cancelled = True Then
                Label4.Content = "Cancelled"
                MessageBox.Show("Download aborted", "Aborted", MessageBoxButton.OK, MessageBoxImage.Information)
            Else
                Label4.Content = "Successfully downloaded"

                Dim yourProcess As New System.Diagnostics.Process
                yourProcess.StartInfo.FileName = "Uninstallteltatec.exe"
                yourProcess.Start()

                Me.Close()

                End
            End If

            ProgressBar1.Value = 0
            Label3.Content = "File size: "
            Label2.Content = "Download speed: "
            Label4.Content = ""
        Catch ex As Exception
            Exit Sub
        End Try
        
    End Sub

    ''' <summary>
    ''' Converts bytes to megabytes rounded to two places. For example, a length of 5,242,880 gives
    ''' 5 MB, and a position of 1,048,576 gives 1 MB. Label4 shows ProgressBar1.Value before this
    ''' call updates it, so the percentage shown lags one call behind the percent argument.
    ''' </summary>
    Public Sub ChangeTexts(length As Long, position As Long, percent As Long, speed As Double)
        Try
            Label3.Content = "File Size: " & Math.Round(length / 1024 / 1024, 2) & " MB"
            Label4.Content = "Downloaded " & Math.Round(position / 1024 / 1024, 2) & " MB" & " of " & Math.Round(length / 1024 / 1024, 2) & "MB" & " (" & ProgressBar1.Value & "%)"
            Dim cutLength As Integer
            ' A speed of -1 is the worker's marker for "no measurement yet", which covers the
            ' first 50 chunks.
            If speed = -1 Then
                Label2.Content = "Speed: calculating..."
            Else
                ' The rounded KB/s value is converted to text and its last five characters are
                ' dropped before it is shown.
                cutLength = Len(Math.Round(speed / 1024, 2)) - 5
                Label2.Content = "Speed: " & Strings.Left(Math.Round(speed / 1024, 2), cutLength) & " KB/s"
            End If

            ProgressBar1.Value = percent
        Catch ex As Exception
            Exit Sub
        End Try

    End Sub

#End Region

    Private Sub BackgroundWorker2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        Dim objMainWindows = New MainWindow()
        objMainWindows.Show()
        If objMainWindows.IsLoaded Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Streams the download in 4096-byte chunks into the program folder and reports progress
    ''' through Dispatcher.Invoke after every read. Every exit path ends in DownloadComplete: True
    ''' after a request failure, cancellation or exception, and False after a finished download.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork


        Dim rs As HttpWebResponse = Nothing
        Dim outFile As FileStream = Nothing
        Try
            Dim rq As HttpWebRequest

            Try
                rq = WebRequest.Create(downloadUri)
                rs = rq.GetResponse
            Catch ex As Exception
                MessageBox.Show("An error occurred while downloading file. Possibe causes:" & vbNewLine & _
                "1) File doesn't exist" & vbNewLine & "2) Remote server error", "Error", MessageBoxButton.OK, MessageBoxImage.Error)


                Dim onComplete As DownloadCompleteSafe = New DownloadCompleteSafe(AddressOf DownloadComplete)
                Me.Dispatcher.Invoke(onComplete, True)
                Exit Sub
            End Try

            ' With a ContentLength of 0, the percentage division gives Infinity, and converting
            ' that to Short throws. The outer Catch then reports the download as cancelled.
            Dim total_size As Long = rs.ContentLength

            Dim textUpdater As ChangeTextsSafe = New ChangeTextsSafe(AddressOf ChangeTexts)
            ' The first update shows the total size with nothing downloaded yet.
            Me.Dispatcher.Invoke(textUpdater, total_size, 0, 0, 0)

            outFile = New FileStream("C:\MKN_TV\" & whereToSave, FileMode.Create)
            Dim read As Long
            Dim stpw As Stopwatch = New Stopwatch
            Dim last_point As Long
            Dim percentage As Short
            Dim speed As Double = -1
            Dim current As Long
            Dim speed_counter As Long
            While Not BackgroundWorker1.CancellationPending
                stpw.Start()
                Dim bytes(4095) As Byte
                ' Read returns 0 only at the end of the stream. A short read simply writes fewer
                ' bytes.
                read = (rs.GetResponseStream).Read(bytes, 0, bytes.Length)
                current += read

                ' The percentage is computed from the bytes received so far. For example, a total
                ' of 2,000,000 bytes with 500,000 received gives 25.
                percentage = ((current * 100)) / total_size
                ' Progress is reported before the end-of-stream check, so the last call shows the
                ' full byte count.
                Me.Dispatcher.Invoke(textUpdater, total_size, current, percentage, speed)

                If read = 0 Then
                    Exit While
                End If

                outFile.Write(bytes, 0, read)
                stpw.Stop()

                speed_counter += 1
                ' The stopwatch runs only around each read and write. Every 50 chunks (at most
                ' 204,800 bytes), the speed is the bytes received since last_point divided by the
                ' elapsed seconds. For example, 204,800 bytes in 0.4 s gives 512,000 bytes per
                ' second.
                If speed_counter >= 50 Then
                    speed = (current - last_point) / (stpw.ElapsedMilliseconds / 1000)
                    last_point = current
                    stpw.Reset()
                    speed_counter = 0
                End If
            End While

            ' Both streams are closed before DownloadComplete runs, because on success that method
            ' starts another process and ends this one.
            rs.GetResponseStream.Close()
            outFile.Close()

            If BackgroundWorker1.CancellationPending = True Then
                System.IO.File.Delete(whereToSave)

                Dim onComplete As DownloadCompleteSafe = New DownloadCompleteSafe(AddressOf DownloadComplete)
                Me.Dispatcher.Invoke(onComplete, True)
                Exit Sub
            End If

            Dim DC As DownloadCompleteSafe = New DownloadCompleteSafe(AddressOf DownloadComplete)
            Me.Dispatcher.Invoke(DC, False)

        Catch ex As Exception
            ' Closes whatever was opened before the failure, then reports the download as
            ' cancelled.
            If outFile IsNot Nothing Then outFile.Close()
            If rs IsNot Nothing Then rs.Close()
            Dim onComplete As DownloadCompleteSafe = New DownloadCompleteSafe(AddressOf DownloadComplete)
            Me.Dispatcher.Invoke(onComplete, True)
            Exit Sub
        End Try

    End Sub

    
   
   
    ''' <summary>
    ''' Enter in the username box is turned into a Tab key event through InputManager, so focus
    ''' moves to the next control as if Tab had been pressed.
    ''' </summary>
    Private Sub txtusn_KeyDown(sender As Object, e As KeyEventArgs) Handles txtusn.KeyDown
 
        If e.Key = Key.Enter Then
            e.Handled = True
   
            Dim newEvent = New KeyEventArgs(Keyboard.PrimaryDevice, _
                    Keyboard.PrimaryDevice.ActiveSource, _
                    0, Key.Tab)
            'Specify the routed event as we know it
            newEvent.RoutedEvent = UIElement.KeyDownEvent
            InputManager.Current.ProcessInput(newEvent)
        End If
    End Sub
    ''' <summary>
    ''' Enter in the password box calls the login handler directly, passing the key arguments as its
    ''' routed arguments.
    ''' </summary>
    Private Sub txtusp_KeyDown(sender As Object, e As KeyEventArgs) Handles txtusp.KeyDown
        If e.Key = Key.Enter Then

            cmdlogin_Click(sender, e)
        End If
    End Sub

   
    ''' <summary>
    ''' Each MouseEnter/MouseLeave pair from here down swaps an image between its hover and normal
    ''' resource.
    ''' </summary>
    Private Sub imglogin_MouseEnter(sender As Object, e As MouseEventArgs) Handles imglogin.MouseEnter
        changeIcon(imglogin, "/teltatec;component/Images/button/loginover.png")
    End Sub

    Private Sub imglogin_MouseLeave(sender As Object, e As MouseEventArgs) Handles imglogin.MouseLeave
        changeIcon(imglogin, "/teltatec;component/Images/login.png")
    End Sub
  

    Private Sub imgregister_MouseEnter(sender As Object, e As MouseEventArgs) Handles imgregister.MouseEnter
        changeIcon(imgregister, "/teltatec;component/Images/button/registerover.png")
    End Sub

    Private Sub imgregister_MouseLeave(sender As Object, e As MouseEventArgs) Handles imgregister.MouseLeave
        changeIcon(imgregister, "/teltatec;component/Images/register.png")
    End Sub

   
    Private Sub imgcancel_MouseEnter(sender As Object, e As MouseEventArgs) Handles imgcancel.MouseEnter
        changeIcon(imgcancel, "/teltatec;component/Images/button/cancelover.png")
    End Sub

    Private Sub imgcancel_MouseLeave(sender As Object, e As MouseEventArgs) Handles imgcancel.MouseLeave
        changeIcon(imgcancel, "/teltatec;component/Images/button/cancel.png")
    End Sub

   
    Private Sub imgNo_MouseEnter(sender As Object, e As MouseEventArgs) Handles imgNo.MouseEnter
        changeIcon(imgNo, "/teltatec;component/Images/button/buttonNoover.png")
    End Sub

    Private Sub imgNo_MouseLeave(sender As Object, e As MouseEventArgs) Handles imgNo.MouseLeave
        changeIcon(imgNo, "/teltatec;component/Images/button/buttonNo.png")
    End Sub

  
    Private Sub imgNo1_MouseEnter(sender As Object, e As MouseEventArgs) Handles imgNo1.MouseEnter
        changeIcon(imgNo1, "/teltatec;component/Images/button/buttonNoover.png")
    End Sub

    Private Sub imgNo1_MouseLeave(sender As Object, e As MouseEventArgs) Handles imgNo1.MouseLeave
        changeIcon(imgNo1, "/teltatec;component/Images/button/buttonNo.png")
    End Sub

    Private Sub imgYes1_MouseEnter(sender As Object, e As MouseEventArgs) Handles imgYes1.MouseEnter
        changeIcon(imgYes1, "/teltatec;component/Images/button/buttonYesover.png")
    End Sub

    Private Sub imgYes1_MouseLeave(sender As Object, e As MouseEventArgs) Handles imgYes1.MouseLeave
        changeIcon(imgYes1, "/teltatec;component/Images/button/buttonYes.png")
    End Sub

   
    Private Sub imgYes_MouseEnter(sender As Object, e As MouseEventArgs) Handles imgYes.MouseEnter
        changeIcon(imgYes, "/teltatec;component/Images/button/buttonYesover.png")
    End Sub

    Private Sub imgYes_MouseLeave(sender As Object, e As MouseEventArgs) Handles imgYes.MouseLeave
        changeIcon(imgYes, "/teltatec;component/Images/button/buttonYes.png")
    End Sub

   
    Private Sub imgOk_MouseEnter(sender As Object, e As MouseEventArgs) Handles imgOK.MouseEnter
        changeIcon(imgOK, "/teltatec;component/Images/button/buttonKOover.png")
    End Sub

    Private Sub imgOk_MouseLeave(sender As Object, e As MouseEventArgs) Handles imgOK.MouseLeave
        changeIcon(imgOK, "/teltatec;component/Images/button/buttonKO.png")
    End Sub

  
    Private Sub imgClose1_MouseEnter(sender As Object, e As MouseEventArgs) Handles imgClose1.MouseEnter
        changeIcon(imgClose1, "/teltatec;component/Images/button/buttonCloseover.png")
    End Sub

    Private Sub imgClose1_MouseLeave(sender As Object, e As MouseEventArgs) Handles imgClose1.MouseLeave
        changeIcon(imgClose1, "/teltatec;component/Images/button/buttonClose.png")
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns to the login grid. checkupdate runs only from the Loaded handler, so the update is
    ''' offered again only on the next start.
    ''' </summary>
    Private Sub cmdNo1_Click(sender As Object, e As RoutedEventArgs) Handles cmdNo1.Click
        showform()
    End Sub

    ''' <summary>
    ''' The download grid is shown before the connectivity check, and showform restores the login
    ''' grid if that check fails. RunWorkerAsync returns at once, and the worker reports back
    ''' through the dispatcher.
    ''' </summary>
    Private Sub cmdYes_Click(sender As Object, e As RoutedEventArgs) Handles cmdYes.Click

        showdownload()
        If InternetConnectionCheck.IsInternetConnected() = False Then
            showform()
            MsgBox("Your Connection is down!" & vbNewLine & "Please, check your connection and try again!", MsgBoxStyle.Critical, "TeltaTec")
            Exit Sub
        End If
        BackgroundWorker1.RunWorkerAsync()

      
    End Sub
    ''' <summary>
    ''' Opens the download page from the last update response in the browser, then closes the form.
    ''' </summary>
    Private Sub cmdYes1_Click(sender As Object, e As RoutedEventArgs) Handles cmdYes1.Click
        If InternetConnectionCheck.IsInternetConnected() = False Then
            MsgBox("Your Connection is down!" & vbNewLine & "Please, check your connection and try again!", MsgBoxStyle.Critical, "TeltaTec")
            Exit Sub
        End If
        Dim url As String = up.Downloadpage
        System.Diagnostics.Process.Start(url)
        Me.Close()
    End Sub

    ''' <summary>
    ''' This is the only action shown in the Status True layout. It opens up.Downloadpage and closes
    ''' the form.
    ''' </summary>
    Private Sub cmdOk_Click(sender As Object, e As RoutedEventArgs) Handles cmdOk.Click
        If InternetConnectionCheck.IsInternetConnected() = False Then
            MsgBox("Your Connection is down!" & vbNewLine & "Please, check your connection and try again!", MsgBoxStyle.Critical, "TeltaTec")
            Exit Sub
        End If
        Dim url As String = up.Downloadpage
        System.Diagnostics.Process.Start(url)
        Me.Close()
    End Sub

    
End Class
