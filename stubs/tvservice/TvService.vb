' A stand-in for the TV service that the program's class API talks to, not the real service: it
' answers each endpoint that API calls, computing the answer from data.json and the request.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class TvService
    Implements IDisposable

    ''' <summary>What the service serves, as read from its data file.</summary>
    Public ReadOnly Property Data As JObject
    Private ReadOnly listener As New HttpListener()
    Private ReadOnly keys As New HashSet(Of String)
    Private ReadOnly favorites As New Dictionary(Of String, List(Of String))

    ''' <param name="address">The prefix to listen on, such as "http://localhost:8080/".</param>
    Public Sub New(ByVal address As String, ByVal dataFile As String)
        Data = JObject.Parse(File.ReadAllText(dataFile))
        For Each p As JProperty In Data("favorites").Children(Of JProperty)()
            favorites(p.Name) = p.Value.ToObject(Of List(Of String))()
        Next
        listener.Prefixes.Add(address)
    End Sub

    Public Sub Start()
        listener.Start()
        listener.BeginGetContext(AddressOf Received, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
    End Sub

    ''' <summary>Takes a request, awaits the next, then answers this one (one at a time).</summary>
    Private Sub Received(ByVal ar As IAsyncResult)
        Dim context As HttpListenerContext
        Try
            context = listener.EndGetContext(ar)
            listener.BeginGetContext(AddressOf Received, Nothing)
        Catch ex As Exception
            Return
        End Try
        Try
            SyncLock keys
                Answer(context)
            End SyncLock
        Catch ex As Exception
            context.Response.StatusCode = 500
        End Try
        Try
            context.Response.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim rq As HttpListenerRequest = context.Request
        Dim rs As HttpListenerResponse = context.Response
        Dim endpoint As String = rq.Url.AbsolutePath.Trim("/"c)
        If endpoint.StartsWith("download/") Then
            Download(rs, endpoint.Substring("download/".Length))
        ElseIf endpoint = "getkey" Then
            Dim key As String = Guid.NewGuid().ToString("N")
            keys.Add(key)
            Send(rs, key)
        ElseIf Not keys.Contains(If(rq.QueryString("key"), "")) Then
            rs.StatusCode = 403
        Else
            Dim result As Object = Reply(endpoint, rq.QueryString, rq.Url.GetLeftPart(UriPartial.Authority) & "/", rq)
            If result Is Nothing Then
                rs.StatusCode = 404
            Else
                Send(rs, result)
            End If
        End If
    End Sub

    ''' <summary>The answer of an endpoint; Nothing when it names nothing that the data has.</summary>
    Private Function Reply(ByVal endpoint As String, ByVal q As Specialized.NameValueCollection, ByVal base As String, ByVal rq As HttpListenerRequest) As Object
        Select Case endpoint
            Case "ip"
                Return New With {.publicIP = rq.RemoteEndPoint.Address.ToString(), .http = base, .https = base}
            Case "update"
                Return UpdateFor(q("version"), base)
            Case "login"
                Return New With {.IsAuthorize = Items("users").Any(Function(u) u.Value(Of String)("username") = q("username") AndAlso u.Value(Of String)("password") = q("password"))}
            Case "channels"
                Dim favs As List(Of String) = FavoritesOf(q("username"))
                Return Items("channels").Select(Function(c) ChannelAnswer(c, favs, base))
            Case "replaychannels"
                Return Items("channels").Where(Function(c) Bandwidths(c.Value(Of String)("ChannelID"), True).Any()).Select(Function(c) ChannelAnswer(c, New List(Of String), base))
            Case "bandwidths", "replaybandwidths"
                Return Bandwidths(q("channelid"), endpoint = "replaybandwidths").Select(Function(b) New With {.BandwidthID = b.Value(Of String)("BandwidthID"), .BandwidthName = b.Value(Of String)("BandwidthName"), .ChannelID = b.Value(Of String)("ChannelID")})
            Case "playlist"
                Dim b As JObject = Bandwidths(q("channelid"), False).FirstOrDefault(Function(x) x.Value(Of String)("BandwidthID") = q("bandwidthid"))
                If b Is Nothing Then Return Nothing
                Return New With {.URL = base & "live/" & q("channelid") & "/" & q("bandwidthid") & ".m3u8", .PlaylistID = b.Value(Of Integer)("PlaylistID")}
            Case "replaytimes"
                Return ReplayHours(q("channelid"), q("bandwidthid"), q("day")).ToDictionary(Function(h) h.ToString("yyyy-MM-ddTHH:mm:ss"), Function(h) h.ToString("HH:mm"))
            Case "replayplaylist"
                Dim hour As Date
                If Not Date.TryParseExact(q("date") & " " & q("time"), "yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture, DateTimeStyles.None, hour) OrElse
                   Not ReplayHours(q("channelid"), q("bandwidthid"), q("date")).Contains(hour) Then Return ""
                Return base & "replay/" & q("channelid") & "/" & q("bandwidthid") & "/" & hour.ToString("yyyy-MM-dd/HHmm") & ".m3u8"
            Case "favorites"
                Return FavoritesOf(q("username")).Select(Function(id) Items("channels").First(Function(c) c.Value(Of String)("ChannelID") = id)).Select(Function(c) New With {.ChannelID = c.Value(Of String)("ChannelID"), .ChannelName = c.Value(Of String)("ChannelName"), .PlaylistID = DefaultPlaylist(c)})
            Case "addfavorite"
                Dim b As JObject = Items("bandwidths").FirstOrDefault(Function(x) x.Value(Of String)("PlaylistID") = q("playlistid"))
                If b Is Nothing Then Return -1
                Dim favs As List(Of String) = FavoritesOf(q("username"))
                Dim id As String = b.Value(Of String)("ChannelID")
                If Not favs.Remove(id) Then favs.Add(id)
                Return 0
            Case "adsprofile"
                Return Items("adsprofiles").FirstOrDefault(Function(p) p.Value(Of String)("ID") = q("id"))
            Case "banners", "allbanners"
                Dim part As String = If(endpoint = "banners", "0", q("partid"))
                Return Items("banners").Where(Function(b) b.Value(Of String)("PartID") = part AndAlso b.Value(Of String)("ScreenSize") = q("screensize") AndAlso
                                                 (endpoint = "banners" OrElse b.Value(Of String)("ChannelID") = "" OrElse b.Value(Of String)("ChannelID") = q("channelid"))).Select(Function(b) Absolute(b, base, "FileUrl"))
            Case "clips"
                Return Items("clips").Select(Function(c) Absolute(c, base, "URL", "Link"))
            Case "vodcategories", "vodsubcategories"
                Dim parent As String = If(endpoint = "vodcategories", "0", q("id"))
                Return Items("vodcategories").Where(Function(c) c.Value(Of String)("Parent") = parent).Select(Function(c) New With {.ID = c.Value(Of Integer)("ID"), .Categoryname = c.Value(Of String)("Categoryname")})
            Case "vods"
                Dim inside As List(Of String) = Items("vodcategories").Where(Function(c) c.Value(Of String)("ID") = q("id") OrElse c.Value(Of String)("Parent") = q("id")).Select(Function(c) c.Value(Of String)("ID")).ToList()
                Return Items("vods").Where(Function(v) inside.Contains(v.Value(Of String)("CategoryID"))).Select(Function(v) New With {.VODID = v.Value(Of Integer)("VODID"), .Title1 = v.Value(Of String)("Title1"), .Author = v.Value(Of String)("Author"), .Year = v.Value(Of String)("Year"), .Country = v.Value(Of String)("Country"), .Language = v.Value(Of String)("Language")})
            Case "vodbandwidths"
                Dim v As JObject = Items("vods").FirstOrDefault(Function(x) x.Value(Of String)("VODID") = q("id"))
                If v Is Nothing Then Return Nothing
                Return v("Bandwidths")
            Case "vodplaylist"
                If Not Items("vods").Any(Function(x) x.Value(Of String)("VODID") = q("id")) Then Return Nothing
                Return base & "vod/" & q("id") & ".m3u8"
            Case "eventplaylist"
                Dim ev As JObject = Items("events").FirstOrDefault(Function(x) x.Value(Of String)("ID") = q("id"))
                If ev Is Nothing OrElse Not ev("Bandwidths").Values(Of String)().Contains(q("ban")) Then Return Nothing
                Return base & "event/" & q("id") & "/" & q("ban") & ".m3u8"
        End Select
        Return Nothing
    End Function

    Private Function Items(ByVal name As String) As IEnumerable(Of JObject)
        Return Data(name).Children(Of JObject)()
    End Function

    Private Function FavoritesOf(ByVal user As String) As List(Of String)
        If Not favorites.ContainsKey(If(user, "")) Then favorites(If(user, "")) = New List(Of String)
        Return favorites(If(user, ""))
    End Function

    ''' <summary>A channel's bandwidths, or only those that it records for replay.</summary>
    Private Function Bandwidths(ByVal channelid As String, ByVal replay As Boolean) As IEnumerable(Of JObject)
        Return Items("bandwidths").Where(Function(b) b.Value(Of String)("ChannelID") = channelid AndAlso (Not replay OrElse b.Value(Of Boolean)("Replay")))
    End Function

    Private Function DefaultPlaylist(ByVal c As JObject) As Integer
        Return Bandwidths(c.Value(Of String)("ChannelID"), False).First(Function(b) b.Value(Of String)("BandwidthID") = c.Value(Of String)("DefaultBandwidthID")).Value(Of Integer)("PlaylistID")
    End Function

    Private Function ChannelAnswer(ByVal c As JObject, ByVal favs As List(Of String), ByVal base As String) As JObject
        Dim answer As JObject = Absolute(c, base, "LogoURL")
        answer("IsFavorited") = favs.Contains(c.Value(Of String)("ChannelID"))
        answer("PlaylistID") = DefaultPlaylist(c)
        Return answer
    End Function

    ''' <summary>A copy of o whose named fields, paths on this service, are made full URLs.</summary>
    Private Shared Function Absolute(ByVal o As JObject, ByVal base As String, ByVal ParamArray fields() As String) As JObject
        Dim copy As JObject = CType(o.DeepClone(), JObject)
        For Each f As String In fields
            copy(f) = base & copy.Value(Of String)(f)
        Next
        Return copy
    End Function

    ''' <summary>
    ''' The recorded hours of a day (yyyy-MM-dd) of a channel's replay bandwidth: every hour of the
    ''' last 7 days, and the hours of today that have ended.
    ''' </summary>
    Private Function ReplayHours(ByVal channelid As String, ByVal bandwidthid As String, ByVal day As String) As List(Of Date)
        Dim hours As New List(Of Date)
        Dim d As Date
        If Not Bandwidths(channelid, True).Any(Function(b) b.Value(Of String)("BandwidthID") = bandwidthid) OrElse
           Not Date.TryParseExact(day, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, d) OrElse
           d < Date.Today.AddDays(-7) Then Return hours
        For h As Integer = 0 To 23
            If d.AddHours(h + 1) <= Date.Now Then hours.Add(d.AddHours(h))
        Next
        Return hours
    End Function

    ''' <summary>
    ''' The update decision for a version: refused (Status True), an update forced below the
    ''' minimum, offered below the latest, or none.
    ''' </summary>
    Private Function UpdateFor(ByVal version As String, ByVal base As String) As Object
        Dim u As JObject = CType(Data("update"), JObject)
        Dim answer As New Dictionary(Of String, Object) From {{"Status", False}, {"ForceUpdate", 0}, {"Linkdownload", ""}, {"Downloadpage", base & u.Value(Of String)("Page")}, {"Message", ""}}
        Dim v As Version = Nothing
        If Not System.Version.TryParse(version, v) OrElse u("Refused").Values(Of String)().Any(Function(r) System.Version.Parse(r) = v) Then
            answer("Status") = True
            answer("Message") = "This version of TeltaTec may no longer be used. Please, download the new one."
        ElseIf v < System.Version.Parse(u.Value(Of String)("Latest")) Then
            Dim forced As Boolean = v < System.Version.Parse(u.Value(Of String)("Minimum"))
            answer("ForceUpdate") = If(forced, 1, 0)
            answer("Linkdownload") = base & "download/" & u.Value(Of String)("File")
            answer("Message") = If(forced, "This version must be updated before it can be used. Download the new version now?", "A new version of TeltaTec is available. Download it now?")
        End If
        Return answer
    End Function

    ''' <summary>The update's file: as many generated bytes as the data gives its size.</summary>
    Private Sub Download(ByVal rs As HttpListenerResponse, ByVal name As String)
        Dim u As JToken = Data("update")
        If name <> u.Value(Of String)("File") Then
            rs.StatusCode = 404
            Return
        End If
        Dim left As Long = u.Value(Of Long)("Size")
        Dim block(4095) As Byte
        For i As Integer = 0 To block.Length - 1
            block(i) = CByte(i Mod 251)
        Next
        rs.ContentType = "application/octet-stream"
        rs.ContentLength64 = left
        While left > 0
            Dim n As Integer = CInt(Math.Min(left, block.Length))
            rs.OutputStream.Write(block, 0, n)
            left -= n
        End While
    End Sub

    Private Shared Sub Send(ByVal rs As HttpListenerResponse, ByVal value As Object)
        Dim body As Byte() = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(value))
        rs.ContentType = "application/json; charset=utf-8"
        rs.ContentLength64 = body.Length
        rs.OutputStream.Write(body, 0, body.Length)
    End Sub
End Class
