' Starts the TV service stand-in (TvService.vb): tvservice [port] [data file].
Imports System.IO
Imports System.Threading

Module Program
    Sub Main(ByVal args As String())
        Dim port As String = If(args.Length > 0, args(0), "8080")
        Dim dataFile As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.json"))
        Dim service As New TvService("http://localhost:" & port & "/", dataFile)
        service.Start()
        Console.WriteLine("TV service stand-in on http://localhost:" & port & "/")
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
