' Loads the window's compiled XAML markup into this instance, only once.
Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Set before loading, so repeat InitializeComponent calls return early.
    ''' </summary>
    Private _contentLoaded As Boolean

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/teltatec;component/mainwindow.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

End Class
