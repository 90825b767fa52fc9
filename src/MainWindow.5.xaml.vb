' Connects the window's markup to its code. As the WPF loader builds each markup element that has
' a connection id, it calls Connect with that id and the new object, and the matching branch
' stores the object in a field, attaches event handlers, or does both. Ids 2 to 14 are command
' bindings whose Executed events go to window methods. Ids 17 to 19 are menu items with Click
' handlers, and ids 34 and 38 are sliders whose thumb drags are routed to handlers. Check boxes
' created from templates (ids 73 and 75) arrive through the style-connector method instead, once
' for each created instance. Fields are filled in document order as the loader reaches their
' elements, so other code should read them only after loading finishes.
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.ComponentModel
Imports WPFFolderBrowser
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Input
Imports System.Windows.Resources
Imports System.Windows.Shapes

Partial Class MainWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector, System.Windows.Markup.IStyleConnector


    ''' <summary>
    ''' Dispatches on connectionId through a chain of separate If blocks that each end in Return, so
    ''' exactly one branch runs per call and the order of the blocks does not affect the result.
    ''' Each branch casts target to the type of the markup element with that id. If an element's
    ''' type changes in the markup without the cast and field changing too, the cast throws
    ''' InvalidCastException while the window loads.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        ' Id 1 is the window element itself, so Myform ends up referring to this same MainWindow
        ' instance, a second name for Me.
        If connectionId = 1 Then
            Myform = CType(target, MainWindow)
            Return
        End If
        If connectionId = 2 Then
            ' For ids 2 through 14 the CommandBinding object is not stored in any field; only its
            ' Executed event is hooked. Each handler runs when its command is invoked with this
            ' window on the route, and must match ExecutedRoutedEventHandler, taking a sender and
            ' ExecutedRoutedEventArgs.
            AddHandler CType(target, System.Windows.Input.CommandBinding).Executed, New System.Windows.Input.ExecutedRoutedEventHandler(AddressOf Me.Pause)
            Return
        End If
        If connectionId = 3 Then
            ' Next is a Visual Basic keyword, so the method name is bracketed to be usable after
            ' AddressOf.
            AddHandler CType(target, System.Windows.Input.CommandBinding).Executed, New System.Windows.Input.ExecutedRoutedEventHandler(AddressOf Me.[Next])
            Return
        End If
        If connectionId = 4 Then
            AddHandler CType(target, System.Windows.Input.CommandBinding).Executed, New System.Windows.Input.ExecutedRoutedEventHandler(AddressOf Me.Back)
            Return
        End If
        If connectionId = 5 Then
            AddHandler CType(target, System.Windows.Input.CommandBinding).Executed, New System.Windows.Input.ExecutedRoutedEventHandler(AddressOf Me.full)
            Return
        End If
        If connectionId = 6 Then
            AddHandler CType(target, System.Windows.Input.CommandBinding).Executed, New System.Windows.Input.ExecutedRoutedEventHandler(AddressOf Me.soundmax)
            Return
        End If
        If connectionId = 7 Then
            AddHandler CType(target, System.Windows.Input.CommandBinding).Executed, New System.Windows.Input.ExecutedRoutedEventHandler(AddressOf Me.soundmin)
            Return
        End If
        If connectionId = 8 Then
            AddHandler CType(target, System.Windows.Input.CommandBinding).Executed, New System.Windows.Input.ExecutedRoutedEventHandler(AddressOf Me.soundmute)
            Return
        End If
        If connectionId = 9 Then
            ' The handlers from here to id 14 keep the names used in the markup as they stand,
            ' including Exitfullscreen, Closewindow, helpcommad, Topcommad and refreshcommad, so
            ' renaming any of them needs the same change here.
            AddHandler CType(target, System.Windows.Input.CommandBinding).Executed, New System.Windows.Input.ExecutedRoutedEventHandler(AddressOf Me.Exitfullscreen)
            Return
        End If
        If connectionId = 10 Then
            AddHandler CType(target, System.Windows.Input.CommandBinding).Executed, New System.Windows.Input.ExecutedRoutedEventHandler(AddressOf Me.Closewindow)
            Return
        End If
        If connectionId = 11 Then
            AddHandler CType(target, System.Windows.Input.CommandBinding).Executed, New System.Windows.Input.ExecutedRoutedEventHandler(AddressOf Me.favorite)
            Return
        End If
        If connectionId = 12 Then
            AddHandler CType(target, System.Windows.Input.CommandBinding).Executed, New System.Windows.Input.ExecutedRoutedEventHandler(AddressOf Me.helpcommad)
            Return
        End If
        If connectionId = 13 Then
            AddHandler CType(target, System.Windows.Input.CommandBinding).Executed, New System.Windows.Input.ExecutedRoutedEventHandler(AddressOf Me.Topcommad)
            Return
        End If
        If connectionId = 14 Then
            AddHandler CType(target, System.Windows.Input.CommandBinding).Executed, New System.Windows.Input.ExecutedRoutedEventHandler(AddressOf Me.refreshcommad)
            Return
        End If
        ' Ids 15 and 16 are only stored. Ids 17 to 19 are menu items whose Click handlers are
        ' attached right after the field is assigned, so each handler is attached to the same
        ' object the field refers to.
        If connectionId = 15 Then
            Me.layoutroot1 = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If connectionId = 16 Then
            Me.ctm = CType(target, System.Windows.Controls.ContextMenu)
            Return
        End If
        If connectionId = 17 Then
            Me.showontop = CType(target, System.Windows.Controls.MenuItem)
            ' Menu item handlers use RoutedEventHandler, so showontop_click, refresh_click and
            ' tray_Click receive RoutedEventArgs, not the ExecutedRoutedEventArgs that the command
            ' handlers above receive.
            AddHandler Me.showontop.Click, New System.Windows.RoutedEventHandler(AddressOf Me.showontop_click)
            Return
        End If
        If connectionId = 18 Then
            Me.Refresh = CType(target, System.Windows.Controls.MenuItem)
            AddHandler Me.Refresh.Click, New System.Windows.RoutedEventHandler(AddressOf Me.refresh_click)
            Return
        End If
        If connectionId = 19 Then
            Me.tray = CType(target, System.Windows.Controls.MenuItem)
            AddHandler Me.tray.Click, New System.Windows.RoutedEventHandler(AddressOf Me.tray_Click)
            Return
        End If
        If connectionId = 20 Then
            Me.layoutroot = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If connectionId = 21 Then
            Me.dpContainer = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If connectionId = 22 Then
            ' From here on most ids only fill a field: buttons, images, labels and panels get no
            ' handler in this method, so any click or other event on them is wired elsewhere or
            ' not at all.
            Me.Button3 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 23 Then
            ' Ids 23 and 24 store two separate MediaElement objects, Mlad first and then Ml. Each
            ' field keeps its own element, and neither assignment replaces the other.
            Me.Mlad = CType(target, System.Windows.Controls.MediaElement)
            Return
        End If
        If connectionId = 24 Then
            Me.Ml = CType(target, System.Windows.Controls.MediaElement)
            Return
        End If
        If connectionId = 25 Then
            Me.lbChannelShow = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If connectionId = 26 Then
            Me.lbvolumn = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If connectionId = 27 Then
            Me.lbTop = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If connectionId = 28 Then
            Me.imgbanner1 = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 29 Then
            Me.imgbanner2 = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 30 Then
            Me.StackPanel1 = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If connectionId = 31 Then
            Me.cmdplaybt = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 32 Then
            Me.playicon = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 33 Then
            Me.Rectangle3 = CType(target, System.Windows.Shapes.Rectangle)
            Return
        End If
        ' The seek slider is both stored and hooked, the only pattern here that uses the
        ' routed-event AddHandler method of the element rather than the AddHandler statement.
        If connectionId = 34 Then
            Me.seekbar = CType(target, System.Windows.Controls.Slider)
            ' Slider has no CLR events for thumb dragging, so the routed Thumb.DragStartedEvent
            ' and DragCompletedEvent are attached on the slider itself and reach it by bubbling up
            ' from the Thumb inside its template. The start and end pair brackets a user drag,
            ' which ValueChanged alone cannot tell apart from value changes made in code.
            Me.seekbar.AddHandler(System.Windows.Controls.Primitives.Thumb.DragStartedEvent, New System.Windows.Controls.Primitives.DragStartedEventHandler(AddressOf Me.seekBar_DragStarted))
            ' DragCompletedEventHandler gives seekBar_DragCompleted the completion arguments,
            ' including whether the drag was canceled, which the start handler does not receive.
            Me.seekbar.AddHandler(System.Windows.Controls.Primitives.Thumb.DragCompletedEvent, New System.Windows.Controls.Primitives.DragCompletedEventHandler(AddressOf Me.seekBar_DragCompleted))
            Return
        End If
        If connectionId = 35 Then
            Me.lbtime = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If connectionId = 36 Then
            Me.cmdsound = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 37 Then
            Me.sicon = CType(target, System.Windows.Controls.Image)
            Return
        End If
        ' Sl gets the same drag pair as seekbar, but with its own two handlers, so each slider's
        ' drags are tracked independently.
        If connectionId = 38 Then
            Me.Sl = CType(target, System.Windows.Controls.Slider)
            Me.Sl.AddHandler(System.Windows.Controls.Primitives.Thumb.DragStartedEvent, New System.Windows.Controls.Primitives.DragStartedEventHandler(AddressOf Me.sl_DragStarted))
            Me.Sl.AddHandler(System.Windows.Controls.Primitives.Thumb.DragCompletedEvent, New System.Windows.Controls.Primitives.DragCompletedEventHandler(AddressOf Me.sl_DragCompleted))
            Return
        End If
        If connectionId = 39 Then
            Me.cmdMax = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 40 Then
            Me.cmdclose = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 41 Then
            Me.cmdMin = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 42 Then
            Me.cmdhelp = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 43 Then
            Me.cmdup = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 44 Then
            Me.cmddown = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 45 Then
            Me.Image4 = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 46 Then
            Me.cmdn = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 47 Then
            Me.cmdb = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 48 Then
            Me.cmdp = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 49 Then
            Me.cmdf = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 50 Then
            Me.cmdh = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 51 Then
            Me.cmdT = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 52 Then
            Me.cmdM = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 53 Then
            Me.cmdref = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 54 Then
            Me.cmd1 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 55 Then
            Me.imgLive = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 56 Then
            Me.cmd2 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 57 Then
            Me.imgReplay = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 58 Then
            Me.cmd3 = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 59 Then
            Me.imgFavo = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 60 Then
            Me.img1 = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 61 Then
            Me.cmdsetting = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 62 Then
            Me.imgsetting = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 63 Then
            Me.cmdfacebook = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 64 Then
            Me.imgFavo2 = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 65 Then
            Me.cmdtwitter = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 66 Then
            Me.imgFavo3 = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 67 Then
            Me.layouttab = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If connectionId = 68 Then
            Me.Tab1 = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If connectionId = 69 Then
            Me.cmdcloselive = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 70 Then
            Me.imgTab1 = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 71 Then
            Me.cmdlike = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 72 Then
            Me.DG = CType(target, System.Windows.Controls.DataGrid)
            Return
        End If
        ' Ids 73 and 75 have no branch here. They belong to check boxes created from templates and
        ' are wired through the style-connector method below, so the numbering skips from 72 to 74
        ' and from 74 to 76.
        If connectionId = 74 Then
            Me.DGfavo = CType(target, System.Windows.Controls.DataGrid)
            Return
        End If
        If connectionId = 76 Then
            Me.cbobandwith = CType(target, System.Windows.Controls.ComboBox)
            Return
        End If
        If connectionId = 77 Then
            Me.Image2 = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 78 Then
            Me.cmdshowlist = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 79 Then
            Me.imgshowlist = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 80 Then
            Me.Tab2 = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If connectionId = 81 Then
            Me.cmdcloseRplay = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 82 Then
            Me.cbochannel = CType(target, System.Windows.Controls.ComboBox)
            Return
        End If
        If connectionId = 83 Then
            Me.cbobitrate = CType(target, System.Windows.Controls.ComboBox)
            Return
        End If
        If connectionId = 84 Then
            Me.cbotime = CType(target, System.Windows.Controls.ComboBox)
            Return
        End If
        If connectionId = 85 Then
            Me.dp = CType(target, System.Windows.Controls.DatePicker)
            Return
        End If
        If connectionId = 86 Then
            Me.cmdplay = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 87 Then
            Me.imgbuttonplay = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 88 Then
            Me.Image3 = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 89 Then
            Me.chkauto = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If connectionId = 90 Then
            Me.Tab3 = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If connectionId = 91 Then
            Me.cmdcloseFvo = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 92 Then
            Me.cbocategory = CType(target, System.Windows.Controls.ComboBox)
            Return
        End If
        If connectionId = 93 Then
            Me.Image1 = CType(target, System.Windows.Controls.Image)
            Return
        End If
        ' Ids 94 to 112 store grids, text boxes, combo boxes, data grids and buttons with no
        ' handlers attached. Data grids dgf1 and dgf2 are stored alongside DG and DGfavo as four
        ' separate fields.
        If connectionId = 94 Then
            Me.g1 = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If connectionId = 95 Then
            Me.s222 = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If connectionId = 96 Then
            Me.txtTitle = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If connectionId = 97 Then
            Me.txtyear = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If connectionId = 98 Then
            Me.txtauthor = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If connectionId = 99 Then
            Me.txtlanguage = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If connectionId = 100 Then
            Me.txtcountry = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If connectionId = 101 Then
            Me.cbofbitrate = CType(target, System.Windows.Controls.ComboBox)
            Return
        End If
        If connectionId = 102 Then
            Me.cbofbitrate1 = CType(target, System.Windows.Controls.ComboBox)
            Return
        End If
        If connectionId = 103 Then
            Me.cmdback = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 104 Then
            Me.imgback = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 105 Then
            Me.cbochapter = CType(target, System.Windows.Controls.ComboBox)
            Return
        End If
        If connectionId = 106 Then
            Me.cmdFeplay = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 107 Then
            Me.imgFeplay = CType(target, System.Windows.Controls.Image)
            Return
        End If
        If connectionId = 108 Then
            Me.g2 = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If connectionId = 109 Then
            Me.dgf1 = CType(target, System.Windows.Controls.DataGrid)
            Return
        End If
        If connectionId = 110 Then
            Me.cmdseemore = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 111 Then
            Me.g3 = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If connectionId = 112 Then
            Me.dgf2 = CType(target, System.Windows.Controls.DataGrid)
            Return
        End If
        If connectionId = 113 Then
            Me.Tab4 = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If connectionId = 114 Then
            Me.cmdclosesitting = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If connectionId = 115 Then
            Me.Image0 = CType(target, System.Windows.Controls.Image)
            Return
        End If
        ' The three radio buttons and the two check boxes after them are stored only; their
        ' checked state gets no handler in this method.
        If connectionId = 116 Then
            Me.rfull = CType(target, System.Windows.Controls.RadioButton)
            Return
        End If
        If connectionId = 117 Then
            Me.rmini = CType(target, System.Windows.Controls.RadioButton)
            Return
        End If
        If connectionId = 118 Then
            Me.rnot = CType(target, System.Windows.Controls.RadioButton)
            Return
        End If
        If connectionId = 119 Then
            Me.chal = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If connectionId = 120 Then
            Me.chmi = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        ' Reached only when connectionId matches none of the branches above, since every matching
        ' branch returns first. This covers ids 73 and 75 if they come through this method and any
        ' id not in the markup. Such a call sets _contentLoaded to True and attaches nothing.
        Me._contentLoaded = True
    End Sub

    ''' <summary>
    ''' Wires elements created from styles or templates, which WPF connects through IStyleConnector
    ''' rather than IComponentConnector. A template can be applied many times, so this runs once for
    ''' each check box it creates, and each instance gets its own set of handlers. Nothing is stored
    ''' in a field, since there is no single instance to keep.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub System_Windows_Markup_IStyleConnector_Connect(ByVal connectionId As Integer, _
                                                      ByVal target As Object) Implements System.Windows.Markup.IStyleConnector.Connect
        ' Unlike Connect, these blocks do not return. Because connectionId holds one value, at
        ' most one block matches, and any id other than 73 or 75 does nothing.
        If (connectionId = 73) Then
            ' The cast is repeated on each line but yields the same check box, so all three
            ' handlers attach to one instance. Checked and Unchecked go to two different methods,
            ' with Click to a third.
            AddHandler CType(target, System.Windows.Controls.CheckBox).Checked, New System.Windows.RoutedEventHandler(AddressOf Me.chkCategories_CheckedStateChanged)
            AddHandler CType(target, System.Windows.Controls.CheckBox).Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.chkCategories_CheckedStateChanged1)
            ' A user click that toggles the box raises Checked or Unchecked first and then Click,
            ' so two handlers run for one click. Setting IsChecked from code raises only Checked
            ' or Unchecked, so chk_click runs only on user action.
            AddHandler CType(target, System.Windows.Controls.CheckBox).Click, New System.Windows.RoutedEventHandler(AddressOf Me.chk_click)
        End If
        ' The id 75 check box follows the same three-handler pattern with the favorite handlers.
        ' As with id 73, a state change made in code reaches favorite_check or favorite_uncheck
        ' but not favoritechk_click.
        If (connectionId = 75) Then
            AddHandler CType(target, System.Windows.Controls.CheckBox).Checked, New System.Windows.RoutedEventHandler(AddressOf Me.favorite_check)
            AddHandler CType(target, System.Windows.Controls.CheckBox).Unchecked, New System.Windows.RoutedEventHandler(AddressOf Me.favorite_uncheck)
            AddHandler CType(target, System.Windows.Controls.CheckBox).Click, New System.Windows.RoutedEventHandler(AddressOf Me.favoritechk_click)
        End If
    End Sub

End Class
