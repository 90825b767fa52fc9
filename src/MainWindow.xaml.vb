' Handles the main window's keyboard shortcuts, menu items, slider drags and favourite checkboxes,
' sending each one to a shared routine such as Backchannel, refreshlist, togglefavorite or
' Topcommad. The handlers share window-level flags: sound tracks mute, topshow tracks
' always-on-top, internet is set by internetchecking, and check, uncheck and uncheckfavo pass a
' checkbox change on to the Click that follows it. Favourite changes go through
' apiClient.addFavorite, and then DG and DGfavo are cleared and refilled from the server. Stepping
' to the previous item first checks the connection, then wraps from index 0 to the last item of
' whichever tab is active.
Imports System.Windows.Input
Imports System.Windows
Imports System.IO
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.Windows.Media.Imaging
Imports System.Windows.Controls.Primitives
Imports System.Windows.Forms
Imports mediaelementwithad.Controls.WPF.Media
Imports System.Windows.Xps
Imports System.Threading
Imports System.Threading.Timer
Imports System.Timers.Timer
Imports System.Timers
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Declare Global Variable"
    Dim channel As String
    Dim Favo As FavoriteCollection
    Dim pth As clsPathnameCollection
    Dim playlistid As Integer
    Dim FVD As Integer
    Dim indx As Integer
    Dim indxdgf1 As Integer
    Dim chkend As Boolean

    Dim time As Integer
    ' Global var
    Dim replayStarted As Boolean

    Dim f4 As Boolean
    Dim replayPlayed As Boolean
    Dim seekEnabled As Boolean
    Dim channelListFilled As Boolean
    Dim f9 As Boolean
    ''' <summary>
    ''' Kept equal to Me.Topmost by Topcommad, which flips both together.
    ''' </summary>
    Dim topshow As Boolean
    Dim selectdate As Date
    Dim min As Boolean
    Dim count As Integer
    Dim radio As Integer
    Dim checkativate As Boolean
    ''' <summary>
    ''' Set by the Unchecked handler of the channel-list checkbox; favorite and refreshlist reset it
    ''' to False before reloading the lists.
    ''' </summary>
    Dim uncheck As Boolean
    ''' <summary>
    ''' Favourite-list counterpart of uncheck; only favorite_uncheck sets it and only
    ''' favoritechk_click clears it.
    ''' </summary>
    Dim uncheckfavo As Boolean
    Dim c, cfavo As Integer
    Dim showlist As Boolean

    Dim s As Boolean
    ''' <summary>
    ''' Shared by both checkbox kinds: the Checked handlers of the channel list and of the favourite
    ''' list both set it, and whichever click handler runs next clears it.
    ''' </summary>
    Dim check As Boolean
    ''' <summary>
    ''' True while muted; soundmute flips it and swaps the speaker icon to match.
    ''' </summary>
    Dim sound As Boolean

    'xu ly banner
    Dim path As String = "C:\MKN_TV"


    ' xu ly deadlink
    Dim chaname As String

    ' du lieu ghi trong frile                                                          
    Dim channamefov As String
    Dim temp As String
    Dim toa() As String
    Dim Fs As System.IO.FileStream
    Dim sw As System.IO.StreamWriter
    Dim sr As System.IO.StreamReader

    ' timer
    Dim WithEvents timer As New System.Windows.Threading.DispatcherTimer With {.Interval = TimeSpan.FromSeconds(1)}
    ''' <summary>
    ''' Topcommad stops and restarts it on every toggle, so each press begins a fresh three-second
    ''' interval.
    ''' </summary>
    Dim WithEvents timer3 As New System.Windows.Threading.DispatcherTimer With {.Interval = TimeSpan.FromSeconds(3)}
    Dim timer4 As System.Windows.Threading.DispatcherTimer
    Dim timer5 As System.Windows.Threading.DispatcherTimer
    Dim timer7 As System.Windows.Threading.DispatcherTimer

    ''' <summary>
    ''' True from the start to the end of a seek-bar drag.
    ''' </summary>
    Dim isDragging As Boolean

    Public Event Tick As EventHandler

    ' Banner frontend
    Dim ctrleft As Integer
    Dim ctrrigth As Integer
    Private _lstImages1 As List(Of BitmapImage)
    Private _lstImages2 As List(Of BitmapImage)
    'Interval
    Dim baninterval As clsinterval
    'Always on top
    Dim altop As String = "0"
    Dim setray As String = "0"
    Dim setradio As String

    ' System tray
    Private WithEvents m_NotifyIcon As New NotifyIcon With {.Icon = System.Drawing.Icon.ExtractAssociatedIcon(System.Reflection.Assembly.GetExecutingAssembly().Location), .Text = "TeltaTec"}
    Dim WithEvents Myform As MainWindow

    Friend WithEvents ctm As System.Windows.Controls.ContextMenu
    Friend WithEvents showontop As System.Windows.Controls.MenuItem
    Friend WithEvents Refresh As System.Windows.Controls.MenuItem
    Friend WithEvents tray As System.Windows.Controls.MenuItem
    Friend WithEvents Button3 As System.Windows.Controls.Button
    Friend WithEvents lbvolumn As System.Windows.Controls.Label
    Friend WithEvents lbTop As System.Windows.Controls.Label
    Friend WithEvents StackPanel1 As System.Windows.Controls.StackPanel
    Friend WithEvents Rectangle3 As System.Windows.Shapes.Rectangle
    Friend WithEvents lbtime As System.Windows.Controls.Label
    Friend WithEvents cmdsound As System.Windows.Controls.Button
    Friend WithEvents sicon As System.Windows.Controls.Image
    Friend WithEvents Sl As System.Windows.Controls.Slider
    Friend WithEvents cmdMax As System.Windows.Controls.Button
    Friend WithEvents cmdclose As System.Windows.Controls.Button
    Friend WithEvents cmdMin As System.Windows.Controls.Button
    Friend WithEvents cmdhelp As System.Windows.Controls.Button
    Friend WithEvents cmdup As System.Windows.Controls.Button
    Friend WithEvents cmddown As System.Windows.Controls.Button
    Friend WithEvents Image4 As System.Windows.Controls.Image
    Friend WithEvents cmdn As System.Windows.Controls.Button
    Friend WithEvents cmdb As System.Windows.Controls.Button
    Friend WithEvents cmdp As System.Windows.Controls.Button
    Friend WithEvents cmdf As System.Windows.Controls.Button
    Friend WithEvents cmdh As System.Windows.Controls.Button
    Friend WithEvents cmdT As System.Windows.Controls.Button
    Friend WithEvents cmdM As System.Windows.Controls.Button
    Friend WithEvents cmdref As System.Windows.Controls.Button
    Friend WithEvents cmd1 As System.Windows.Controls.Button
    Friend WithEvents imgLive As System.Windows.Controls.Image
    Friend WithEvents cmd2 As System.Windows.Controls.Button
    Friend WithEvents imgReplay As System.Windows.Controls.Image
    Friend WithEvents cmd3 As System.Windows.Controls.Button
    Friend WithEvents imgFavo As System.Windows.Controls.Image
    Friend WithEvents cmdsetting As System.Windows.Controls.Button
    Friend WithEvents imgsetting As System.Windows.Controls.Image
    Friend WithEvents cmdfacebook As System.Windows.Controls.Button
    Friend WithEvents imgFavo2 As System.Windows.Controls.Image
    Friend WithEvents cmdtwitter As System.Windows.Controls.Button
    Friend WithEvents imgFavo3 As System.Windows.Controls.Image
    Friend WithEvents Tab1 As System.Windows.Controls.Grid
    Friend WithEvents cmdcloselive As System.Windows.Controls.Button
    Friend WithEvents imgTab1 As System.Windows.Controls.Image
    Friend WithEvents cmdlike As System.Windows.Controls.Button
    Friend WithEvents Image2 As System.Windows.Controls.Image
    Friend WithEvents cmdshowlist As System.Windows.Controls.Button
    Friend WithEvents imgshowlist As System.Windows.Controls.Image
    Friend WithEvents Tab2 As System.Windows.Controls.Grid
    Friend WithEvents cmdcloseRplay As System.Windows.Controls.Button
    Friend WithEvents cmdplay As System.Windows.Controls.Button
    Friend WithEvents imgbuttonplay As System.Windows.Controls.Image
    Friend WithEvents Image3 As System.Windows.Controls.Image
    Friend WithEvents chkauto As System.Windows.Controls.CheckBox
    Friend WithEvents Tab3 As System.Windows.Controls.Grid
    Friend WithEvents cmdcloseFvo As System.Windows.Controls.Button
    Friend WithEvents Image1 As System.Windows.Controls.Image
    Friend WithEvents s222 As System.Windows.Controls.Grid
    Friend WithEvents cmdback As System.Windows.Controls.Button
    Friend WithEvents imgback As System.Windows.Controls.Image
    Friend WithEvents cmdFeplay As System.Windows.Controls.Button
    Friend WithEvents imgFeplay As System.Windows.Controls.Image
    Friend WithEvents cmdseemore As System.Windows.Controls.Button
    Friend WithEvents Tab4 As System.Windows.Controls.Grid
    Friend WithEvents cmdclosesitting As System.Windows.Controls.Button
    Friend WithEvents Image0 As System.Windows.Controls.Image
    Friend WithEvents rfull As System.Windows.Controls.RadioButton
    Friend WithEvents rmini As System.Windows.Controls.RadioButton
    Friend WithEvents rnot As System.Windows.Controls.RadioButton
    Friend WithEvents chal As System.Windows.Controls.CheckBox
    Friend WithEvents chmi As System.Windows.Controls.CheckBox


    ' shortcut key
    Private Sub Pause(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        ' The shortcut does nothing while pauseAllowed is False; focus moves to cmdp only after a
        ' toggle.
        If pauseAllowed = False Then
            Exit Sub
        Else
            PlayButton()
            pauseAllowed = True
        End If
        cmdp.Focus()
    End Sub

    ''' <summary>
    ''' Ctrl+B; the same routine also serves as the previous-item step on the Replay and Free VOD
    ''' tabs.
    ''' </summary>
    Private Sub Back(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        Backchannel()
    End Sub

    Private Sub full(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        fullscr()
    End Sub

    ''' <summary>
    ''' Brackets are needed because Next is a Visual Basic keyword; this is the Ctrl+N shortcut.
    ''' </summary>
    Private Sub [Next](ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        NextChannel()
    End Sub

    Private Sub soundmax(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        ' Each press moves the volume by 0.01, for example 0.50 to 0.51; the Slider keeps Value
        ' inside its Minimum and Maximum, so presses past either end change nothing.
        Sl.Value = Sl.Value + 0.01
    End Sub
    Private Sub soundmin(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        Sl.Value = Sl.Value - 0.01
    End Sub


    Private Sub soundmute(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        ' Both ml and Mlad are muted or unmuted together so they always agree, and the icon shows
        ' volumn1.png while muted and volumn.png otherwise.
        Dim s As BitmapImage = New BitmapImage
        If sound = False Then
            s.BeginInit()
            s.UriSource = New Uri("/teltatec;component/Images/volumn1.png", UriKind.Relative)
            s.EndInit()
            sicon.Source = s
            sound = True
            ml.IsMuted = True
            Mlad.IsMuted = True
        ElseIf sound = True Then
            s.BeginInit()
            s.UriSource = New Uri("/teltatec;component/Images/volumn.png", UriKind.Relative)
            s.EndInit()
            sicon.Source = s
            sound = False
            ml.IsMuted = False
            Mlad.IsMuted = False
        End If
    End Sub

    Private Sub favorite(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        ' Ctrl+D only works on the Live TV tab and only when a row of DG is selected.
        If tab <> 1 Then Exit Sub
        uncheck = False
        Dim Selectedindex As Integer
        ' The index is saved before the lists are cleared, because clearing Items drops the
        ' selection.
        Selectedindex = DG.SelectedIndex
        If DG.SelectedIndex = -1 Then
            Exit Sub
        End If
        Try
            ' A result of -1 stops here with no reload. A result of 0 reloads quietly. Any other
            ' value shows the connection message and still reloads both lists.
            Dim i As Integer = apiClient.addFavorite(usrname, playlistid)
            If i = -1 Then Exit Sub
            If i = 0 Then
            Else
                MsgBox("Please,Check your connection! " & vbNewLine & "and try again.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "TeltaTec")
            End If

            ' Both lists are emptied and rebuilt from the server so their checkboxes match the
            ' changed favourites.
            DGfavo.Items.Clear()
            DG.Items.Clear()

            Try
                Favo = apiClient.GetFavorite(usrname)
                ' The loop variable c is a new local that hides the Integer field c; that field is not
                ' changed here.
                For Each f As Favorite In Favo
                    DGfavo.Items.Add(f)
                Next
                ' This assignment also replaces cc, which Backchannel uses to look up channels by
                ' ID.
                cc = apiClient.GetChannelList(usrname)
                For Each c As Channel In cc
                    DG.Items.Add(c)
                Next
                ' Puts back the row saved before the clear, so the same position stays selected
                ' after the reload.
                DG.SelectedIndex = Selectedindex

            Catch ex As Exception
            End Try
        Catch ex2 As Exception
        End Try
    End Sub
    ''' <summary>
    ''' ExecutedRoutedEventArgs derives from RoutedEventArgs, so the command args can be passed
    ''' straight to the click handler.
    ''' </summary>
    Private Sub helpcommad(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        cmdhelp_Click(sender, e)
    End Sub

    Private Sub Exitfullscreen(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        closefullscr()
    End Sub
    Private Sub Closewindow(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        cmdclose_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Each call toggles the state, writes the new state into lbTop and restarts timer3.
    ''' </summary>
    Private Sub Topcommad(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        timer3.Stop()
        If topshow = False Then
            topshow = True
            Me.Topmost = True
            lbTop.Visibility = Windows.Visibility.Visible
            ' Four spaces plus "Always on Top" makes 17 characters, the same length as "Not Always
            ' on Top", so the two messages have equal length.
            lbTop.Content = Space(4) & "Always on Top"
            timer3.Start()
        Else
            topshow = False
            Me.Topmost = False
            lbTop.Visibility = Windows.Visibility.Visible
            lbTop.Content = "Not Always on Top"
            timer3.Start()
        End If
    End Sub
    Private Sub refreshcommad(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        refreshlist()
    End Sub
    ''' <summary>
    ''' The internet flag is inverted: True means the connection is down. When it is down, playback
    ''' of ml and the one-second timer stop and a message is shown. When it is up, both are started
    ''' again, so every caller also resumes playback.
    ''' </summary>
    Sub internetchecking()
        If InternetConnectionCheck.IsInternetConnected = False Then
            ml.Stop()
            timer.Stop()
            MsgBox("Your Connection is down!" & vbNewLine & "Please, check your connection and try again!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "TeltaTec")
            internet = True
        Else
            timer.Start()
            ml.Play()
            internet = False
        End If
    End Sub

    ''' <summary>
    ''' Reloads DG first and then DGfavo. Neither list keeps its selection, unlike the reload in
    ''' favorite.
    ''' </summary>
    Sub refreshlist()
        ' Visual Basic names ignore case, so this local Cc hides the cc that favorite assigns, and
        ' that one keeps its earlier contents here.
        Dim Cc As ChannelCollection = apiClient.GetChannelList(usrname)
        ' Reset before the items are rebuilt, so the next checkbox click starts from a cleared
        ' state.
        uncheck = False
        Try
            DG.Items.Clear()
            For Each c As Channel In Cc
                DG.Items.Add(c)
            Next
            DGfavo.Items.Clear()
            Favo = apiClient.GetFavorite(usrname)
            For Each f As Favorite In Favo
                DGfavo.Items.Add(f)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Checks the connection first and returns at once if it is down. Otherwise it resets the seek
    ''' bar and steps the active tab back by one, wrapping to the last entry. For example, with 5
    ''' items, index 0 becomes 4 and index 3 becomes 2.
    ''' </summary>
    Sub Backchannel()
        internetchecking()
        If internet = True Then
            Exit Sub
        Else
            ' Set to zero before the new item starts, so the seek bar does not show the old item's
            ' position.
            seekbar.Value = 0
            Try
                ' In full screen, timer2 and timer10 stop, timer8 starts, and both banner image
                ' indices go back to 0 before the switch.
                If fullscreen = True Then
                    timer2.Stop()
                    timer10.Stop()
                    timer8.Start()
                    _intCurrentImageIndex1 = 0
                    _intCurrentImageIndex2 = 0
                End If
                If tab = 1 Then ' Tab Live TV 
                    ' The selection itself is applied through DG.SelectedIndex, and indxtab1
                    ' records where the step left off.
                    If indxtab1 = 0 Then
                        indxtab1 = DG.Items.Count - 1
                        DG.SelectedIndex = indxtab1
                    Else
                        indxtab1 = indxtab1 - 1
                        DG.SelectedIndex = indxtab1
                    End If
                ElseIf tab = 2 Then ' Tab Replay TV
                    'Replay

                    If indxtab2 = 0 Then
                        ' Replay steps through the time slots in cbotime rather than through
                        ' channels, then rebuilds the stream for the slot it lands on.
                        indxtab2 = cbotime.Items.Count - 1
                        cbotime.Text = cbotime.Items.Item(indxtab2)
                    Else
                        indxtab2 = indxtab2 - 1
                        cbotime.Text = cbotime.Items.Item(indxtab2)
                    End If
                    ' The date, the channel ID and the slot time together with the chosen
                    ' bitrate's ID make up the replay request.
                    Dim daterpl As Date = dp.SelectedDate
                    Dim idrpl As String = cbochannel.SelectedValue
                    sendchannelid = idrpl
                    ' The ad profile comes from the selected channel's profile ID, and its values
                    ' set the banner timers.
                    pro = apiClient.GetAdsProfile(cc.FindAdsProfileIDbychannelID(idrpl))
                    ' StartIn and AdsInterval are read as milliseconds, so a StartIn of 5000 gives
                    ' a five-second timer8 interval.
                    timer8.Interval = TimeSpan.FromMilliseconds(pro.StartIn)
                    timer10.Interval = TimeSpan.FromMilliseconds(pro.AdsInterval)
                    addimagetobanner()
                    rbc = apiClient.GetReplayBandwidth(idrpl)
                    ' The time is parsed from the item at indxtab2, not from cbotime.Text, so it
                    ' always matches the stepped index.
                    Dim timerpl As Date = Convert.ToDateTime(cbotime.Items.Item(indxtab2))
                    lbChannelShow.Visibility = System.Windows.Visibility.Visible
                    ' The caption combines the channel name, the bitrate passed through clearban,
                    ' the date in dd-MMM-yy form and the selected time slot.
                    lbChannelShow.Content = "Replay " & cc.FindChannelByID(CType(cbochannel.SelectedValue, String)).ChannelName & " (" & clearban(CType(cbobitrate.SelectedItem, String)) & ")" & " " & Format(dp.SelectedDate, "dd-MMM-yy") & " " & cbotime.SelectedItem
                    timer2.Start()
                    ' Convert.ToDateTime and New Uri throw on text they cannot parse; the
                    ' exception lands in the empty Catch below and playback does not change.
                    ml.Source = New Uri(apiClient.GetReplayPlaylist(idrpl, rbc.FindBandwidthID(CType(cbobitrate.SelectedItem, String)), daterpl, timerpl))
                    ml.Play()

                ElseIf tab = 3 Then ' Tab Favorite 
                    'Favorite       
                    If indxtab3 = 0 Then
                        ' Wraps by the same rule as the Live TV tab, but over DGfavo's items.
                        indxtab3 = DGfavo.Items.Count - 1
                        DGfavo.SelectedIndex = indxtab3
                    Else
                        indxtab3 = indxtab3 - 1
                        DGfavo.SelectedIndex = indxtab3
                    End If
                ElseIf tab = 4 Then ' Tab Free VOD
                    'Free VOD 
                    If Me.IsEnabled Then
                        ' The Free VOD step runs only while the window is enabled.
                        If indxtab4 = 0 Then
                            ' The wrap target comes from dgf1's item count, while the index is
                            ' applied to cbochapter.
                            indxtab4 = dgf1.Items.Count - 1
                            cbochapter.SelectedIndex = indxtab4
                        Else
                            indxtab4 = indxtab4 - 1
                            cbochapter.SelectedIndex = indxtab4
                        End If
                        ' Starts the chosen chapter, passing 0 as the second argument.
                        playFreeVOD(cbochapter.SelectedValue, 0)
                    End If
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

#End Region

#Region "Menu, sliders and favourite boxes"
    Private Sub showontop_click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Topcommad does not read its event args, so Nothing can be passed for them.
        Topcommad(sender, Nothing)
    End Sub

    Private Sub refresh_click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        refreshlist()
    End Sub

    ''' <summary>
    ''' Hides the window into the system tray; a double-click on the tray icon brings it back.
    ''' </summary>
    Private Sub tray_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The icon is shown before the window hides, so the tray always offers a way back.
        m_NotifyIcon.Visible = True
        Me.Hide()
    End Sub

    Private Sub seekBar_DragStarted(ByVal sender As System.Object, ByVal e As DragStartedEventArgs)
        isDragging = True
    End Sub

    Private Sub seekBar_DragCompleted(ByVal sender As System.Object, ByVal e As DragCompletedEventArgs)
        isDragging = False
        ' Seeks only when the drag ends, reading the slider value as seconds: a value of 90 moves
        ' Ml to 1 min 30 s.
        Ml.Position = TimeSpan.FromSeconds(seekbar.Value)
    End Sub

    Private Sub sl_DragStarted(ByVal sender As System.Object, ByVal e As DragStartedEventArgs)
        ' The volume label shows only while the slider thumb is being dragged.
        lbvolumn.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub sl_DragCompleted(ByVal sender As System.Object, ByVal e As DragCompletedEventArgs)
        lbvolumn.Visibility = Windows.Visibility.Hidden
    End Sub

    ' A user's click raises Checked or Unchecked and then Click; a change made by code raises only
    ' the first. So the first notes the change, and Click, which only a user raises, acts on it.
    Private Sub chkCategories_CheckedStateChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        check = True
    End Sub

    ''' <summary>
    ''' Companion to the Checked handler above: it records an uncheck of a channel-list box.
    ''' </summary>
    Private Sub chkCategories_CheckedStateChanged1(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        uncheck = True
    End Sub

    ''' <summary>
    ''' Both flags are cleared before the toggle, so a later click that changes nothing does not
    ''' toggle a second time.
    ''' </summary>
    Private Sub chk_click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If check Or uncheck Then
            check = False
            uncheck = False
            ' DataContext is typed Object, so PlaylistID is resolved by late binding at run time.
            togglefavorite(CType(sender, System.Windows.Controls.CheckBox).DataContext.PlaylistID)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same check flag as the channel list, so a check noted in one list can be consumed
    ''' by a click in the other.
    ''' </summary>
    Private Sub favorite_check(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        check = True
    End Sub

    Private Sub favorite_uncheck(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        uncheckfavo = True
    End Sub

    ''' <summary>
    ''' Same pattern as chk_click, but paired with uncheckfavo for the favourite list.
    ''' </summary>
    Private Sub favoritechk_click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If check Or uncheckfavo Then
            check = False
            uncheckfavo = False
            togglefavorite(CType(sender, System.Windows.Controls.CheckBox).DataContext.PlaylistID)
        End If
    End Sub

    ''' <summary>
    ''' Adds the channel of that playlist to the user's favourites or takes it out, then reloads both
    ''' lists.
    ''' </summary>
    Sub togglefavorite(ByVal pid As Integer)
        ' Any result other than -1 reloads both lists without a message, unlike the Ctrl+D path in
        ' favorite.
        If apiClient.addFavorite(usrname, pid) = -1 Then Exit Sub
        refreshlist()
    End Sub

    Private Sub cmdhelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdhelp.Click
        ' The keys listed here have to be kept in step with the command bindings that call the
        ' handlers above.
        MsgBox("Ctrl+P" & vbTab & "Pause / Play (replay)" & vbNewLine &
               "Ctrl+N" & vbTab & "Next channel" & vbNewLine &
               "Ctrl+B" & vbTab & "Previous channel" & vbNewLine &
               "Ctrl+F" & vbTab & "Full screen" & vbNewLine &
               "Esc" & vbTab & "Exit full screen" & vbNewLine &
               "Ctrl+Up" & vbTab & "Volume up" & vbNewLine &
               "Ctrl+Down" & vbTab & "Volume down" & vbNewLine &
               "Ctrl+M" & vbTab & "Mute / Unmute" & vbNewLine &
               "Ctrl+D" & vbTab & "Add to / remove from favourites" & vbNewLine &
               "Ctrl+T" & vbTab & "Always on top" & vbNewLine &
               "F5" & vbTab & "Refresh the lists" & vbNewLine &
               "F1" & vbTab & "This help" & vbNewLine &
               "Ctrl+Q" & vbTab & "Close", MsgBoxStyle.Information, "TeltaTec")
    End Sub

    Private Sub cmdclose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdclose.Click
        ' Ctrl+Q reaches this through Closewindow.
        Me.Close()
    End Sub
#End Region
End Class
