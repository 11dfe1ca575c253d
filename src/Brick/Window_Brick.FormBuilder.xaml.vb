Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives


Imports Ceashakr.Tools
Imports Ceashakr.Maths
Imports Ceashakr.Draw2D

Namespace Brick
Partial Public Class Window_Brick
    Inherits System.Windows.Window

#Region "    Form Builder"



#End Region


End Class
End Namespace
