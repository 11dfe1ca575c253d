Namespace Brick
Partial Public Class Window_Brick
    Inherits System.Windows.Window

#Region "Definitions"

#End Region

End Class
End Namespace
