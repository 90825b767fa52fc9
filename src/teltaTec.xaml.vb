' Code-behind for the player window, which plays live channels, hourly replays, favourites and
' free VOD chapters. Ml plays the chosen stream and Mlad plays advert clips. The `tab` field and
' the indxtab1 to indxtab4 positions let NextChannel move to the next item of whichever list is in
' use. Full screen moves dpContainer out of the layout and into the window. In windowed mode
' timer6 rotates the slideshow banner in img1. In full screen, timer8 and timer10 rotate the side
' banners that addimagetobanner loads from the ads profile in `pro`, so `pro` must be set before
' those banners can load. Nearly every method swallows its exceptions and keeps the screen as it
' was.
Imports System.Globalization
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' The window's root grid. fullscr takes layoutroot and layouttab out of it, and closefullscr
    ''' puts them back, layoutroot first and then layouttab.
    ''' </summary>
    Friend WithEvents layoutroot1 As Grid
    Friend WithEvents layoutroot As Grid
    ''' <summary>
    ''' Holds both players. In full screen it is detached from layoutroot and becomes the window's
    ''' whole content.
    ''' </summary>
    Friend WithEvents dpContainer As Grid
    ''' <summary>
    ''' Plays advert clips. m_MediaEnded can replace it with a new MediaElement, so any earlier
    ''' reference to it, such as ml12, keeps pointing at the discarded element.
    ''' </summary>
    Friend WithEvents Mlad As MediaElement
    Friend WithEvents Ml As MediaElement
    ''' <summary>
    ''' Caption naming the channel or replay. Every place that shows it also starts timer2, which
    ''' hides it again five seconds later.
    ''' </summary>
    Friend WithEvents lbChannelShow As Label
    Friend WithEvents imgbanner1 As Image
    Friend WithEvents imgbanner2 As Image
    Friend WithEvents cmdplaybt As Button
    Friend WithEvents playicon As Image
    Friend WithEvents seekbar As Slider
    Friend WithEvents img1 As Image
    Friend WithEvents layouttab As Grid
    Friend WithEvents DG As DataGrid
    Friend WithEvents DGfavo As DataGrid
    Friend WithEvents cbobandwith As ComboBox
    Friend WithEvents cbochannel As ComboBox
    Friend WithEvents cbobitrate As ComboBox
    Friend WithEvents cbotime As ComboBox
    Friend WithEvents dp As DatePicker
    Friend WithEvents cbocategory As ComboBox
    Friend WithEvents g1 As Grid
    Friend WithEvents txtTitle As TextBox
    Friend WithEvents txtyear As TextBox
    Friend WithEvents txtauthor As TextBox
    Friend WithEvents txtlanguage As TextBox
    Friend WithEvents txtcountry As TextBox
    Friend WithEvents cbofbitrate As ComboBox
    Friend WithEvents cbofbitrate1 As ComboBox
    Friend WithEvents cbochapter As ComboBox
    Friend WithEvents g2 As Grid
    Friend WithEvents dgf1 As DataGrid
    Friend WithEvents g3 As Grid
    Friend WithEvents dgf2 As DataGrid

    ''' <summary>
    ''' Source of every channel, bandwidth, banner, advert and VOD request in this window.
    ''' </summary>
    Dim apiClient As API = New API()
    ''' <summary>
    ''' Channel list used for lookups by channel ID. Its SelectedChannelID and SelectedChannel drive
    ''' the live bandwidth list.
    ''' </summary>
    Dim cc As ChannelCollection
    ''' <summary>
    ''' bc holds the live bandwidths of the selected channel; rbc holds the replay bandwidths of the
    ''' replay channel.
    ''' </summary>
    Dim bc As BandwidthCollection
    Dim rbc As BandwidthCollection
    ''' <summary>
    ''' Advert clips played one after another in Mlad. pt is the index of the clip playing now.
    ''' </summary>
    Dim clips As clsClipCollection
    ''' <summary>
    ''' Free VOD items of the current category. It is also cbochapter's ItemsSource, and addstring
    ''' looks items up by ID in it.
    ''' </summary>
    Dim fd As clsFreeVODCollection
    Dim sc As clsSubCategoryCollection
    ''' <summary>
    ''' Ads profile of the current channel. StartIn and AdsInterval are in milliseconds and set the
    ''' intervals of timer8 and timer10. LeftPartID and RigthPartID choose which banners
    ''' addimagetobanner fetches.
    ''' </summary>
    Dim pro As clsAdsProfile
    Dim pt As Integer
    Dim livechannel As String
    ''' <summary>
    ''' False only while addtocboFreeVODbandwith rebinds a bitrate list, so that
    ''' cbofbitrate_SelectionChanged does not start playback during the rebind.
    ''' </summary>
    Dim fdchek As Boolean
    Dim uri As String
    Dim ml12 As MediaElement
    ''' <summary>
    ''' False only while the live bandwidth list is being rebound, and True again once the new list
    ''' is in place.
    ''' </summary>
    Dim bandwidthReady As Boolean
    Dim f1 As Boolean
    ''' <summary>
    ''' NextChannel reads this as 1 for the channel grid DG, 2 for replay hours, 3 for the
    ''' favourites grid DGfavo and 4 for free VOD chapters. cmdFeplay_Click sets it to 4.
    ''' </summary>
    Dim tab As Integer
    ''' <summary>
    ''' Current positions in DG, DGfavo, cbotime and cbochapter (tabs 1, 3, 2 and 4). NextChannel
    ''' advances each one and wraps it back to 0.
    ''' </summary>
    Dim indxtab1 As Integer
    Dim indxtab3 As Integer
    Dim indxtab2 As Integer
    Dim indxtab4 As Integer
    Dim pauseAllowed As Boolean
    Dim internet As Boolean
    Dim checkmini As Boolean
    ''' <summary>
    ''' True while an advert is showing (showad) and False once the stream is back (showml).
    ''' </summary>
    Dim labelshow As Boolean
    Dim IsEvent As Boolean
    ''' <summary>
    ''' True means the player is paused and the button shows the play icon; PlayButton flips it on
    ''' every click.
    ''' </summary>
    Dim play As Boolean
    Dim fullscreen As Boolean
    Dim link As String
    Dim chid As String
    Dim ch As String
    Dim livbanwidth As String
    ''' <summary>
    ''' One-shot timer: it stops itself on its first tick and hides lbChannelShow five seconds after
    ''' being started.
    ''' </summary>
    Dim WithEvents timer2 As New System.Windows.Threading.DispatcherTimer With {.Interval = TimeSpan.FromSeconds(5)}
    ''' <summary>
    ''' One-shot delay before the first full-screen side banners appear. NextChannel sets its
    ''' interval from pro.StartIn.
    ''' </summary>
    Dim WithEvents timer8 As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Repeating timer that rotates the side banners every pro.AdsInterval milliseconds once timer8
    ''' has fired.
    ''' </summary>
    Dim WithEvents timer10 As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Position in id of the slideshow banner shown now.
    ''' </summary>
    Dim ctr As Integer
    ''' <summary>
    ''' Windowed-mode slideshow that moves to the next banner every 10 seconds. It is stopped in
    ''' full screen and restarted by closefullscr.
    ''' </summary>
    Dim WithEvents timer6 As New System.Windows.Threading.DispatcherTimer With {.Interval = TimeSpan.FromSeconds(10)}
    Dim ban As clsBannerCollection
    ''' <summary>
    ''' Ad IDs of the slideshow banners, in the order forformload receives them.
    ''' </summary>
    Dim id() As Integer
    ''' <summary>
    ''' Ad IDs of the left and right full-screen banners. cleararray resets each to a single 0
    ''' before addimagetobanner fills them.
    ''' </summary>
    Dim idleft() As Integer
    Dim idrigth() As Integer
    ''' <summary>
    ''' Positions in idleft and idrigth of the banners now shown. They are reset to 0 whenever the
    ''' banner cycle restarts.
    ''' </summary>
    Dim _intCurrentImageIndex1 As Integer
    Dim _intCurrentImageIndex2 As Integer
    Dim banrigth As clsBannerCollection
    Dim banleft As clsBannerCollection

    ''' <summary>
    ''' Moves the active tab to its next item, wrapping to the first after the last. It returns at
    ''' once when internetchecking leaves internet True. Tabs 1 and 3 only change the grid selection
    ''' here; tab 2 builds and plays the next replay hour, and tab 4 plays the next chapter. Any
    ''' exception ends the method silently.
    ''' </summary>
    Public Sub NextChannel()

        internetchecking()
        If internet = True Then
            Exit Sub
        Else
            seekbar.Value = 0
        End If
        Try
            ' change when  fullscreen
            If fullscreen = True Then
                timer2.Stop()
                timer10.Stop()
                timer8.Start()

                _intCurrentImageIndex1 = 0
                _intCurrentImageIndex2 = 0

            End If

            If tab = 1 Then
                ' If channels tab is selected
                If (DG.Items.Count - 1 = indxtab1) Then

                    indxtab1 = 0
                    DG.SelectedIndex = indxtab1

                Else
                    indxtab1 = indxtab1 + 1
                    DG.SelectedIndex = indxtab1

                End If

            ElseIf tab = 2 Then

                ' cbotime holds the 24 hours, so 11:00 PM (index 23) wraps to 12:00 AM (index 0).
                ' dp is not changed, so the replay stays on the same day.
                If indxtab2 = cbotime.Items.Count - 1 Then

                    indxtab2 = 0
                    cbotime.Text = cbotime.Items(indxtab2)

                Else
                    indxtab2 = indxtab2 + 1
                    cbotime.Text = cbotime.Items(indxtab2)
                End If
                Dim c As Date = dp.SelectedDate
                ' This local ch hides the field of the same name for the rest of this branch.
                Dim ch As String = cbochannel.SelectedValue
                sendchannelid = ch
                ' The channel's ads profile is loaded first, because the timer intervals and
                ' addimagetobanner read from pro.
                pro = apiClient.GetAdsProfile(cc.FindAdsProfileIDbychannelID(ch))
                timer8.Interval = TimeSpan.FromMilliseconds(pro.StartIn)
                timer10.Interval = TimeSpan.FromMilliseconds(pro.AdsInterval)
                addimagetobanner()
                rbc = apiClient.GetReplayBandwidth(ch)
                ' The hour text, for example "02:00 PM", is parsed into a Date with time 14:00.
                ' GetReplayPlaylist receives it together with the day in c.
                Dim m As Date = Convert.ToDateTime(cbotime.Items(indxtab2))
                lbChannelShow.Visibility = Visibility.Visible
                ' Builds the caption from the channel name, the bitrate with its bracket removed
                ' by clearban, the day as dd-MMM-yy and the hour text.
                lbChannelShow.Content = "Replay " & cc.FindChannelByID(cbochannel.SelectedValue).ChannelName & " (" & (clearban(cbobitrate.SelectedItem)) & ")" & " " & Format(dp.SelectedDate, "dd-MMM-yy") & " " & cbotime.SelectedItem

                timer2.Start()
                Ml.Source = New Uri(apiClient.GetReplayPlaylist(ch, rbc.FindBandwidthID(cbobitrate.SelectedItem), c, m))

                Ml.Play()
            ElseIf tab = 3 Then

                If (DGfavo.Items.Count - 1 = indxtab3) Then

                    indxtab3 = 0
                    DGfavo.SelectedIndex = indxtab3

                Else
                    indxtab3 = indxtab3 + 1
                    DGfavo.SelectedIndex = indxtab3

                End If

            ElseIf tab = 4 Then

                ' Chapters advance while the window is enabled, and each new chapter starts with
                ' ban 0.
                If Me.IsEnabled = True Then
                    If cbochapter.Items.Count - 1 = indxtab4 Then

                        indxtab4 = 0

                        cbochapter.SelectedIndex = indxtab4

                    Else
                        indxtab4 = indxtab4 + 1

                        cbochapter.SelectedIndex = indxtab4
                    End If

                    ' Chapters always start at ban 0, which playFreeVOD only uses for event
                    ' playlists.
                    Call playFreeVOD(cbochapter.SelectedValue, 0)

                End If

            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' A value starting with "(" keeps its next four characters, so "(512k)" becomes "512k" and
    ''' "(1.5Mb)" becomes "1.5M". Anything else is returned unchanged.
    ''' </summary>
    Function clearban(ByVal a As String) As String

        If Strings.Left(a, 1) = "(" Then
            ' Mid counts from 1, so starting at 2 skips the opening bracket and takes at most four
            ' characters.
            a = Mid(a, 2, 4)
        End If
        Return a
    End Function

    ''' <summary>
    ''' Caption font size for live TV (20). replayshow uses 15 for replays.
    ''' </summary>
    Public Sub livetvshow()

        lbChannelShow.FontSize = 20

    End Sub
    Public Sub replayshow()


        lbChannelShow.FontSize = 15

    End Sub

    Public Sub datapicker()

        Try

            ' A CultureInfo built from the culture's name is a writable copy, whereas the current
            ' culture object may be read-only. The copy is changed and then set as the thread's
            ' culture.
            Dim info As New CultureInfo(Thread.CurrentThread.CurrentCulture.[Name])
            info.DateTimeFormat.ShortDatePattern = "dd/MMM/yyyy"
            info.DateTimeFormat.DateSeparator = "/"
            ' From here on, date formatting and parsing on this thread, including the DatePicker's
            ' short date, use the dd/MMM/yyyy pattern with "/" as separator.
            Thread.CurrentThread.CurrentCulture = info

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Makes the video fill the screen and shows the two side banners. The fullscreen flag makes a
    ''' second call do nothing beyond making the banners visible again.
    ''' </summary>
    Public Sub fullscr()

        Try

            imgbanner1.Visibility = Visibility.Visible

            imgbanner2.Visibility = Visibility.Visible
            If fullscreen = False Then
                dpContainer.Background = Brushes.Black

                layoutroot1.Children.Remove(layouttab)

                layoutroot1.Children.Remove(layoutroot)
                ' dpContainer must leave layoutroot before it becomes the window's Content,
                ' because a WPF element can have only one logical parent.
                layoutroot.Children.Remove(dpContainer)
                Me.WindowState = System.Windows.WindowState.Maximized
                Me.Content = dpContainer

                ' The size is copied from the window right after it is maximized.
                dpContainer.Height = Me.Height
                dpContainer.Width = Me.Width
                dpContainer.Margin = New Thickness(0, 0, 0, 0)

                fullscreen = True

                Ml.Margin = New Thickness(0, 0, 0, 0)

                ' Loads the banner IDs for the current profile. timer8 shows the first banners
                ' after its delay, and the windowed slideshow is paused meanwhile. If pro is
                ' Nothing, the exception is caught here and the timers are left untouched.
                addimagetobanner()
                timer8.Start()

                timer6.Stop()


                checkmini = True
            End If


        Catch ex As Exception


        End Try

    End Sub
    ''' <summary>
    ''' Reverses fullscr: it hides and clears both side banners, puts the panels back into the
    ''' window, restores the fixed 704 by 400 player box and its margin, stops the banner timers and
    ''' restarts the slideshow.
    ''' </summary>
    Public Sub closefullscr()
        Try

            imgbanner1.Visibility = Visibility.Hidden

            imgbanner2.Visibility = Visibility.Hidden
            If fullscreen = True Then
                fullscreen = False
                Me.WindowState = Windows.WindowState.Normal
                Me.Content = layoutroot1

                ' The panels go back in their original order, and dpContainer can be re-added to
                ' layoutroot only now that it is no longer the window's Content.
                layoutroot1.Children.Add(layoutroot)
                layoutroot1.Children.Add(layouttab)
                layoutroot.Children.Add(dpContainer)


                dpContainer.Height = 400
                dpContainer.Width = 704
                Ml.Margin = New Thickness(2, 2, 0, 0)

                Ml.Play()

                dpContainer.Margin = New Thickness(13, 46, 13, 0)

                Ml.Play()

                timer8.Stop()

                timer6.Start()

                timer10.Stop()
                imgbanner1.Source = Nothing
                imgbanner2.Source = Nothing
                _intCurrentImageIndex1 = 0
                _intCurrentImageIndex2 = 0

                checkmini = False

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Toggles pause and play. The icon and tooltip show the action the next click will perform.
    ''' Resuming also shows the replay caption, built from a channel list fetched again on each
    ''' click.
    ''' </summary>
    Public Sub PlayButton()

        Try

            Dim ch As ChannelCollection
            Dim Image As Windows.Media.Imaging.BitmapImage = New Windows.Media.Imaging.BitmapImage
            ch = apiClient.GetChannelList(usrname)

            pauseAllowed = False

            ' play False means the player is running, so this click pauses it and swaps in the
            ' play icon.
            If play = False Then


                Image.BeginInit()
                Image.UriSource = New Uri("/teltatec;component/Images/playericon.png", UriKind.Relative)
                Image.EndInit()

                cmdplaybt.ToolTip = "Play"
                playicon.Source = Image
                Ml.Pause()
                play = True


            ElseIf play = True Then
                Image.BeginInit()
                Image.UriSource = New Uri("/teltatec;component/Images/paus.png", UriKind.Relative)
                Image.EndInit()
                cmdplaybt.ToolTip = "Pause"
                playicon.Source = Image
                Ml.Play()
                play = False
                lbChannelShow.Visibility = Visibility.Visible
                lbChannelShow.Content = "Replay " & ch.FindChannelByID(cbochannel.SelectedValue).ChannelName & " (" & (clearban(cbobitrate.SelectedItem)) & ")" & " " & Format(dp.SelectedDate, "dd-MMM-yy") & " " & cbotime.SelectedItem
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Fills cbotime with the 24 hours of a day and selects the first one.
    ''' </summary>
    Public Sub createtime()

        Try

            Dim k As Integer = 0

            Dim t As String

            For i As Integer = 0 To 23

                ' Pads the hour to two digits: k = 7 gives "07 : 00 ", and k = 13 gives "13 : 00
                ' ".
                t = Strings.Right("00" & k, 2) & " : 00 "

                ' The parsed time is shown in 12-hour form: 0 becomes "12:00 AM" and 13 becomes
                ' "01:00 PM".
                cbotime.Items.Add(Format(Convert.ToDateTime(t), "hh:mm tt"))
                k = k + 1

            Next
            cbotime.FontSize = 14
            cbotime.Text = cbotime.Items(0)
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Returns False when the chosen hour appears among the channel's replay times for the date in
    ''' dp, and True when it does not. Any exception also gives False.
    ''' </summary>
    Function checkReplay() As Boolean

        Dim rbc As New BandwidthCollection
        Dim c As Integer

        Try

            rbc = apiClient.GetReplayBandwidth(ch)
            c = rbc.FindBandwidthID(cbobitrate.SelectedItem)
            f1 = True
            If f1 = True Then
                Dim d As Date = dp.SelectedDate
                Dim rt As Dictionary(Of Date, String)
                ' The API takes the day as yyyy-MM-dd. Each returned time is reformatted as "hh:mm
                ' tt" so that it can be compared with cbotime's text, for example "03:00 PM".
                rt = apiClient.GetReplayTime(ch, c, d.ToString("yyyy-MM-dd"))

                For Each k As KeyValuePair(Of Date, String) In rt
                    Dim nt As String = Format(Convert.ToDateTime(k.Value), "hh:mm tt")
                    If nt = cbotime.Text Then
                        Return False
                    End If

                Next
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Shows the slideshow banner with ad ID i in img1. If the ID or its URL fails, the exception
    ''' is swallowed and img1 keeps its previous image.
    ''' </summary>
    Sub PlaySlideShow(ByVal i As Integer)

        Try
            Dim Image As Windows.Media.Imaging.BitmapImage = New Windows.Media.Imaging.BitmapImage
            Dim l As String = ""

            Image.BeginInit()
            l = ban.FindFileUrlbyID(i)
            Debug.WriteLine(l)
            Image.UriSource = New Uri(l, UriKind.RelativeOrAbsolute)
            Image.EndInit()
            img1.Source = Image

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Fetches the slideshow banners for this user and screen size, records their ad IDs in order,
    ''' shows the first and starts the 10-second rotation.
    ''' </summary>
    Sub forformload()

        Try


            ban = apiClient.GetBanner(usrname, myscreensize)
            Dim c As Integer = -1
            Dim i As clsBanner
            For Each i In ban
                c = c + 1
                ' The array grows by one element per banner, so n banners give indices 0 to n-1.
                ReDim Preserve Me.id(c)
                Me.id(c) = i.Adid
            Next

            ctr = 0


            ' With no banners, id is still Nothing, so this line throws and timer6 is never
            ' started.
            PlaySlideShow(Me.id(0))
            timer6.Start()


        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Loads the ad IDs of the full-screen banners for the current profile. The right side is
    ''' filtered by the current channel, and the left side is requested with an empty channel. pro
    ''' must already be set.
    ''' </summary>
    Sub addimagetobanner()

        ' After the reset, a side with no banners keeps the single ID 0.
        cleararray()

        Dim cr As Integer = -1
        Dim cl As Integer = -1
        banrigth = apiClient.GetallBanner(usrname, myscreensize, sendchannelid, pro.RigthPartID)


        For Each bn1 In banrigth
            cr = cr + 1
            ReDim Preserve Me.idrigth(cr)
            Me.idrigth(cr) = bn1.Adid
        Next

        banleft = apiClient.GetallBanner(usrname, myscreensize, "", pro.LeftPartID)
        For Each bn2 In banleft
            cl = cl + 1
            ReDim Preserve Me.idleft(cl)
            Me.idleft(cl) = bn2.Adid
        Next

    End Sub
    ''' <summary>
    ''' Returns a new collection holding only the favourited channels of cc. It is empty if none are
    ''' favourited.
    ''' </summary>
    Function addFavorite() As chfavoriteCollection
        Dim chf As New chfavoriteCollection
        For Each ch As Channel In cc
            If ch.IsFavorited = True Then
                chf.Add(New chfavorite(ch.ChannelID, ch.ChannelName, ch.LogoURL, ch.DefaultBandwidthID, ch.IsFavorited))
            End If

        Next
        Return chf
    End Function
    ''' <summary>
    ''' Plays the first advert clip when there are any. Otherwise it goes straight to a fixed
    ''' channel in row 4 of DG and binds that channel's bandwidths, with its default selected.
    ''' </summary>
    Sub addclip()

        If clips.Count <> 0 Then

            Mlad.LoadedBehavior = MediaState.Manual
            Mlad.UnloadedBehavior = MediaState.Manual
            ml12 = Mlad
            Mlad.Source = New Uri(clips(0).URL)
            link = clips(0).Link

            Call showad()

            ' Once the clip ends, m_MediaEnded decides whether to loop the adverts or switch to
            ' the live channel.
            AddHandler Mlad.MediaEnded, AddressOf m_MediaEnded

        Else
            indxtab1 = 4
            DG.SelectedIndex = 4
            cc.SelectedChannelID = "bayontv"
            sendchannelid = "bayontv"
            chid = cc.SelectedChannelID
            If cc.SelectedChannel IsNot Nothing Then
                bandwidthReady = False
                bc = apiClient.GetChannelBandwidth(cc.SelectedChannelID)
                cbobandwith.ItemsSource = bc
                cbobandwith.DisplayMemberPath = "BandwidthName"
                cbobandwith.SelectedValuePath = "BandwidthID"
            End If

            bandwidthReady = True

            cbobandwith.Text = bc.FindBandwidthByID(cc.SelectedChannel.DefaultBandwidthID).BandwidthName

            ' livbanwidth keeps the ID of the channel's default bandwidth.
            livbanwidth = bc.FindBandwidthByID(cc.SelectedChannel.DefaultBandwidthID).BandwidthID
            lbChannelShow.Visibility = Visibility.Visible

            timer2.Start()


            ' The caption is the channel name followed by the bandwidth name in brackets; a name
            ' such as "(512k)" is first stripped of its own bracket by clearban.
            lbChannelShow.Content = DirectCast((DG.SelectedItem), Channel).ChannelName & " (" & (clearban(bc.FindBandwidthByID(cbobandwith.SelectedValue).BandwidthName)) & ")"

        End If

    End Sub

    ''' <summary>
    ''' Runs when an advert clip ends. A clip that is not looping hands over to the live channel
    ''' named by the clip, or to the fixed fallback channel. A looping clip advances to the next
    ''' clip, wrapping after the last.
    ''' </summary>
    Sub m_MediaEnded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If clips(pt).IsLoop = False Then
            If clips(pt).ChannelID <> "" Then
                ' An empty ChannelID leaves livechannel with whatever value it already had.
                livechannel = clips(pt).ChannelID

            End If
            showml()

            If livechannel <> "" Then
                ' Selects the DG row whose channel matches. If no row matches, the selection stays
                ' as it was, but cc still switches to livechannel.
                For i = 0 To DG.Items.Count - 1
                    If DirectCast((DG.Items(i)), Channel).ChannelID = livechannel Then
                        DG.SelectedIndex = i
                        indxtab1 = i
                        Exit For

                    End If
                Next
                cc.SelectedChannelID = livechannel
                sendchannelid = livechannel
            Else
                indxtab1 = 4
                DG.SelectedIndex = 4
                cc.SelectedChannelID = "bayontv"
                sendchannelid = "bayontv"
            End If


            chid = cc.SelectedChannelID
            If cc.SelectedChannel IsNot Nothing Then
                ' bandwidthReady is False only while the bandwidth list is rebound and is set True
                ' once the new list is in place.
                bandwidthReady = False
                bc = apiClient.GetChannelBandwidth(cc.SelectedChannelID)
                cbobandwith.ItemsSource = bc
                cbobandwith.DisplayMemberPath = "BandwidthName"
                cbobandwith.SelectedValuePath = "BandwidthID"
            End If
            bandwidthReady = True
            ' An unknown channel leaves the caption hidden and the timer stopped.
            If cc.SelectedChannel Is Nothing Then Exit Sub

            cbobandwith.Text = bc.FindBandwidthByID(cc.SelectedChannel.DefaultBandwidthID).BandwidthName

            livbanwidth = bc.FindBandwidthByID(cc.SelectedChannel.DefaultBandwidthID).BandwidthID
            lbChannelShow.Visibility = Visibility.Visible

            timer2.Start()

            lbChannelShow.Content = DirectCast((DG.SelectedItem), Channel).ChannelName & " (" & (clearban(bc.FindBandwidthByID(cbobandwith.SelectedValue).BandwidthName)) & ")"
        Else
            ' With 3 clips, pt moves 0 to 1 to 2, and from 2 it falls through to the last branch,
            ' which restarts at clip 0.
            If pt < clips.Count - 1 Then
                pt = pt + 1
                Mlad.Source = New Uri(clips(pt).URL)
                link = clips(pt).Link

                Mlad.Play()
            ElseIf clips.Count = 1 Then

                ' A single looping clip is replayed by building a fresh MediaElement with the same
                ' layout, spanning two grid rows. The handler is attached to the new element
                ' because the old one is discarded.
                Mlad.Close()
                dpContainer.Children.Remove(Mlad)
                Mlad = New MediaElement
                Mlad.UnloadedBehavior = MediaState.Manual
                Mlad.LoadedBehavior = MediaState.Manual
                Mlad.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
                Mlad.VerticalAlignment = System.Windows.VerticalAlignment.Center
                Mlad.Margin = New Thickness(2, 2, 0, 0)
                Mlad.Stretch = Stretch.Uniform
                Mlad.UpdateLayout()
                Mlad.StretchDirection = System.Windows.Controls.StretchDirection.Both
                dpContainer.Children.Add(Mlad)
                Grid.SetRowSpan(Mlad, 2)
                Mlad.Position = TimeSpan.FromSeconds(0)
                uri = clips(0).URL

                Mlad.Source = New Uri(clips(0).URL)
                link = clips(0).Link
                Mlad.Play()
                AddHandler Mlad.MediaEnded, AddressOf m_MediaEnded

            Else
                pt = 0
                Mlad.Source = New Uri(clips(pt).URL)
                link = clips(pt).Link

                Mlad.LoadedBehavior = MediaState.Manual
                Mlad.Position = TimeSpan.FromSeconds(0)

                Mlad.Play()
            End If

        End If


    End Sub
    ''' <summary>
    ''' Shows the stream player and stops the advert player. showad below does the opposite.
    ''' </summary>
    Sub showml()
        labelshow = False
        Ml.Visibility = Visibility.Visible
        Mlad.Visibility = Visibility.Hidden

        Ml.Play()
        Mlad.Stop()


    End Sub
    Sub showad()
        labelshow = True

        Ml.Visibility = Visibility.Hidden
        Mlad.Visibility = Visibility.Visible

        Ml.Stop()
        Mlad.Play()


    End Sub
    Sub cleararray()

        ' ReDim without Preserve leaves each array with one element, holding 0.
        ReDim idrigth(0)
        ReDim idleft(0)


    End Sub
    ''' <summary>
    ''' Fills the category combo box and selects the first category. That selection raises
    ''' cbocategory_SelectionChanged, which loads the category's videos.
    ''' </summary>
    Sub addcbocategory()
        Dim cg As clsCategoryCollection
        cg = apiClient.GetFreeVODCategory()

        For Each c As clsCategory In cg

            cbocategory.Items.Add(c)

        Next
        cbocategory.DisplayMemberPath = "Categoryname"
        cbocategory.SelectedValuePath = "ID"

        cbocategory.SelectedIndex = 0

    End Sub
    ''' <summary>
    ''' When t is False, loads the VODs of category id into fd and dgf1. When t is True, loads the
    ''' subcategories of id into dgf2. Each grid is cleared first.
    ''' </summary>
    Sub addtoDatagrid(ByVal t As Boolean, ByVal id As Integer)
        If t = False Then
            dgf1.Items.Clear()
            fd = apiClient.GetFreeVOD(id)
            Dim c As clsFreeVOD
            For Each c In fd

                dgf1.Items.Add(c)

            Next
            dgf1.SelectedValuePath = "VODID"

            ' Requires dgf1 to have at least one column; otherwise this line throws.
            dgf1.Columns(0).Width = 160
        Else
            dgf2.Items.Clear()
            sc = apiClient.GetSubCategory(id)
            Dim d As clsSubCategory
            For Each d In sc
                dgf2.Items.Add(d)
            Next
            dgf2.SelectedValuePath = "ID"
        End If


    End Sub
    ''' <summary>
    ''' The ID must belong to the current fd, because the lookup searches only that collection.
    ''' </summary>
    Sub addstring(ByVal id As Integer)
        Dim vod As clsFreeVOD
        vod = fd.FindVODbyid(id)
        Call cleartextbox()
        txtTitle.Text = vod.Title1
        txtauthor.Text = vod.Author
        txtyear.Text = vod.Year
        txtcountry.Text = vod.Country
        txtlanguage.Text = vod.Language

    End Sub
    ''' <summary>
    ''' Binds the bitrates of VOD id to cbofbitrate when b is False, or to cbofbitrate1 when b is
    ''' True.
    ''' </summary>
    Sub addtocboFreeVODbandwith(ByVal id As Integer, ByVal b As Boolean)
        Dim fbc As clsFreeVODBandwithCollection
        fbc = apiClient.GetFreeVODBandwith(id)
        ' Setting ItemsSource can raise SelectionChanged. While fdchek is False,
        ' cbofbitrate_SelectionChanged does not play.
        fdchek = False
        If b = False Then
            cbofbitrate.ItemsSource = fbc
            cbofbitrate.DisplayMemberPath = "BandwithName"
            cbofbitrate.SelectedValuePath = "BanID"
        Else
            cbofbitrate1.ItemsSource = fbc
            cbofbitrate1.DisplayMemberPath = "BandwithName"
            cbofbitrate1.SelectedValuePath = "BanID"
        End If
        fdchek = True
    End Sub
    Sub cleartextbox()
        txtauthor.Clear()
        txtcountry.Clear()
        txtlanguage.Clear()
        txtTitle.Clear()
        txtyear.Clear()

    End Sub
    ''' <summary>
    ''' Shows g1 (video details), g2 (video list) or g3 (subcategories) and hides the other two. Any
    ''' other string changes nothing.
    ''' </summary>
    Sub changgird(ByVal g As String)
        If g = "g1" Then
            g1.Visibility = Visibility.Visible
            g2.Visibility = Visibility.Hidden
            g3.Visibility = Visibility.Hidden
        ElseIf g = "g2" Then
            g1.Visibility = Visibility.Hidden
            g2.Visibility = Visibility.Visible
            g3.Visibility = Visibility.Hidden
        ElseIf g = "g3" Then
            g1.Visibility = Visibility.Hidden
            g2.Visibility = Visibility.Hidden
            g3.Visibility = Visibility.Visible
        End If


    End Sub
    ''' <summary>
    ''' IsEvent chooses between the plain VOD playlist and the event playlist. Only the event
    ''' playlist uses ban.
    ''' </summary>
    Sub playFreeVOD(ByVal vid As Integer, ByVal ban As Integer)

        If IsEvent = False Then
            Ml.Source = New Uri(apiClient.GetFreeVODPlaylist(vid))

            Ml.Play()
        Else
            Ml.Source = New Uri(apiClient.GetEvenplaylist(vid, ban))

            Ml.Play()
        End If
    End Sub

#Region "Timers"
    ''' <summary>
    ''' The seek bar and the time follow the player, except while the seek bar's thumb is held.
    ''' </summary>
    Private Sub timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer.Tick
        If isDragging Then Exit Sub
        ' Before media opens, or for a stream without a known length, there is no TimeSpan, so the
        ' previous maximum stays.
        If Ml.NaturalDuration.HasTimeSpan Then
            seekbar.Maximum = Ml.NaturalDuration.TimeSpan.TotalSeconds
        End If
        seekbar.Value = Ml.Position.TotalSeconds
        ' The colons are escaped as the TimeSpan custom format requires; 3725 seconds shows as
        ' 01:02:05.
        lbtime.Content = Ml.Position.ToString("hh\:mm\:ss")
    End Sub

    Private Sub timer2_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer2.Tick
        timer2.Stop()
        lbChannelShow.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' One-shot timer that hides lbTop on its first tick.
    ''' </summary>
    Private Sub timer3_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer3.Tick
        timer3.Stop()
        lbTop.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' The next banner of the slideshow, the first again after the last.
    ''' </summary>
    Private Sub timer6_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer6.Tick
        ' id stays Nothing when forformload found no banners. With 4 IDs, ctr 3 wraps to 0.
        If id Is Nothing Then Exit Sub
        ctr = (ctr + 1) Mod id.Length
        PlaySlideShow(id(ctr))
    End Sub

    ''' <summary>
    ''' In full screen, the ads profile's StartIn after a channel starts: the first left and right
    ''' banners; timer10 then changes them every AdsInterval.
    ''' </summary>
    Private Sub timer8_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer8.Tick
        ' One-shot timer: it always starts both sides from their first ID, which exists after
        ' cleararray even with no banners.
        timer8.Stop()
        _intCurrentImageIndex1 = 0
        _intCurrentImageIndex2 = 0
        showbanner(imgbanner1, banleft, idleft(0))
        showbanner(imgbanner2, banrigth, idrigth(0))
        timer10.Start()
    End Sub

    Private Sub timer10_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer10.Tick
        ' Each side wraps on its own length. With 3 left and 2 right banners, the left goes 1, 2,
        ' 0 while the right goes 1, 0, 1.
        _intCurrentImageIndex1 = (_intCurrentImageIndex1 + 1) Mod idleft.Length
        _intCurrentImageIndex2 = (_intCurrentImageIndex2 + 1) Mod idrigth.Length
        showbanner(imgbanner1, banleft, idleft(_intCurrentImageIndex1))
        showbanner(imgbanner2, banrigth, idrigth(_intCurrentImageIndex2))
    End Sub

    ''' <summary>
    ''' A missing ID or a bad URL is swallowed, so the image keeps its previous banner.
    ''' </summary>
    Sub showbanner(ByVal img As Image, ByVal b As clsBannerCollection, ByVal adid As Integer)
        Try
            changeIcon(img, b.FindFileUrlbyID(adid))
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Tabs, window buttons, player and settings"
    ''' <summary>
    ''' Shows the chosen tab's panel, with its button's _shadow icon, and hides the others.
    ''' </summary>
    Private Sub tab_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cmd1.Click, cmd2.Click, cmd3.Click, cmdsetting.Click
        ' The four arrays line up by position. The sender is matched by reference, so clicking
        ' cmd2 shows Tab2 and gives imgReplay "replay_shadow.png", while the other three get their
        ' plain icons.
        Dim buttons() As Object = {cmd1, cmd2, cmd3, cmdsetting}
        Dim tabs() As Grid = {Tab1, Tab2, Tab3, Tab4}
        Dim icons() As Image = {imgLive, imgReplay, imgFavo, imgsetting}
        Dim names() As String = {"tvlive", "replay", "freevod", "setting"}
        For i As Integer = 0 To 3
            Dim chosen As Boolean = sender Is buttons(i)
            tabs(i).Visibility = If(chosen, Visibility.Visible, Visibility.Hidden)
            changeIcon(icons(i), "/teltatec;component/Images/" & names(i) & If(chosen, "_shadow.png", ".png"))
        Next
    End Sub

    Private Sub closetab_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cmdcloselive.Click, cmdcloseRplay.Click, cmdcloseFvo.Click, cmdclosesitting.Click
        ' Hides the close button's parent, so each close button must sit directly inside the panel
        ' it closes.
        CType(CType(sender, FrameworkElement).Parent, UIElement).Visibility = Visibility.Hidden
    End Sub

    Private Sub cmdMin_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cmdMin.Click
        ' When chmi is checked, minimizing goes to the tray instead.
        If chmi.IsChecked Then
            tray_Click(sender, e)
        Else
            Me.WindowState = WindowState.Minimized
        End If
    End Sub

    Private Sub cmdMax_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cmdMax.Click
        fullscr()
    End Sub

    Private Sub cmdsound_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cmdsound.Click
        soundmute(sender, Nothing)
    End Sub

    Private Sub cmdplaybt_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cmdplaybt.Click
        PlayButton()
    End Sub

    ''' <summary>
    ''' Switches the live tab between all channels (DG) and the favourites (DGfavo).
    ''' </summary>
    Private Sub cmdshowlist_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cmdshowlist.Click
        ' showlist True shows the favourites and hides the full channel list.
        showlist = Not showlist
        DG.Visibility = If(showlist, Visibility.Hidden, Visibility.Visible)
        DGfavo.Visibility = If(showlist, Visibility.Visible, Visibility.Hidden)
    End Sub

    ''' <summary>
    ''' Opens the service's page of the button (facebook, twitter, like) in the browser.
    ''' </summary>
    Private Sub social_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cmdfacebook.Click, cmdtwitter.Click, cmdlike.Click
        If InternetConnectionCheck.IsInternetConnected() = False Then
            MsgBox("Your Connection is down!" & vbNewLine & "Please, check your connection and try again!", MsgBoxStyle.Critical, "TeltaTec")
        Else
            ' The button's name minus its first three letters forms the page path, so
            ' "cmdfacebook" gives "facebook".
            System.Diagnostics.Process.Start("http://tvservice.example/" & CType(sender, FrameworkElement).Name.Substring(3))
        End If
    End Sub

    Private Sub chkauto_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles chkauto.Checked, chkauto.Unchecked
        chkend = chkauto.IsChecked
    End Sub

    ''' <summary>
    ''' While chkauto is checked, a replayed hour that ends goes on with the next hour.
    ''' </summary>
    Private Sub Ml_MediaEnded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Ml.MediaEnded
        ' Only replay playback moves on by itself; other tabs stop at the end of their media.
        If chkend And tab = 2 Then
            NextChannel()
        End If
    End Sub

    Private Sub chal_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles chal.Checked, chal.Unchecked
        Me.Topmost = chal.IsChecked
        ' Stored as the strings "1" and "0", as setray is.
        altop = If(chal.IsChecked, "1", "0")
    End Sub

    Private Sub chmi_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles chmi.Checked, chmi.Unchecked
        setray = If(chmi.IsChecked, "1", "0")
    End Sub

    Private Sub rfull_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles rfull.Checked
        ' radio records the chosen start mode: 1 for full screen, 2 for minimized, 3 for normal.
        radio = 1
        fullscr()
    End Sub

    Private Sub rmini_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles rmini.Checked
        radio = 2
        Me.WindowState = WindowState.Minimized
    End Sub

    Private Sub rnot_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles rnot.Checked
        radio = 3
        closefullscr()
    End Sub

    Private Sub imgbuttonplay_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles imgbuttonplay.MouseEnter
        changeIcon(imgbuttonplay, "/teltatec;component/Images/buttonplayover.png")
    End Sub

    Private Sub imgbuttonplay_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles imgbuttonplay.MouseLeave
        changeIcon(imgbuttonplay, "/teltatec;component/Images/buttonplay.png")
    End Sub

    Private Sub imgshowlist_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles imgshowlist.MouseEnter
        changeIcon(imgshowlist, "/teltatec;component/Images/showlistover.png")
    End Sub

    Private Sub imgshowlist_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles imgshowlist.MouseLeave
        changeIcon(imgshowlist, "/teltatec;component/Images/showlist.png")
    End Sub
#End Region

#Region "Free VOD"
    Private Sub cbocategory_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles cbocategory.SelectionChanged
        addtoDatagrid(False, cbocategory.SelectedValue)
        changgird("g2")
    End Sub

    Private Sub cmdseemore_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cmdseemore.Click
        addtoDatagrid(True, cbocategory.SelectedValue)
        changgird("g3")
    End Sub

    Private Sub dgf2_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles dgf2.SelectionChanged
        ' Clearing or rebinding dgf2 raises this event with no selection, so that case is ignored.
        If dgf2.SelectedIndex = -1 Then Exit Sub
        addtoDatagrid(False, dgf2.SelectedValue)
        changgird("g2")
    End Sub

    ''' <summary>
    ''' The chosen video's details and bitrates; cbochapter gets the same videos, this one chosen.
    ''' </summary>
    Private Sub dgf1_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles dgf1.SelectionChanged
        ' Clearing dgf1 in addtoDatagrid raises this event with index -1, which is ignored.
        If dgf1.SelectedIndex = -1 Then Exit Sub
        addstring(dgf1.SelectedValue)
        addtocboFreeVODbandwith(dgf1.SelectedValue, False)
        ' cbochapter is bound to the same fd that filled dgf1 in the same order, so the index
        ' carries over. Setting it raises cbochapter_SelectionChanged, which fills cbofbitrate1.
        cbochapter.ItemsSource = fd
        cbochapter.SelectedIndex = dgf1.SelectedIndex
        changgird("g1")
    End Sub

    ''' <summary>
    ''' Shows the chapter's details and bitrates; it plays nothing by itself.
    ''' </summary>
    Private Sub cbochapter_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles cbochapter.SelectionChanged
        If cbochapter.SelectedIndex = -1 Then Exit Sub
        ' Keeps NextChannel's chapter position in step with the user's choice.
        indxtab4 = cbochapter.SelectedIndex
        addstring(cbochapter.SelectedValue)
        addtocboFreeVODbandwith(cbochapter.SelectedValue, True)
    End Sub

    Private Sub cbofbitrate_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles cbofbitrate.SelectionChanged
        ' Plays only while the VOD tab is active and no rebind is in progress. A missing bitrate
        ' is sent as 0.
        If tab = 4 And fdchek Then
            playFreeVOD(cbochapter.SelectedValue, If(cbofbitrate.SelectedValue, 0))
        End If
    End Sub

    ''' <summary>
    ''' Plays the chosen chapter; as the replay does, the lists' selections are cleared so that
    ''' their handlers leave the player alone.
    ''' </summary>
    Private Sub cmdFeplay_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cmdFeplay.Click
        If cbochapter.SelectedIndex = -1 Then Exit Sub
        showml()
        ' From now on NextChannel and the bitrate handler act on the chapter list.
        tab = 4
        playFreeVOD(cbochapter.SelectedValue, If(cbofbitrate1.SelectedValue, 0))
        seekbar.Value = 0
        seekbar.IsEnabled = True
        cmdplaybt.IsEnabled = True
        DG.SelectedIndex = -1
        DGfavo.SelectedIndex = -1
    End Sub

    Private Sub cmdback_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cmdback.Click
        changgird("g2")
    End Sub

    Private Sub cmdFeplay_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles cmdFeplay.MouseEnter
        changeIcon(imgFeplay, "/teltatec;component/Images/feplayover.png")
    End Sub

    Private Sub cmdFeplay_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles cmdFeplay.MouseLeave
        changeIcon(imgFeplay, "/teltatec;component/Images/feplay.png")
    End Sub

    Private Sub imgback_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles imgback.MouseEnter
        changeIcon(imgback, "/teltatec;component/Images/backover.png")
    End Sub

    Private Sub imgback_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles imgback.MouseLeave
        changeIcon(imgback, "/teltatec;component/Images/back.png")
    End Sub
#End Region
End Class
