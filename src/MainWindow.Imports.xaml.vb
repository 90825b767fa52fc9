#Region "Imports"

Imports System.IO.IsolatedStorage
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Windows.Interop

#End Region 'Imports

Partial Public Class MainWindow
    Inherits Window

End Class
