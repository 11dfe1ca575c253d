' A WPF window whose constructor loads its markup-defined layout; it also holds a save dialog and
' an initialization flag.
Imports System.Windows.Threading
Imports Microsoft.VisualBasic.ApplicationServices
Imports Ceashakr.CSK
Imports System.Drawing.Drawing2D


Namespace Brick
Partial Public Class Window_Brick
    Inherits System.Windows.Window

#Region "Init"
    Private _saveDialog As Microsoft.Win32.SaveFileDialog 'freier SaveFileDialog
    Private _isInitialized As Boolean
#End Region

#Region "Initialisier Fenster"

#End Region

    ''' <summary>
    ''' InitializeComponent loads the XAML controls, so named elements cannot be used before this
    ''' call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
End Namespace
