''' <summary>
''' GetFavorite deserializes Favorite rows into a FavoriteCollection, and the main window adds these
''' one by one to its favourites grid. chfavorite holds a channel's display values, and its
''' constructor copies its five arguments unchanged. chfavoriteCollection is a plain list of
''' chfavorite.
''' </summary>
Public Class Favorite
    Public Property ChannelID As String
    Public Property ChannelName As String
    Public Property PlaylistID As Integer
End Class

Public Class FavoriteCollection
    Inherits List(Of Favorite)
End Class

Public Class chfavorite
    Public Property ChannelID As String
    Public Property ChannelName As String
    Public Property LogoURL As String
    Public Property DefaultBandwidthID As String
    Public Property IsFavorited As Boolean

    Public Sub New(ByVal channelid As String, ByVal channelname As String, ByVal logourl As String, ByVal defaultbandwidthid As String, ByVal isfavorited As Boolean)
        Me.ChannelID = channelid
        Me.ChannelName = channelname
        Me.LogoURL = logourl
        Me.DefaultBandwidthID = defaultbandwidthid
        Me.IsFavorited = isfavorited
    End Sub
End Class

Public Class chfavoriteCollection
    Inherits List(Of chfavorite)
End Class
