Namespace Brick
''' <summary>
''' Each item is one row of piece lengths, in the unit of SingleWidth. A row holds the HTileAble
''' offset, the start piece(s), full pieces, an optional cut piece and the closing piece.
''' </summary>
Public Class Class_StructureRuns
    Inherits List(Of List(Of Double))
    Private StructureRun As List(Of Double)
    Private m_yClosure As WallClosure
    ''' <summary>
    ''' Zero means the rows have not been built yet.
    ''' </summary>
    Private m_idxStructureWidth As Int16
    Private m_idxCurrentRun As Int16 = 0
    Private m_idxCurrentRunLength As Int16 = 0
    Private m_idxNextRun As Int16 = 0
    Private m_idxNextRunLength As Int16 = 0
    Private m_dGroove As Double
    Private m_dSingleWidth As Double
    Private m_idxTargetWidth As Int16
    Private m_structdef As Class_StructDefinition = Nothing
    Private m_IsStartDelta As Boolean = True
    Private m_IsStartRun As Boolean = False
    Private m_IsEndRun As Boolean = False
    Private m_dXOffset As Double

    Public Enum WallClosure As Byte
        MatchingEdge = 0
        Symetric = 1
        Cut = 2                        ' Idraulico
        BrickUp = 3
        TileAble = 4
        OverEdge = 5                   ' Raccordi sotto gronda
    End Enum


#Region "Constructor Deconstructor"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Closure As WallClosure, _
                   ByVal Groove As Double, _
                   ByVal SingleWidth As Double, _
                   ByVal TargetWidth As Int16, _
                   ByVal StructureDefinition As Class_StructDefinition, _
                   Optional ByVal XOffset As Double = 0)

        m_yClosure = Closure
        m_dGroove = Groove
        m_dSingleWidth = SingleWidth
        m_idxTargetWidth = TargetWidth
        m_structdef = StructureDefinition
        m_dXOffset = XOffset
    End Sub

    ''' <summary>
    ''' Rows are copied from the collection. Groove, widths and StructureDefinition stay at their
    ''' defaults, so StructureWidth cannot build more rows.
    ''' </summary>
    Public Sub New(ByVal collection As System.Collections.Generic.ICollection(Of System.Collections.Generic.List(Of Double)), _
             Optional ByVal Closure As WallClosure = WallClosure.MatchingEdge)
        MyBase.New(collection)
        m_yClosure = Closure
    End Sub


#End Region

    ''' <summary>
    ''' An index outside the list returns Nothing instead of throwing.
    ''' </summary>
    Default Public Overloads ReadOnly Property Runs(ByVal index As Int16) As List(Of Double)
        Get
            Try
                Runs = MyBase.Item(index)
            Catch
                Runs = Nothing
            End Try
            Return Runs
        End Get
    End Property

    Public Property ActualRun(Optional ByVal delta As Double = 0) As Double
        Get
            Try
                ' The row is cached on the first read. After GetNextRun it is the row last stepped
                ' into.
                If StructureRun Is Nothing Then
                    StructureRun = Me.Item(m_idxCurrentRun)
                End If
                ActualRun = StructureRun.Item(m_idxCurrentRunLength) - delta
                Return ActualRun
            Catch
                Return 0
            End Try
        End Get
        Set(ByVal value As Double)
            Try
                ' Writes into the stored row itself. With no cached row or a bad index the value
                ' is silently ignored.
                StructureRun.Item(m_idxCurrentRunLength) = value
            Catch
            End Try
        End Set
    End Property

    Public ReadOnly Property EndRun(Optional ByVal delta As Double = 0) As Double
        Get
            Try
                If StructureRun Is Nothing Then
                    StructureRun = Me.Item(m_idxCurrentRun)
                End If
                ' Last piece of the current row, normally its closing piece.
                EndRun = StructureRun.Item(StructureRun.Count - 1) - delta
                Return EndRun
            Catch
                Return 0
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Reading this property moves the cursor, so every read (a debugger watch included) consumes
    ''' one piece. Item 0 of each row, the HTileAble offset, is returned too. After the last piece
    ''' of the last row it wraps to row 0.
    ''' </summary>
    Public ReadOnly Property GetNextRun(Optional ByVal delta As Double = 0) As Double
        Get

            ' First check if the structure is the one already calculated
            m_idxCurrentRun = m_idxNextRun
            m_idxCurrentRunLength = m_idxNextRunLength

            Try
                StructureRun = Me.Item(m_idxCurrentRun)


                ' IsStartRun is left unchanged on item 0 and cleared only from item 2 on.
                If m_idxCurrentRunLength = 0 Then
                    m_IsStartDelta = True
                    m_IsEndRun = False
                ElseIf m_idxCurrentRunLength = 1 Then
                    m_IsStartRun = True
                    m_IsStartDelta = False
                Else
                    m_IsStartRun = False
                End If


                ' For the next call
                ' Prepare next
                m_idxNextRunLength = m_idxNextRunLength + 1

                ' IsEndRun turns true when the piece being returned is the last one of its row.
                If m_idxNextRunLength = StructureRun.Count Then
                    m_idxNextRun = m_idxNextRun + 1
                    If m_idxNextRun = Count Then
                        m_idxNextRun = 0
                    End If
                    m_idxNextRunLength = 0
                    m_IsEndRun = True
                End If

                GetNextRun = StructureRun.Item(m_idxCurrentRunLength) - delta

            Catch
                Return 0
            End Try
        End Get
    End Property

    Public Property Groove() As Double
        Get
            Return m_dGroove
        End Get
        Set(ByVal value As Double)
            m_dGroove = value
        End Set
    End Property

    Public Property SingleWidth() As Double
        Get
            Return m_dSingleWidth
        End Get
        Set(ByVal value As Double)
            m_dSingleWidth = value
        End Set
    End Property

    Public Property TargetWidth() As Int16
        Get
            Return m_idxTargetWidth
        End Get
        Set(ByVal value As Int16)
            m_idxTargetWidth = value
        End Set
    End Property

    ''' <summary>
    ''' Wall closure type
    ''' </summary>
    Public Property Closure() As WallClosure
        Get
            Return m_yClosure
        End Get
        Set(ByVal value As WallClosure)
            m_yClosure = value
        End Set
    End Property


    ''' <summary>
    ''' Read only
    ''' </summary>
    Public ReadOnly Property StructureWidth() As Int16
        Get
            If m_idxStructureWidth = 0 Then
                Try
                    BuildStructure()
                Catch
                End Try
            End If
            Return m_idxStructureWidth
        End Get
    End Property

    Public Property StructureDefinition() As Class_StructDefinition
        Get
            Return m_structdef
        End Get
        Set(ByVal value As Class_StructDefinition)
            m_structdef = value
        End Set
    End Property

    Public ReadOnly Property IsStartDelta() As Boolean
        Get
            Return m_IsStartDelta
        End Get
    End Property

    Public ReadOnly Property IsStartRun() As Boolean
        Get
            Return m_IsStartRun
        End Get
    End Property

    Public ReadOnly Property IsEndRun() As Boolean
        Get
            Return m_IsEndRun
        End Get
    End Property

    Private Sub BuildStructure()

        ' L'obiettivo primario di questa funzione è la determinazione della 
        ' didstribuzione di mattoni per la parete appena definita.
        ' Il processo si svolge secondo:
        '   a)  Determinazione dell'unità modulare larghezza 
        '       (mattone intero con giunto verticale)
        '   b)  determinazione prima della larghezza target e poi del numero 
        '       di mattoni totali (Intero e qualcosa in più o meno) necessari 
        '       a coprire la larghezza target
        '   c)  Determinazione della larghezza totale della parete ricoperta
        '   d)  Processo iterativo di costruzione
        '       per ogni ordine (corsa) di mattoni:
        '       i)      Posa il primo mattone
        '       ii)     Aggiunge mattoni della giusta lunghezza e fino alla
        '               caratteristica di chiusura. La modularità è sempre mantenuta
        '       iii)    Effettua la chiusura della parete secondo la caratteristica
        '
        ' I dati di chiusura (u1Closure)
        ' y = 0     MatchingEdge    (inizio e fine opposti matchano...)
        ' y = 1     Symetric        (inizio e fine si specchiano)
        ' y = 2     Cut             (non si cura dell'estetica, si taglia)
        ' y = 3      BrickUp        (Tutti gli elementi conservano la struttura modulare)
        ' ModularW = (((DefinitonW - GrooveSize * 3) / 4) + GrooveSize) / 4
        ' TargetL = Int((TargetL / ModularW) + 0.5)
        '
        ' a) la larghezza modulare e default (ModularW)
        ' la somma ai giunti x4 + 2 coste (mattoni)
        ' ModularW = (((DefinitonW - GrooveSize * 3) / 4) + GrooveSize) / 4
        ' b) Lunghezza modulare target H
        ' (costre Totali) Htar = TargetL / ModularW
        ' (mattoni per corsa Htar = (New_H = Htar + GrooveSize) / (H * 4 + GrooveSize * 3)
        ' se lo spessore prima lo mettiamo in mezzo divide mattoni.
        ' Numbers of mattoni totali orizzontale spalmati sulla parete
        Dim oHorizBricksNumber As Int16
        ' The width of the structure is:
        '   i)  Modular Width
        '   ii) Divided by the closure width.
        ' Modular width is determined targeting the structure width x 4
        ' Div is divided by the groove, widths, multiplications:
        ' DefnW = H(w+g)4*w+g*3
        Dim oStructureWidth As Int16
        Dim dDeltaBegin As Double
        Dim dDeltaEnd As Int16
        Dim HTileAble As Double

        Dim dCurrentDimension As Double
        Dim idxCurrRow As Int16
        Dim dCurrentModularWidth As Double

        ' Modular Width
        dCurrentModularWidth = ((m_dSingleWidth - (3 * m_dGroove)) / 4) + m_dGroove
        '
        ' Horizontal Numbers of mattoni
        oHorizBricksNumber = CType(Int(m_idxTargetWidth / dCurrentModularWidth + 0.5), Int16)

        ' Check if the verco has pure stecchetti number i.g. 4, 8, 12, 16...
        If InStr(m_structdef.Name, "VERCO") > 0 Then
            ' Round down 4
            oHorizBricksNumber -= (oHorizBricksNumber Mod 4)
        ElseIf InStr(m_structdef.Name, "BUTTERFLY") > 0 Then
            oHorizBricksNumber -= (oHorizBricksNumber Mod 6)
        ElseIf InStr(m_structdef.Name, "TERA") > 0 Or InStr(m_structdef.Name, "TITAN") > 0 Then
            oHorizBricksNumber -= (oHorizBricksNumber Mod 10)
        End If
        ' Width of that structure
        oStructureWidth = CType(Int(oHorizBricksNumber * dCurrentModularWidth + 0.5), Int16)
        '
        Select Case m_yClosure
            Case WallClosure.MatchingEdge
                dDeltaEnd = CType(oStructureWidth - m_dGroove, Int16)
                dDeltaBegin = (8 * dCurrentModularWidth - m_dGroove)
                HTileAble = 0
            Case WallClosure.Symetric
                dDeltaEnd = CType(oStructureWidth + m_dGroove, Int16)
                dDeltaBegin = (8 * dCurrentModularWidth + m_dGroove)
                HTileAble = m_dGroove
            Case WallClosure.TileAble
                dDeltaEnd = CType(oStructureWidth - m_dGroove, Int16)
                dDeltaBegin = (8 * dCurrentModularWidth - m_dGroove)
                HTileAble = 0
            Case WallClosure.Cut
                dDeltaEnd = m_idxTargetWidth
                dDeltaBegin = 4 * dCurrentModularWidth
                HTileAble = 0
            Case WallClosure.BrickUp
                dDeltaEnd = CType(oStructureWidth + m_dGroove, Int16)
                dDeltaBegin = (8 * dCurrentModularWidth + m_dGroove)
                HTileAble = m_dGroove
            Case WallClosure.OverEdge
                ' C0 is the widest row in modules, taken as StartDelta plus the Cycle values. Each
                ' pass calls NextRow, so the definition is advanced Rows times before the build
                ' loop reads it.
                Dim C0 As Int16 = 0
                Dim L As Int16 = 0
                For idxCurrRow = 0 To m_structdef.Rows - 1
                    L = CType(m_structdef.StartDelta, Int16)
                    For Each dCycle As Double In m_structdef.Cycle
                        L = CType(L + dCycle, Int16)
                    Next
                    m_structdef.NextRow()
                    If L > C0 Then C0 = L
                    L = 0
                Next
                dDeltaEnd = CType(C0 * dCurrentModularWidth + 2 * m_dGroove, Int16)
                dDeltaBegin = m_dGroove
                HTileAble = 0
        End Select

        '
        '--------------------------------------------------------------------------------
        '
        ' Now performs the calculation of the distribution
        ' of brick lengths on each row
        Dim idxNumRun As Int16 = 1
        Dim dPartialLength As Double = 0
        Dim dBeginMiddle As Double
        Dim dRunsLength As Double
        Dim ClosingLength As Double
        Dim PrevRunLength As Int16
        Dim PrevStartLength As Int16

        ' x = row #
        ' y = Length of H brick (unit of measure 1 H)
        For idxCurrRow = 1 To m_structdef.Rows
            StructureRun = New List(Of Double)
            ' Item 0 of every row holds HTileAble, a groove for Symetric and BrickUp and 0
            ' otherwise. Item 1 is the start piece that lastratio reads.
            StructureRun.Add(HTileAble)
            dCurrentDimension = m_structdef.StartDelta

            If dCurrentDimension <= 4 Then
                ' If the deta(i,0) is adjacent the wall closure then the startup is relative delta is always added
                ' to the limit cases the absolute wall reference is then the x0.5?
                ' Start the absolute length with the gap in mind.
                StructureRun.Add(dCurrentDimension * dCurrentModularWidth)
                dPartialLength = StructureRun.Item(StructureRun.Count - 1) - m_dXOffset
            ElseIf dCurrentDimension > 4 Then
                If m_yClosure = WallClosure.OverEdge Then
                    StructureRun.Add(dCurrentDimension * dCurrentModularWidth)
                    dPartialLength = StructureRun.Item(StructureRun.Count - 1) - m_dXOffset
                Else
                    ' the very general case is that the delta is unlimited.
                    ' It is the case determined by the slope of the wall which
                    ' also theoretically could be set to unlimited length. so a first
                    ' simple solution is to consider the sun power visible area of one floor
                    ' and indifferently limits to 7 modules length.
                    If dCurrentDimension > 7 Then dCurrentDimension = 7
                    Try
                        PrevStartLength = CType(Me.Item(idxNumRun - 2).Item(1) / dCurrentModularWidth, Int16)
                    Catch
                        PrevStartLength = 0
                    End Try
                    Select Case dCurrentDimension
                        Case 5
                            If PrevStartLength = 3 Then
                                StructureRun.Add(2 * dCurrentModularWidth)
                                StructureRun.Add(3 * dCurrentModularWidth)
                            Else
                                StructureRun.Add(3 * dCurrentModularWidth)
                                StructureRun.Add(2 * dCurrentModularWidth)
                            End If
                        Case 6
                            If PrevStartLength >= 2 Then
                                StructureRun.Add(2 * dCurrentModularWidth)
                                StructureRun.Add(4 * dCurrentModularWidth)
                            Else
                                StructureRun.Add(4 * dCurrentModularWidth)
                                StructureRun.Add(2 * dCurrentModularWidth)
                            End If
                        Case 7
                            If PrevStartLength = 3 Then
                                StructureRun.Add(4 * dCurrentModularWidth)
                                StructureRun.Add(3 * dCurrentModularWidth)
                            Else
                                StructureRun.Add(3 * dCurrentModularWidth)
                                StructureRun.Add(4 * dCurrentModularWidth)
                            End If
                    End Select
                    dPartialLength = StructureRun(StructureRun.Count - 1) + StructureRun(StructureRun.Count - 2) - 2 * m_dXOffset
                End If
            End If

            ' Full pieces stop while dDeltaBegin is still free for the closing part. Each piece
            ' counts its length less m_dXOffset.
            Do While dPartialLength + m_structdef.Length * dCurrentModularWidth <= dDeltaEnd - dDeltaBegin
                StructureRun.Add(m_structdef.Length * dCurrentModularWidth)
                ' remove the gap
                dPartialLength += StructureRun.Item(StructureRun.Count - 1) - m_dXOffset
                m_structdef.NextLength()
            Loop

            ' Now there's the custom closure
            ' Closing
            ' actual dimension

            Dim lastratio As Double = StructureRun.Item(1) / dCurrentModularWidth
            Try
                ' Last piece of the previous row, in modules. It is 0 on the first row because
                ' index -1 throws.
                PrevRunLength = CType(Me.Item(idxNumRun - 2).Item(Me.Item(idxNumRun - 2).Count - 1) / dCurrentModularWidth, Int16)
            Catch
                PrevRunLength = 0
            End Try
            '
            If m_yClosure = WallClosure.MatchingEdge Then
                ' get last brick
                If lastratio > 2 Then
                    ClosingLength = 2 * dCurrentModularWidth
                ElseIf lastratio = 2 Then
                    If PrevRunLength = 3 Or InStr(m_structdef.Name, "OPEN") > 0 Then
                        ClosingLength = 4 * dCurrentModularWidth
                    Else
                        ClosingLength = 3 * dCurrentModularWidth
                    End If
                Else
                    ClosingLength = 0
                End If
            ElseIf m_yClosure = WallClosure.Symetric Then
                ClosingLength = lastratio * dCurrentModularWidth
            ElseIf m_yClosure = WallClosure.Cut Then
                ClosingLength = 0
            ElseIf m_yClosure = WallClosure.BrickUp Then
                ClosingLength = lastratio * dCurrentModularWidth
            ElseIf m_yClosure = WallClosure.TileAble Then
                ClosingLength = (m_structdef.PreviousLength - lastratio) * dCurrentModularWidth
            End If

            Select Case m_yClosure
                Case WallClosure.BrickUp
                    ' Full pieces are added only while 1.95 modules stay free for the cut piece.
                    dBeginMiddle = 1.95 * dCurrentModularWidth
                Case WallClosure.Cut
                    dBeginMiddle = 0
                Case WallClosure.MatchingEdge
                    dBeginMiddle = 1.95 * dCurrentModularWidth
                Case WallClosure.Symetric
                    dBeginMiddle = 1.95 * dCurrentModularWidth
                Case WallClosure.TileAble
                    dBeginMiddle = 0
                Case WallClosure.OverEdge
            End Select

            ' Removes last brick from last row JolleyEnd, Closing, gap 
            dRunsLength = dDeltaEnd - dPartialLength - (ClosingLength - If(HTileAble = 0, m_dGroove, -m_dGroove))
            Do While m_structdef.Length * dCurrentModularWidth <= dRunsLength - dBeginMiddle
                StructureRun.Add(m_structdef.Length * dCurrentModularWidth)
                dRunsLength -= StructureRun.Item(StructureRun.Count - 1) - m_dXOffset
                m_structdef.NextLength()
            Loop

            ' Now the closing length is handled for each case
            If dRunsLength > 4.5 * dCurrentModularWidth Then
                ' usually there's a wall end and a door in other words it is
                If ClosingLength / dCurrentModularWidth = 2 Then
                    ' 552
                    StructureRun.Add(3 * dCurrentModularWidth)
                ElseIf InStr(m_structdef.Name, "JOLLY") > 0 Or InStr(m_structdef.Name, "TURBO") > 0 Then
                    ' The classic 45 17.5 Jolly
                    ' add 3H
                    StructureRun.Add(3 * dCurrentModularWidth)
                Else
                    StructureRun.Add(4 * dCurrentModularWidth)
                End If
                dRunsLength -= StructureRun.Item(StructureRun.Count - 1) - m_dXOffset
            End If

            If m_yClosure = WallClosure.TileAble Then
                If dRunsLength >= 1 * dCurrentModularWidth Then
                    ' The first condition could fit
                    ' in the tileable closure in the end delta
                    ' e.g. could be added to d6 making the wall 92 or what else
                    dDeltaEnd = ((m_structdef.Length * dCurrentModularWidth) - (dRunsLength - m_dGroove)) + dDeltaEnd
                    StructureRun.Add(m_structdef.Length * dCurrentModularWidth)
                Else
                    ' Create here also a bump for small deltas
                    dDeltaEnd = dDeltaEnd - (dRunsLength - m_dGroove)
                End If
            Else
                ' A rest no larger than one groove is dropped, not laid as a piece.
                If dRunsLength > m_dGroove Then
                    StructureRun.Add(dRunsLength)
                End If
            End If

            If ClosingLength > 0 Then
                StructureRun.Add(ClosingLength)
            End If
            Me.Add(StructureRun)
            m_structdef.NextRow()
            idxNumRun += 1
        Next

        ' The reported width is the end limit, not the sum of the laid pieces. The cached row is
        ' dropped, so ActualRun and EndRun read row 0 until GetNextRun steps on.
        m_idxStructureWidth = dDeltaEnd
        StructureRun = Nothing

    End Sub


End Class

Public Class Class_ValueSetting
    Private m_dMinVal As Double = 0
    ''' <summary>
    ''' By default MaxVal (-1) is below MinVal (0), and nothing here enforces MinVal &lt;= MaxVal.
    ''' </summary>
    Private m_dMaxVal As Double = -1
    Private m_dStepWidth As Double = 1
    Private m_sFormat As String = "#0.000"

    Public Sub New()
    End Sub

    Public Sub New(ByVal MinVal As Double, _
                   ByVal MaxVal As Double, _
                   ByVal StepWidth As Double, _
                   ByVal Format As String)

        m_dMinVal = MinVal
        m_dMaxVal = MaxVal
        ' Only the constructor replaces a non-positive step with 1; the StepWidth setter stores
        ' any value.
        If StepWidth <= 0 Then
            m_dStepWidth = 1
        Else
            m_dStepWidth = StepWidth
        End If
        m_sFormat = Format

    End Sub

    Public Property MinVal() As Double
        Get
            Return m_dMinVal
        End Get
        Set(ByVal value As Double)
            m_dMinVal = value
        End Set
    End Property

    Public Property MaxVal() As Double
        Get
            Return m_dMaxVal
        End Get
        Set(ByVal value As Double)
            m_dMaxVal = value
        End Set
    End Property

    Public Property StepWidth() As Double
        Get
            Return m_dStepWidth
        End Get
        Set(ByVal value As Double)
            m_dStepWidth = value
        End Set
    End Property

    Public Property Format() As String
        Get
            Return m_sFormat
        End Get
        Set(ByVal value As String)
            m_sFormat = value
        End Set
    End Property

End Class
End Namespace
