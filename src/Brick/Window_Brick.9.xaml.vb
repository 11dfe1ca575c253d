Imports System.Windows
Imports System.Windows.Controls

Namespace Brick
Partial Public Class Window_Brick

    Inherits Window

End Class
End Namespace
