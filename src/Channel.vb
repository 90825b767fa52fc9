''' <summary>
''' A live channel as the service lists it for a user.
''' </summary>
Public Class Channel
    Public Property ChannelID As String
    Public Property ChannelName As String
    Public Property LogoURL As String
    Public Property DefaultBandwidthID As String
    Public Property IsFavorited As Boolean
    Public Property ProfileID As Integer
    Public Property PlaylistID As Integer
End Class

Public Class ChannelCollection
    Inherits List(Of Channel)

    Public Property SelectedChannelID As String

    ''' <summary>
    ''' The channel whose ID is SelectedChannelID, or Nothing when none has it.
    ''' </summary>
    Public ReadOnly Property SelectedChannel As Channel
        Get
            Return FindChannelByID(SelectedChannelID)
        End Get
    End Property

    Public Function FindChannelByID(ByVal id As String) As Channel
        Return Me.Find(Function(c) c.ChannelID = id)
    End Function

    ''' <summary>
    ''' The ads profile of the channel with that ID, 0 when no channel has it.
    ''' </summary>
    Public Function FindAdsProfileIDbychannelID(ByVal id As String) As Integer
        Dim c As Channel = FindChannelByID(id)
        If c Is Nothing Then Return 0
        Return c.ProfileID
    End Function
End Class
