' Drives the main player window: restoring and saving three display settings, filling the live,
' favorite and replay lists, and starting live or replay streams on the shared media element Ml.
' Settings are read from setting.Dat in loadsetting during Loaded and written back in the same
' line order when the window closes. A row picked in DG or DGfavo sets the ads timers, rebuilds
' cbobandwith and then sets its Text, and that Text change is what raises
' cbobandwith_SelectionChanged to play the stream. Replay goes through cbochannel (builds
' cbobitrate), cmdplay_Click (starts playback) and cbobitrate_SelectionChanged (restarts at a new
' bitrate). The flags channelListFilled, bandwidthReady, replayStarted and replayPlayed set which
' of these handlers may actually touch the player.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Windows.Threading
Imports System.Windows.Media.Imaging
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Threading
Imports System.io
Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Applies setting.Dat to the option controls. Line one sets chal and line two sets chmi, but
    ''' only for the texts "1" and "0". Line three picks rfull, rmini or rnot for "1", "2" or "3".
    ''' Any other text leaves that control as it was. Nothing happens when the file is absent.
    ''' </summary>
    Public Sub loadsetting()

        If Dir(path & "\setting.Dat", FileAttribute.Normal) <> "" Then


            Fs = New System.IO.FileStream(path & "\setting.Dat", IO.FileMode.Open)

            sr = New System.IO.StreamReader(Fs)
            ' Each file line goes into its own slot, and ReDim Preserve grows the array by one per
            ' line. An empty file leaves arrall as Nothing.
            Dim arrall As String()
            Dim i As Integer
            While Not sr.EndOfStream
                ReDim Preserve arrall(i)
                arrall(i) = sr.ReadLine
                i += 1
            End While
            sr.Close()
            Fs.Close()
            ' A file with fewer than three lines, or with no lines, makes the indexing below
            ' throw. The empty Catch then keeps whatever was applied before that point.
            Try

                If Not arrall(0) = "" Then

                    If arrall(0) = "1" Then

                        chal.IsChecked = True
                    ElseIf arrall(0) = "0" Then
                        chal.IsChecked = False
                    End If
                    If arrall(1) = "1" Then
                        chmi.IsChecked = True
                    ElseIf arrall(1) = "0" Then
                        chmi.IsChecked = False
                    End If
                    Select Case arrall(2)
                        Case "1"
                            rfull.IsChecked = True
                        Case "2"
                            rmini.IsChecked = True
                        Case "3"
                            rnot.IsChecked = True
                    End Select
                End If
            Catch ex As Exception

            End Try

        End If
    End Sub



    ''' <summary>
    ''' Restores the window from the notification-area icon and hides the icon again.
    ''' </summary>
    Private Sub MyNotifyIcon_MouseDoubleClick() Handles m_NotifyIcon.MouseDoubleClick
        m_NotifyIcon.Visible = False
        Me.Show()
        Me.WindowState = WindowState.Normal
    End Sub
    ''' <summary>
    ''' Both this handler and MainWindow_Closing handle Me.Closing. This one disposes the notify
    ''' icon's Icon first and then the notify icon itself.
    ''' </summary>
    Private Sub Window_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing


        If Not m_NotifyIcon.Icon Is Nothing Then
            m_NotifyIcon.Icon.Dispose()
        End If
        If Not m_NotifyIcon Is Nothing Then
            m_NotifyIcon.Dispose()
        End If

    End Sub
    ''' <summary>
    ''' checkativate makes this a one-shot. The next activation after it is set resumes Ml, restarts
    ''' timer, unmutes, and shows the volumn.png icon with a "Mute" tooltip.
    ''' </summary>
    Private Sub MainWindow_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If checkativate Then
            Ml.Play()
            timer.Start()
            Dim Myicon2 As New BitmapImage

            Myicon2.BeginInit()
            Myicon2.UriSource = New Uri("/teltatec;component/Images/volumn.png", UriKind.Relative)
            Myicon2.EndInit()
            Me.cmdsound.ToolTip = "Mute"
            Me.sicon.Source = Myicon2
            sound = False
            ml.IsMuted = False
            checkativate = False
        End If

    End Sub
    ''' <summary>
    ''' Both branches open with FileMode.Create, which creates the file or truncates it. The three
    ''' values are written in the order loadsetting reads them back: altop, setray, radio.
    ''' </summary>
    Private Sub MainWindow_Closing(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closing
        If Dir(path & "\setting.Dat", FileAttribute.Normal) = "" Then


            Fs = New System.IO.FileStream(path & "\setting.Dat", IO.FileMode.Create)
        ElseIf Dir(path & "\setting.Dat", FileAttribute.Normal) <> "" Then
            Fs = New System.IO.FileStream(path & "\setting.Dat", IO.FileMode.Create)

        End If
        sw = New System.IO.StreamWriter(Fs)
        sw.WriteLine(altop)
        sw.WriteLine(setray)
        sw.WriteLine(radio)
        sw.Close()
        Fs.Close()


    End Sub



    ''' <summary>
    ''' Builds the initial window state. loadsetting runs before the channel lists are filled. Each
    ''' list load has its own Try, so a failed live list does not stop the replay and favorite lists
    ''' from loading.
    ''' </summary>
    Private Sub MainWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        datapicker()
        Dim replaycc As New ChannelCollection
        Dim myicon As New BitmapImage
        loadsetting()
        f1 = False
        replayStarted = False
        f9 = True

        tab = 1
        Sl.Value = 0.5
        seekbar.IsEnabled = False
        cmdplaybt.IsEnabled = False
        lbvolumn.Visibility = Windows.Visibility.Hidden
        DG.HorizontalScrollBarVisibility = ScrollBarVisibility.Disabled
        DG.EnableColumnVirtualization = True
        createtime()
        changeIcon(imgLive, "/teltatec;component/Images/tvlive_shadow.png")
        s = False
        addcbocategory()

        livetvshow()
        ' This joins the primary screen size as width "x" height. For example, a 1920 by 1080
        ' screen gives "1920x1080".
        myscreensize = Screen.PrimaryScreen.Bounds.Width & "x" & Screen.PrimaryScreen.Bounds.Height
        forformload()
        Try
            Try
                ' While channelListFilled is False, DG_SelectionChanged skips the player and
                ' bandwidth setup, so filling the list does not start playback.
                channelListFilled = False
                cc = apiClient.GetChannelList(usrname)
                For Each c As Channel In cc
                    DG.Items.Add(c)
                Next
                channelListFilled = True
                ' The column width is set only after a successful fill, because a failure jumps
                ' straight to the empty Catch.
                DG.Columns(0).Width = 145
            Catch ex As Exception
            End Try
            ' The replay combo shows ChannelName and carries ChannelID as its value. Selecting
            ' index 0 raises cbochannel_SelectionChanged, which fills cbobitrate.
            replaycc = apiClient.GetReplayableChannelList
            cbochannel.ItemsSource = replaycc
            cbochannel.DisplayMemberPath = "ChannelName"
            cbochannel.SelectedValuePath = "ChannelID"
            cbochannel.SelectedIndex = 0
            Try
                Dim fcc As FavoriteCollection = apiClient.GetFavorite(usrname)
                For Each c As Favorite In fcc
                    DGfavo.Items.Add(c)

                Next
            Catch ex As Exception

            End Try


            ' This runs even when the favorites call failed, because that failure is swallowed
            ' just above.
            DGfavo.Columns(0).Width = 145
            myicon.BeginInit()
            myicon.UriSource = New Uri("/teltatec;component/Images/paus.png", UriKind.Relative)
            myicon.EndInit()
            playicon.Source = myicon
            Me.WindowState = WindowState.Normal
            ' Clips are fetched and added only when the window reports IsLoaded.
            If Me.IsLoaded Then
                clips = apiClient.GetClips(usrname)
                addclip()
            End If
        Catch ex As Exception
        End Try
    End Sub
#Region "List box selection change"

    ''' <summary>
    ''' Starts live playback for the channel picked in DG. The channel list is fetched again on
    ''' every call, before the early exits.
    ''' </summary>
    Private Sub DG_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles DG.SelectionChanged
        internetchecking()
        cc = apiClient.GetChannelList(usrname)
        ' Other handlers clear DG by setting SelectedIndex to -1. Each such clear re-enters here
        ' and leaves at this check.
        If DG.SelectedIndex = -1 Then
            Exit Sub
        End If
        Dim myicon As New BitmapImage

        myicon.BeginInit()
        myicon.UriSource = New Uri("/teltatec;component/Images/paus.png", UriKind.Relative)
        myicon.EndInit()
        playicon.Source = myicon
        ' When internet is True after internetchecking, only the play icon has been reset.
        If internet Then
            Exit Sub
        End If
        ' Clearing DGfavo raises DGfavo_SelectionChanged, which leaves at its own -1 check.
        DGfavo.SelectedIndex = -1
        cmdplaybt.IsEnabled = False
        seekbar.IsEnabled = False
        seekbar.Value = 0 'reset seekbar
        seekEnabled = False
        dgf1.SelectedIndex = -1
        indxtab1 = DG.Items.IndexOf(DG.SelectedItem)

        livetvshow()
        tab = 1
        sendchannelid = CType(DG.SelectedItem, Channel).ChannelID

        pro = apiClient.GetAdsProfile(cc.FindChannelByID(CType(DG.SelectedItem, Channel).ChannelID).ProfileID)

        ' The selected channel's ads profile supplies both timer intervals in milliseconds. timer8
        ' uses StartIn and timer10 uses AdsInterval.
        timer8.Interval = TimeSpan.FromMilliseconds(pro.StartIn())
        timer10.Interval = TimeSpan.FromMilliseconds(pro.AdsInterval())
        addimagetobanner()
        If channelListFilled = True Then
            showml()
            cc.SelectedChannelID = CType(DG.SelectedItem, Channel).ChannelID
            ' bandwidthReady guards cbobandwith_SelectionChanged. Keeping it False while the
            ' ItemsSource is swapped stops the intermediate selection from starting a stream.
            bandwidthReady = False
            If cc.SelectedChannel IsNot Nothing Then
                bc = apiClient.GetChannelBandwidth(cc.SelectedChannelID) 'update cbobandwidth when channel changed
                cbobandwith.ItemsSource = bc
                cbobandwith.DisplayMemberPath = "BandwidthName"
                cbobandwith.SelectedValuePath = "BandwidthID"
            End If
            ' bandwidthReady is set back to True before Text is assigned below, so that assignment
            ' raises cbobandwith_SelectionChanged, and that is what starts the stream.
            bandwidthReady = True
            ' This chooses the quality. An empty livbanwidth takes the channel's default
            ' bandwidth. Otherwise livbanwidth is kept when this channel offers it.
            If livbanwidth = "" Then

                livbanwidth = bc.FindBandwidthByID(CType(DG.SelectedItem, Channel).DefaultBandwidthID).BandwidthID
                cbobandwith.Text = bc.FindBandwidthByID(CType(DG.SelectedItem, Channel).DefaultBandwidthID).BandwidthName
            Else

                Dim itemexist As Boolean = False
                ' temp keeps the last quality that was not "0", so a later "0" can fall back to
                ' it.
                If Not livbanwidth = "0" Then
                    temp = livbanwidth
                End If

                ' The match is made on BandwidthID, but the combo is then set by BandwidthName,
                ' since assigning Text selects the item with that name.
                For count As Integer = 0 To cbobandwith.Items.Count - 1

                    If livbanwidth = CType(cbobandwith.Items(count), Bandwidth).BandwidthID Then 'exist banwidth
                        cbobandwith.Text = bc.FindBandwidthByID(livbanwidth).BandwidthName
                        itemexist = True
                        Exit For
                    End If

                Next
                ' For example, livbanwidth is "3" and the new channel lacks "3". Because it is not
                ' "0", the channel default is shown, and livbanwidth takes that item's value.
                If itemexist = False Then
                    If livbanwidth = "0" Then


                        If Not temp = "" AndAlso bc.FindBandwidthByID(temp) IsNot Nothing Then

                            cbobandwith.Text = bc.FindBandwidthByID(temp).BandwidthName
                        Else

                            cbobandwith.Text = bc.FindBandwidthByID(CType(DG.SelectedItem, Channel).DefaultBandwidthID).BandwidthName
                        End If

                        livbanwidth = cbobandwith.SelectedValue
                    Else

                        cbobandwith.Text = bc.FindBandwidthByID(CType(DG.SelectedItem, Channel).DefaultBandwidthID).BandwidthName
                        livbanwidth = cbobandwith.SelectedValue
                    End If

                End If


            End If

        End If
    End Sub




    ''' <summary>
    ''' Sets Ml to the playlist for the current channel and the chosen bandwidth, then plays it.
    ''' While showlist is False the channel comes from DG, and while it is True it comes from
    ''' DGfavo.
    ''' </summary>
    Private Sub cbobandwith_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbobandwith.SelectionChanged

        livetvshow()
        If showlist = False Then
            Try
                If bandwidthReady = True Then
                    ' With no selected row the cast yields Nothing and the member access throws.
                    ' The Catch then leaves before timer2 is restarted.
                    cc.SelectedChannelID = CType(DG.SelectedItem, Channel).ChannelID
                    bc = apiClient.GetChannelBandwidth(cc.SelectedChannelID)
                    If livbanwidth <> cbobandwith.SelectedValue Then
                        livbanwidth = cbobandwith.SelectedValue
                    End If
                    Ml.Source = New Uri(apiClient.GetChannelPlaylist(CType(DG.SelectedItem, Channel).ChannelID, livbanwidth, playlistid))

                    ' The same playlist URL is fetched a second time here to write it to the debug
                    ' output.
                    Debug.WriteLine(apiClient.GetChannelPlaylist(CType(DG.SelectedItem, Channel).ChannelID, livbanwidth, playlistid))
                    Ml.Play()
                    livbanwidth = cbobandwith.SelectedValue
                    'quality show label'
                    lbChannelShow.Visibility = Windows.Visibility.Visible
                    ' timer2 is stopped before the label changes and started again after the Try,
                    ' so the label's timer begins anew on each quality change.
                    timer2.Stop()
                    ' The label reads channel name, then the bandwidth name passed through
                    ' clearban in parentheses.
                    lbChannelShow.Content = CType(DG.SelectedItem, Channel).ChannelName & " (" & clearban(bc.FindBandwidthByID(livbanwidth).BandwidthName) & ")"

                End If
            Catch ex As Exception
                Exit Sub
            End Try
            ' This runs even when bandwidthReady was False and nothing was played.
            timer2.Start()
        ElseIf showlist = True Then
            Try
                If bandwidthReady = True Then
                    cc.SelectedChannelID = CType(DGfavo.SelectedItem, Favorite).ChannelID
                    bc = apiClient.GetChannelBandwidth(cc.SelectedChannelID)
                    If livbanwidth <> cbobandwith.SelectedValue Then
                        livbanwidth = cbobandwith.SelectedValue
                    End If
                    Ml.Source = New Uri(apiClient.GetChannelPlaylist(CType(DGfavo.SelectedItem, Favorite).ChannelID, livbanwidth, playlistid))
                    Ml.Play()
                    livbanwidth = cbobandwith.SelectedValue
                    'quality show label'

                    lbChannelShow.Visibility = Windows.Visibility.Visible
                    timer2.Stop()
                    lbChannelShow.Content = CType(DGfavo.SelectedItem, Favorite).ChannelName & " (" & clearban(bc.FindBandwidthByID(livbanwidth).BandwidthName) & ")"

                End If
            Catch ex As Exception
                Exit Sub
            End Try
            timer2.Start()
        End If
    End Sub

    ''' <summary>
    ''' The favorites version of DG_SelectionChanged: it sets tab 3, records indxtab3 and keeps
    ''' channamefov. The body sits in one Try, so any API or lookup failure is swallowed.
    ''' </summary>
    Private Sub DGfavo_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles DGfavo.SelectionChanged
        internetchecking()
        If DGfavo.SelectedIndex = -1 Then
            Exit Sub
        End If
        showml()

        Dim myicon As New BitmapImage

        myicon.BeginInit()
        myicon.UriSource = New Uri("/teltatec;component/Images/paus.png", UriKind.Relative)
        myicon.EndInit()
        playicon.Source = myicon
        If internet Then
            Exit Sub
        End If
        ' Clearing DG raises DG_SelectionChanged. That handler runs internetchecking and fetches
        ' the channel list, then leaves at its -1 check.
        DG.SelectedIndex = -1
        cc = apiClient.GetChannelList(usrname)
        cmdplaybt.IsEnabled = False
        seekbar.IsEnabled = False
        seekbar.Value = 0 'reset seekbar
        seekEnabled = False
        tab = 3
        indxtab3 = DGfavo.Items.IndexOf(DGfavo.SelectedItem)
        livetvshow()
        channamefov = CType(DGfavo.SelectedItem, Favorite).ChannelName
        dgf1.SelectedIndex = -1

        Try
            cc.SelectedChannelID = CType(DGfavo.SelectedItem, Favorite).ChannelID
            sendchannelid = CType(DGfavo.SelectedItem, Favorite).ChannelID
            ' The ads profile is found through the channel's ID here, not through a Channel object
            ' as in DG_SelectionChanged.
            pro = apiClient.GetAdsProfile(cc.FindAdsProfileIDbychannelID(cc.SelectedChannelID))
            timer8.Interval = TimeSpan.FromMilliseconds(pro.StartIn())
            timer10.Interval = TimeSpan.FromMilliseconds(pro.AdsInterval())
            addimagetobanner()
            ' This is the same bandwidthReady guard as in DG_SelectionChanged: the stream starts
            ' only from the Text assignment below.
            bandwidthReady = False
            If cc.SelectedChannel IsNot Nothing Then
                bc = apiClient.GetChannelBandwidth(CType(DGfavo.SelectedItem, Favorite).ChannelID) 'update cbobandwidth when channel changed
                cbobandwith.ItemsSource = bc
                cbobandwith.DisplayMemberPath = "BandwidthName"
                cbobandwith.SelectedValuePath = "BandwidthID"
            End If
            bandwidthReady = True
            If livbanwidth = "" Then
                ' The default quality for a favorite comes from FindBanwithbychid on the channel
                ' ID rather than from DefaultBandwidthID.
                livbanwidth = bc.FindBanwithbychid(CType(DGfavo.SelectedItem, Favorite).ChannelID).BandwidthID
                cbobandwith.Text = bc.FindBanwithbychid(CType(DGfavo.SelectedItem, Favorite).ChannelID).BandwidthName
            Else

                Dim itemexist As Boolean = False
                If Not livbanwidth = "0" Then
                    temp = livbanwidth
                End If

                For count As Integer = 0 To cbobandwith.Items.Count - 1
                    If livbanwidth = CType(cbobandwith.Items(count), Bandwidth).BandwidthID Then 'exist banwidth
                        cbobandwith.Text = bc.FindBandwidthByID(livbanwidth).BandwidthName
                        itemexist = True
                        Exit For
                    End If

                Next
                If itemexist = False Then
                    ' A livbanwidth of "0" falls back to temp, the last quality that was not "0",
                    ' when this channel offers it.
                    If livbanwidth = "0" AndAlso bc.FindBandwidthByID(temp) IsNot Nothing Then

                        cbobandwith.Text = bc.FindBandwidthByID(temp).BandwidthName
                        livbanwidth = cbobandwith.SelectedValue

                    Else
                        cbobandwith.Text = bc.FindBanwithbychid(CType(DGfavo.SelectedItem, Favorite).ChannelID).BandwidthName
                        livbanwidth = cbobandwith.SelectedValue
                    End If

                End If

            End If
        Catch ex As Exception
        End Try
    End Sub



#End Region
#Region "Replay TV"
    ''' <summary>
    ''' The local cc hides the field of the same name. The channel ID is saved in the field ch,
    ''' which cbobitrate_SelectionChanged uses later.
    ''' </summary>
    Private Sub cbochannel_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbochannel.SelectionChanged
        Dim cc As New ChannelCollection
        Dim replaybc As New BandwidthCollection
        cc = apiClient.GetReplayableChannelList
        ' replayStarted is cleared so that rebuilding cbobitrate does not restart a replay through
        ' cbobitrate_SelectionChanged. cmdplay_Click sets it again.
        replayStarted = False
        Try
            cc.SelectedChannelID = cbochannel.SelectedValue
            ch = cc.SelectedChannelID
            ' Clearing the items raises cbobitrate_SelectionChanged. replayStarted is already False
            ' at this point.
            cbobitrate.Items.Clear()
            If cc.SelectedChannel IsNot Nothing Then

                ' cbobitrate holds only bandwidth names. Later code maps a name back to its ID
                ' through FindBandwidthID.
                replaybc = apiClient.GetReplayBandwidth(cc.SelectedChannelID)
                For Each B As Bandwidth In replaybc

                    cbobitrate.Items.Add(B.BandwidthName)
                Next
            End If
            ' This selects the second bitrate name. With fewer than two items, the index throws
            ' and the empty Catch leaves the combo unselected.
            cbobitrate.Text = cbobitrate.Items(1)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' time stores the position of the chosen time slot, not its text.
    ''' </summary>
    Private Sub cbotime_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbotime.SelectionChanged
        time = cbotime.SelectedIndex
    End Sub

    ''' <summary>
    ''' Starts a replay once checkReplay returns False and channel, bitrate, time and date are all
    ''' filled. checkReplay returning True shows a message instead.
    ''' </summary>
    Private Sub cmdplay_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdplay.Click
        internetchecking()


        If checkReplay() = True Then
            MsgBox("Cannot Replay this time! " & vbCrLf & "Please,Select again!", MsgBoxStyle.Information, "TeltaTec")
        Else
            showml()
            cc = apiClient.GetChannelList(usrname)
            If internet Then

            Else
                Dim replaycc As New ChannelCollection
                Dim bc As New BandwidthCollection
                Dim myicon As New BitmapImage
                replaycc = apiClient.GetReplayableChannelList()
                Try
                    indxtab2 = cbotime.Items.IndexOf(cbotime.SelectedItem)
                    replayPlayed = True
                    pauseAllowed = True
                    Dim ch As String
                    ' And does not short-circuit, so all four conditions are evaluated before one
                    ' of the two branches is chosen.
                    If Not cbochannel.Text = "" And Not cbobitrate.Text = "" And Not cbotime.Text = "" And dp.SelectedDate.HasValue = True Then
                        timer2.Stop()
                        replayshow()
                        lbChannelShow.Visibility = Windows.Visibility.Visible
                        tab = 2
                        cmdp.Focus()
                        ' replayStarted is set here, so from now on a bitrate change restarts the
                        ' replay immediately.
                        replayStarted = True
                        Dim dat1 As Date = dp.SelectedDate
                        ch = cbochannel.SelectedValue
                        sendchannelid = ch
                        pro = apiClient.GetAdsProfile(cc.FindAdsProfileIDbychannelID(ch))
                        timer8.Interval = TimeSpan.FromMilliseconds(pro.StartIn())
                        timer10.Interval = TimeSpan.FromMilliseconds(pro.AdsInterval())
                        addimagetobanner()
                        bc = apiClient.GetReplayBandwidth(ch)
                        ' The time slot text is parsed as a time. Text that cannot be parsed
                        ' throws, and the Catch shows the exception message.
                        Dim mytime As Date = Convert.ToDateTime(cbotime.Text)

                        ' The playlist is requested with channel, bitrate ID, date and time.
                        ' Manual load behavior lets the later Play and pause calls drive Ml
                        ' directly.
                        Ml.Source = New Uri(apiClient.GetReplayPlaylist(ch, bc.FindBandwidthID(cbobitrate.SelectedItem), dat1, mytime))
                        ml.LoadedBehavior = MediaState.Manual
                        ml.UnloadedBehavior = MediaState.Manual
                        Ml.Play()
                    Else

                        MsgBox("Please,Fill all the Information", MsgBoxStyle.Information, "TeltaTec")
                        seekbar.Value = 0
                        seekbar.IsEnabled = False
                        Exit Sub
                    End If
                    seekbar.Value = 0
                    seekbar.IsEnabled = True
                    dgf1.SelectedIndex = -1
                    s = True

                    seekEnabled = True
                    cmdplaybt.IsEnabled = True

                    ' The label reads "Replay", then the channel name, the cleaned bitrate in
                    ' parentheses, the date as dd-MMM-yy, and the time slot.
                    lbChannelShow.Content = "Replay " & replaycc.FindChannelByID(cbochannel.SelectedValue).ChannelName & " (" & clearban(cbobitrate.SelectedItem) & ")" & " " & Format(dp.SelectedDate, "dd-MMM-yy") & " " & cbotime.SelectedItem
                    timer2.Start()
                    myicon.BeginInit()
                    myicon.UriSource = New Uri("/teltatec;component/Images/paus.png", UriKind.Relative)
                    myicon.EndInit()
                    playicon.Source = myicon

                    ' Clearing both grids raises their handlers, which leave at their -1 checks,
                    ' so no live stream replaces the replay.
                    DG.SelectedIndex = -1
                    DGfavo.SelectedIndex = -1
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
        End If

    End Sub


    ''' <summary>
    ''' Runs on every bitrate selection, including the Clear and Text changes made by
    ''' cbochannel_SelectionChanged. Playback happens only when replayStarted is True.
    ''' </summary>
    Private Sub cbobitrate_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbobitrate.SelectionChanged


        Dim cc As New ChannelCollection
        Dim replaybc As New BandwidthCollection
        cc = apiClient.GetReplayableChannelList
        Try
            replayshow()
            ' A bitrate change replays immediately only after cmdplay_Click has started a replay
            ' (replayStarted True). The channel comes from ch, which cbochannel_SelectionChanged
            ' stored.
            If replayStarted = True Then
                Dim dat As Date = dp.SelectedDate
                ' The date and time are read again from dp and cbotime, so a restart uses whatever
                ' those controls hold now.
                Dim d As Date = Convert.ToDateTime(cbotime.Text)
                replaybc = apiClient.GetReplayBandwidth(ch)
                Ml.Source = New Uri(apiClient.GetReplayPlaylist(ch, replaybc.FindBandwidthID(cbobitrate.SelectedItem), dat, d))
                ml.LoadedBehavior = MediaState.Manual
                ml.UnloadedBehavior = MediaState.Manual
                Ml.Play()
                lbChannelShow.Visibility = Windows.Visibility.Visible
                lbChannelShow.Content = "Replay " & cc.FindChannelByID(cbochannel.SelectedValue).ChannelName & " (" & clearban(cbobitrate.SelectedItem) & ")" & " " & Format(dp.SelectedDate, "dd-MMM-yy") & " " & cbotime.SelectedItem
            End If
        Catch ex As Exception
            ' A failure here leaves before the livetvshow check below.
            Exit Sub
        End Try
        ' livetvshow runs only while replayPlayed is False. cmdplay_Click sets replayPlayed to True.
        If replayPlayed = False Then
            livetvshow()
        End If

    End Sub
#End Region

End Class
