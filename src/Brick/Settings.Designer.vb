Option Strict On
Option Explicit On


Namespace Brick
<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "12.0.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
    
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
    
    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
            Return defaultInstance
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property MylastColPath1() As String
        Get
            Return CType(Me("MylastColPath1"),String)
        End Get
        Set
            Me("MylastColPath1") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property MylastColTex1() As String
        Get
            Return CType(Me("MylastColTex1"),String)
        End Get
        Set
            Me("MylastColTex1") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property MylastSavePath() As String
        Get
            Return CType(Me("MylastSavePath"),String)
        End Get
        Set
            Me("MylastSavePath") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property MyTexPath() As String
        Get
            Return CType(Me("MyTexPath"),String)
        End Get
        Set
            Me("MyTexPath") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property MylastGrooveTex() As String
        Get
            Return CType(Me("MylastGrooveTex"),String)
        End Get
        Set
            Me("MylastGrooveTex") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
    Public Property MylastScale() As Short
        Get
            Return CType(Me("MylastScale"),Short)
        End Get
        Set
            Me("MylastScale") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("800")>  _
    Public Property MylastTargetWidth() As Short
        Get
            Return CType(Me("MylastTargetWidth"),Short)
        End Get
        Set
            Me("MylastTargetWidth") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("600")>  _
    Public Property MylastTargetHeight() As Short
        Get
            Return CType(Me("MylastTargetHeight"),Short)
        End Get
        Set
            Me("MylastTargetHeight") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
    Public Property MylastShadowWidth() As Double
        Get
            Return CType(Me("MylastShadowWidth"),Double)
        End Get
        Set
            Me("MylastShadowWidth") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("25")>  _
    Public Property MylastBrickWidth() As Short
        Get
            Return CType(Me("MylastBrickWidth"),Short)
        End Get
        Set
            Me("MylastBrickWidth") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("7")>  _
    Public Property MylastBrickHeight() As Short
        Get
            Return CType(Me("MylastBrickHeight"),Short)
        End Get
        Set
            Me("MylastBrickHeight") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
    Public Property MylastCorner() As Double
        Get
            Return CType(Me("MylastCorner"),Double)
        End Get
        Set
            Me("MylastCorner") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
    Public Property MylastGrooveHeight() As Double
        Get
            Return CType(Me("MylastGrooveHeight"),Double)
        End Get
        Set
            Me("MylastGrooveHeight") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
    Public Property MylastGrooveWidth() As Double
        Get
            Return CType(Me("MylastGrooveWidth"),Double)
        End Get
        Set
            Me("MylastGrooveWidth") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property MylastStructIndex() As Short
        Get
            Return CType(Me("MylastStructIndex"),Short)
        End Get
        Set
            Me("MylastStructIndex") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("70")>  _
    Public Property MylastLAlpha() As Byte
        Get
            Return CType(Me("MylastLAlpha"),Byte)
        End Get
        Set
            Me("MylastLAlpha") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastIsFase() As Boolean
        Get
            Return CType(Me("mylastIsFase"),Boolean)
        End Get
        Set
            Me("mylastIsFase") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property mylastIsRound() As Boolean
        Get
            Return CType(Me("mylastIsRound"),Boolean)
        End Get
        Set
            Me("mylastIsRound") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property mylastOverlapX() As Short
        Get
            Return CType(Me("mylastOverlapX"),Short)
        End Get
        Set
            Me("mylastOverlapX") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property mylastOverlapY() As Short
        Get
            Return CType(Me("mylastOverlapY"),Short)
        End Get
        Set
            Me("mylastOverlapY") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastArchBound() As Boolean
        Get
            Return CType(Me("mylastArchBound"),Boolean)
        End Get
        Set
            Me("mylastArchBound") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("60")>  _
    Public Property mylastInnerRad() As Short
        Get
            Return CType(Me("mylastInnerRad"),Short)
        End Get
        Set
            Me("mylastInnerRad") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("85")>  _
    Public Property mylastOuterRad() As Short
        Get
            Return CType(Me("mylastOuterRad"),Short)
        End Get
        Set
            Me("mylastOuterRad") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property mylastStartAngle() As Short
        Get
            Return CType(Me("mylastStartAngle"),Short)
        End Get
        Set
            Me("mylastStartAngle") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("180")>  _
    Public Property mylastEndAngle() As Short
        Get
            Return CType(Me("mylastEndAngle"),Short)
        End Get
        Set
            Me("mylastEndAngle") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastHasCenterStone() As Boolean
        Get
            Return CType(Me("mylastHasCenterStone"),Boolean)
        End Get
        Set
            Me("mylastHasCenterStone") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property mylastTL() As Boolean
        Get
            Return CType(Me("mylastTL"),Boolean)
        End Get
        Set
            Me("mylastTL") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property mylastTR() As Boolean
        Get
            Return CType(Me("mylastTR"),Boolean)
        End Get
        Set
            Me("mylastTR") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property mylastBL() As Boolean
        Get
            Return CType(Me("mylastBL"),Boolean)
        End Get
        Set
            Me("mylastBL") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property mylastBR() As Boolean
        Get
            Return CType(Me("mylastBR"),Boolean)
        End Get
        Set
            Me("mylastBR") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mydrawsides() As Boolean
        Get
            Return CType(Me("mydrawsides"),Boolean)
        End Get
        Set
            Me("mydrawsides") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastnooutershad() As Boolean
        Get
            Return CType(Me("mylastnooutershad"),Boolean)
        End Get
        Set
            Me("mylastnooutershad") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastnoinnershad() As Boolean
        Get
            Return CType(Me("mylastnoinnershad"),Boolean)
        End Get
        Set
            Me("mylastnoinnershad") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("225")>  _
    Public Property mylastilumination() As Short
        Get
            Return CType(Me("mylastilumination"),Short)
        End Get
        Set
            Me("mylastilumination") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property mylastGroovePath() As String
        Get
            Return CType(Me("mylastGroovePath"),String)
        End Get
        Set
            Me("mylastGroovePath") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property mylastColTex2() As String
        Get
            Return CType(Me("mylastColTex2"),String)
        End Get
        Set
            Me("mylastColTex2") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastAutoHeight() As Boolean
        Get
            Return CType(Me("mylastAutoHeight"),Boolean)
        End Get
        Set
            Me("mylastAutoHeight") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property mylastIsBrick() As Boolean
        Get
            Return CType(Me("mylastIsBrick"),Boolean)
        End Get
        Set
            Me("mylastIsBrick") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastIsStone() As Boolean
        Get
            Return CType(Me("mylastIsStone"),Boolean)
        End Get
        Set
            Me("mylastIsStone") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastHeightVar() As Boolean
        Get
            Return CType(Me("mylastHeightVar"),Boolean)
        End Get
        Set
            Me("mylastHeightVar") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastDoubleRow() As Boolean
        Get
            Return CType(Me("mylastDoubleRow"),Boolean)
        End Get
        Set
            Me("mylastDoubleRow") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastEvenDist() As Boolean
        Get
            Return CType(Me("mylastEvenDist"),Boolean)
        End Get
        Set
            Me("mylastEvenDist") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastIsWedge() As Boolean
        Get
            Return CType(Me("mylastIsWedge"),Boolean)
        End Get
        Set
            Me("mylastIsWedge") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property mylastColPath2() As String
        Get
            Return CType(Me("mylastColPath2"),String)
        End Get
        Set
            Me("mylastColPath2") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property mylastArcType() As String
        Get
            Return CType(Me("mylastArcType"),String)
        End Get
        Set
            Me("mylastArcType") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("70")>  _
    Public Property mylastSAlpha() As Short
        Get
            Return CType(Me("mylastSAlpha"),Short)
        End Get
        Set
            Me("mylastSAlpha") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastDrawSmooth() As Boolean
        Get
            Return CType(Me("mylastDrawSmooth"),Boolean)
        End Get
        Set
            Me("mylastDrawSmooth") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property mylastColTex3() As String
        Get
            Return CType(Me("mylastColTex3"),String)
        End Get
        Set
            Me("mylastColTex3") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property mylastColPath3() As String
        Get
            Return CType(Me("mylastColPath3"),String)
        End Get
        Set
            Me("mylastColPath3") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property myinf1() As String
        Get
            Return CType(Me("myinf1"),String)
        End Get
        Set
            Me("myinf1") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastUse2Col() As Boolean
        Get
            Return CType(Me("mylastUse2Col"),Boolean)
        End Get
        Set
            Me("mylastUse2Col") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastUseBorderStone() As Boolean
        Get
            Return CType(Me("mylastUseBorderStone"),Boolean)
        End Get
        Set
            Me("mylastUseBorderStone") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastModStone() As Boolean
        Get
            Return CType(Me("mylastModStone"),Boolean)
        End Get
        Set
            Me("mylastModStone") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastModRow() As Boolean
        Get
            Return CType(Me("mylastModRow"),Boolean)
        End Get
        Set
            Me("mylastModRow") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
    Public Property mylastSCnt() As Short
        Get
            Return CType(Me("mylastSCnt"),Short)
        End Get
        Set
            Me("mylastSCnt") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
    Public Property mylastRCnt() As Short
        Get
            Return CType(Me("mylastRCnt"),Short)
        End Get
        Set
            Me("mylastRCnt") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastRandom() As Boolean
        Get
            Return CType(Me("mylastRandom"),Boolean)
        End Get
        Set
            Me("mylastRandom") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property mylastDrawShad() As Boolean
        Get
            Return CType(Me("mylastDrawShad"),Boolean)
        End Get
        Set
            Me("mylastDrawShad") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("35")>  _
    Public Property mylastOccurence() As Short
        Get
            Return CType(Me("mylastOccurence"),Short)
        End Get
        Set
            Me("mylastOccurence") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property mylastshowtooltips() As Boolean
        Get
            Return CType(Me("mylastshowtooltips"),Boolean)
        End Get
        Set
            Me("mylastshowtooltips") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property mydval() As String
        Get
            Return CType(Me("mydval"),String)
        End Get
        Set
            Me("mydval") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property mylastLoadBaseSet() As Boolean
        Get
            Return CType(Me("mylastLoadBaseSet"),Boolean)
        End Get
        Set
            Me("mylastLoadBaseSet") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property mylastAutoStack() As Boolean
        Get
            Return CType(Me("mylastAutoStack"),Boolean)
        End Get
        Set
            Me("mylastAutoStack") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("Symmetrisch")>  _
    Public Property mylastClosure() As String
        Get
            Return CType(Me("mylastClosure"),String)
        End Get
        Set
            Me("mylastClosure") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("14")>  _
    Public Property mylastpitch() As Short
        Get
            Return CType(Me("mylastpitch"),Short)
        End Get
        Set
            Me("mylastpitch") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("150")>  _
    Public Property mylastspan() As Short
        Get
            Return CType(Me("mylastspan"),Short)
        End Get
        Set
            Me("mylastspan") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property mylastSpanCalc() As Boolean
        Get
            Return CType(Me("mylastSpanCalc"),Boolean)
        End Get
        Set
            Me("mylastSpanCalc") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastVarContour() As Boolean
        Get
            Return CType(Me("mylastVarContour"),Boolean)
        End Get
        Set
            Me("mylastVarContour") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0.3")>  _
    Public Property mylastCVGrade() As Double
        Get
            Return CType(Me("mylastCVGrade"),Double)
        End Get
        Set
            Me("mylastCVGrade") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property myLastProject() As String
        Get
            Return CType(Me("myLastProject"),String)
        End Get
        Set
            Me("myLastProject") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property myLastTexture() As String
        Get
            Return CType(Me("myLastTexture"),String)
        End Get
        Set
            Me("myLastTexture") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property CustomText1() As String
        Get
            Return CType(Me("CustomText1"),String)
        End Get
        Set
            Me("CustomText1") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property CustomText2() As String
        Get
            Return CType(Me("CustomText2"),String)
        End Get
        Set
            Me("CustomText2") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property CustomText3() As String
        Get
            Return CType(Me("CustomText3"),String)
        End Get
        Set
            Me("CustomText3") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property CustomText4() As String
        Get
            Return CType(Me("CustomText4"),String)
        End Get
        Set
            Me("CustomText4") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property CustomText5() As String
        Get
            Return CType(Me("CustomText5"),String)
        End Get
        Set
            Me("CustomText5") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property CustomText6() As String
        Get
            Return CType(Me("CustomText6"),String)
        End Get
        Set
            Me("CustomText6") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property CustomText7() As String
        Get
            Return CType(Me("CustomText7"),String)
        End Get
        Set
            Me("CustomText7") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property CustomText8() As String
        Get
            Return CType(Me("CustomText8"),String)
        End Get
        Set
            Me("CustomText8") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property CustomText9() As String
        Get
            Return CType(Me("CustomText9"),String)
        End Get
        Set
            Me("CustomText9") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property CustomText0() As String
        Get
            Return CType(Me("CustomText0"),String)
        End Get
        Set
            Me("CustomText0") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property Setting_B1() As Boolean
        Get
            Return CType(Me("Setting_B1"),Boolean)
        End Get
        Set
            Me("Setting_B1") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property Setting_B2() As Boolean
        Get
            Return CType(Me("Setting_B2"),Boolean)
        End Get
        Set
            Me("Setting_B2") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property Setting_B3() As Boolean
        Get
            Return CType(Me("Setting_B3"),Boolean)
        End Get
        Set
            Me("Setting_B3") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property Setting_B4() As Boolean
        Get
            Return CType(Me("Setting_B4"),Boolean)
        End Get
        Set
            Me("Setting_B4") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property Setting_B5() As Boolean
        Get
            Return CType(Me("Setting_B5"),Boolean)
        End Get
        Set
            Me("Setting_B5") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property Setting_B6() As Boolean
        Get
            Return CType(Me("Setting_B6"),Boolean)
        End Get
        Set
            Me("Setting_B6") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property Setting_B7() As Boolean
        Get
            Return CType(Me("Setting_B7"),Boolean)
        End Get
        Set
            Me("Setting_B7") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property Setting_B8() As Boolean
        Get
            Return CType(Me("Setting_B8"),Boolean)
        End Get
        Set
            Me("Setting_B8") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property Setting_B9() As Boolean
        Get
            Return CType(Me("Setting_B9"),Boolean)
        End Get
        Set
            Me("Setting_B9") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property Setting_B0() As Boolean
        Get
            Return CType(Me("Setting_B0"),Boolean)
        End Get
        Set
            Me("Setting_B0") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
    Public Property myLastStackCnt() As Integer
        Get
            Return CType(Me("myLastStackCnt"),Integer)
        End Get
        Set
            Me("myLastStackCnt") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property mylastShowRef() As Boolean
        Get
            Return CType(Me("mylastShowRef"),Boolean)
        End Get
        Set
            Me("mylastShowRef") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property mylastVariance() As Double
        Get
            Return CType(Me("mylastVariance"),Double)
        End Get
        Set
            Me("mylastVariance") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
    Public Property mylast2CCount() As Integer
        Get
            Return CType(Me("mylast2CCount"),Integer)
        End Get
        Set
            Me("mylast2CCount") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property myLastImportPath() As String
        Get
            Return CType(Me("myLastImportPath"),String)
        End Get
        Set
            Me("myLastImportPath") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastedgerandom() As Boolean
        Get
            Return CType(Me("mylastedgerandom"),Boolean)
        End Get
        Set
            Me("mylastedgerandom") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property mylastheightrandom() As Boolean
        Get
            Return CType(Me("mylastheightrandom"),Boolean)
        End Get
        Set
            Me("mylastheightrandom") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("50")>  _
    Public Property mylastHRFactor() As Byte
        Get
            Return CType(Me("mylastHRFactor"),Byte)
        End Get
        Set
            Me("mylastHRFactor") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("50")>  _
    Public Property mylastERFactor() As Byte
        Get
            Return CType(Me("mylastERFactor"),Byte)
        End Get
        Set
            Me("mylastERFactor") = value
        End Set
    End Property
End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.Brick.MySettings
            Get
                Return Global.Brick.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
