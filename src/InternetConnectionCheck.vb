Imports System.Net

Public Class InternetConnectionCheck
    ''' <summary>
    ''' True when the service at apiurl answers at all, whatever its HTTP status.
    ''' </summary>
    Public Shared Function IsInternetConnected() As Boolean
        Try
            Dim rq As HttpWebRequest = WebRequest.Create(apiurl)
            rq.Timeout = 5000
            rq.GetResponse().Close()
            Return True
        Catch ex As WebException
            Return ex.Response IsNot Nothing
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
