Namespace Brick
Partial Public Class Window_Brick
    Inherits System.Windows.Window

End Class
End Namespace
