''' <summary>
''' When and how often the banners of a channel change; times in milliseconds.
''' </summary>
Public Class clsAdsProfile
    Public Property ID As Integer
    Public Property StartIn As Integer
    Public Property AdsInterval As Integer
    Public Property LeftPartID As Integer
    Public Property RigthPartID As Integer
End Class

Public Class clsBanner
    Public Property Adid As Integer
    Public Property FileUrl As String
    Public Property PartID As Integer
    Public Property ChannelID As String
    Public Property ScreenSize As String
End Class

Public Class clsBannerCollection
    Inherits List(Of clsBanner)

    ''' <summary>
    ''' The file of the banner with that Adid, "" when none has it.
    ''' </summary>
    Public Function FindFileUrlbyID(ByVal adid As Integer) As String
        Dim b As clsBanner = Me.Find(Function(x) x.Adid = adid)
        If b Is Nothing Then Return ""
        Return b.FileUrl
    End Function
End Class

Public Class clsClip
    Public Property URL As String
    Public Property Link As String
    Public Property IsLoop As Boolean
    Public Property ChannelID As String = ""
End Class

Public Class clsClipCollection
    Inherits List(Of clsClip)
End Class

Public Class clsinterval
End Class

Public Class clsPathnameCollection
End Class
