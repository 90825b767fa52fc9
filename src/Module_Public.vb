Imports System.Configuration
Imports System.Net.NetworkInformation
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

''' <summary>
''' What the windows share: the signed-in user, the service's key and addresses, and small helpers.
''' </summary>
Module Module_Public
    Public closesignal As Boolean
    Public usrname As String
    Public Apkey As String
    Public sendchannelid As String
    ''' <summary>"widthxheight" of the primary screen, set by MainWindow before it asks for banners.</summary>
    Public myscreensize As String
    Public publicIP As String
    Public https As String
    Public http As String
    Public pingDNS As Boolean
    ''' <summary>The TV service's base address, ending in "/".</summary>
    Public apiurl As String = ConfigurationManager.AppSettings("ApiUrl")

    Public Function ToBase64(ByVal data As Byte()) As String
        Return Convert.ToBase64String(data)
    End Function

    Public Function FromBase64(ByVal base64 As String) As Byte()
        Return Convert.FromBase64String(base64)
    End Function

    ''' <summary>
    ''' True when the host of apiurl answers a ping.
    ''' </summary>
    Public Function pingDomain() As Boolean
        Try
            Using p As New Ping()
                Return p.Send(New Uri(apiurl).Host, 3000).Status = IPStatus.Success
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows the picture at path, relative ("Images/info.png") or a pack path, in img.
    ''' </summary>
    Public Sub changeIcon(ByVal img As Image, ByVal path As String)
        img.Source = New BitmapImage(New Uri(path, UriKind.RelativeOrAbsolute))
    End Sub
End Module
