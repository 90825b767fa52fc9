''' <summary>
''' A stream quality of a channel; BandwidthName looks like "(512k)".
''' </summary>
Public Class Bandwidth
    Public Property BandwidthID As String
    Public Property BandwidthName As String
    Public Property ChannelID As String
End Class

Public Class BandwidthCollection
    Inherits List(Of Bandwidth)

    Public Function FindBandwidthByID(ByVal id As String) As Bandwidth
        Return Me.Find(Function(b) b.BandwidthID = id)
    End Function

    ''' <summary>
    ''' The ID of the bandwidth with that name, -1 when none has it.
    ''' </summary>
    Public Function FindBandwidthID(ByVal name As String) As Integer
        Dim b As Bandwidth = Me.Find(Function(x) x.BandwidthName = name)
        If b Is Nothing Then Return -1
        Return CInt(b.BandwidthID)
    End Function

    ''' <summary>
    ''' The channel's first bandwidth, or Nothing.
    ''' </summary>
    Public Function FindBanwithbychid(ByVal channelid As String) As Bandwidth
        Return Me.Find(Function(b) b.ChannelID = channelid)
    End Function
End Class
