#Region " Window Brick "

Namespace Brick

    Partial Public Class Window_Brick
        Inherits System.Windows.Window

#Region " Controls "

#End Region

    End Class

End Namespace

#End Region
