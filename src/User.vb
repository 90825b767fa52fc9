Public Class User
    Public Property IsAuthorize As Boolean
End Class

''' <summary>
''' The service's answer to the update check. Status True: this version may not run.
''' </summary>
Public Class clsupdate
    Public Property Status As Boolean
    Public Property ForceUpdate As Integer
    Public Property Linkdownload As String = ""
    Public Property Downloadpage As String = ""
    Public Property Message As String = ""
End Class
