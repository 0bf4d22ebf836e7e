''' <summary>
''' Reads one PCF into General's module-wide model, then processes and writes every element there.
''' A line that starts in column 1 opens a block; an indented line belongs to the block above.
''' </summary>
Public Class _PcfFile
    ''' <summary>
    ''' One member for each element class that the reader creates.
    ''' </summary>
    Public Enum EType
        Pipe = 1
        Elbow
        Tee
        Cross
        Olet
        Flange
        Valve
        Valve_Angle
        Valve_3Way
        Valve_4Way
        Reducer_Concentric
        Reducer_Eccentric
        Instrument
        Instrument_Angle
        Instrument_3Way
        Instrument_4Way
        Instrument_Offset
        Instrument_Tee
        Filter
        Filter_Angle
        Filter_Offset
        Trap
        Trap_Angle
        Trap_Offset
        Misc_Component
        Misc_Component_Angle
        Misc_Component_Offset
        Misc_Hygenic
        Union
        Lapjoint_Ring
        Lapjoint_Stubend
        Y_Piece_Fitting
        Elbo_Teed
    End Enum

    ''' <summary>
    ''' Appends a new element of the given type at index numelements (the list is used from 1).
    ''' </summary>
    Public Function AllocateElement(ByVal Type As EType)
        Dim Item As Object
        ' Elements take LoadSegId when they are created, so a file that gives no temperature or
        ' pressure gets its 0-degree case here, before the first element, rather than in WriteLoads.
        If numloads = 0 Then AllocateLoad(0)
        Select Case Type
            Case EType.Pipe : Item = New _Pipe
            Case EType.Elbow : Item = New _Elbow
            Case EType.Tee : Item = New _Tee
            Case EType.Cross : Item = New _Cross
            Case EType.Olet : Item = New _Olet
            Case EType.Flange : Item = New _Flange
            Case EType.Valve : Item = New _Valve
            Case EType.Valve_Angle : Item = New _Valve_Angle
            Case EType.Valve_3Way : Item = New _Valve_3Way
            Case EType.Valve_4Way : Item = New _Valve_4Way
            Case EType.Reducer_Concentric : Item = New _Reducer_Concentric
            Case EType.Reducer_Eccentric : Item = New _Reducer_Eccentric
            Case EType.Instrument : Item = New _Instrument
            Case EType.Instrument_Angle : Item = New _Instrument_Angle
            Case EType.Instrument_3Way : Item = New _Instrument_3Way
            Case EType.Instrument_4Way : Item = New _Instrument_4Way
            Case EType.Instrument_Offset : Item = New _Instrument_Offset
            Case EType.Instrument_Tee : Item = New _Instrument_tee
            Case EType.Filter : Item = New _Filter
            Case EType.Filter_Angle : Item = New _Filter_Angle
            Case EType.Filter_Offset : Item = New _Filter_Offset
            Case EType.Trap : Item = New _Trap
            Case EType.Trap_Angle : Item = New _Trap_Angle
            Case EType.Trap_Offset : Item = New _Trap_Offset
            Case EType.Misc_Component : Item = New _Misc_Component
            Case EType.Misc_Component_Angle : Item = New _Misc_Component_Angle
            Case EType.Misc_Component_Offset : Item = New _Misc_Component_Offset
            Case EType.Misc_Hygenic : Item = New _Misc_Hygenic
            Case EType.Union : Item = New _Union
            Case EType.Lapjoint_Ring : Item = New _Lapjoint_ring
            Case EType.Lapjoint_Stubend : Item = New _Lapjoint_stubend
            Case EType.Y_Piece_Fitting : Item = New _Y_Piece_fitting
            Case EType.Elbo_Teed : Item = New _Elbo_teed
        End Select
        numelements = numelements + 1
        ReDim Preserve element(numelements)
        element(numelements) = New _Element
        element(numelements).Etype = Type
        element(numelements).pEtype = Item
        Item.einx = numelements
    End Function

    ''' <summary>
    ''' Opens the block that the keyword names and returns the object its lines go to, or Nothing
    ''' for a block that is passed over.
    ''' </summary>
    Private Function OpenBlock(ByVal Keyword As String) As Object
        Select Case Keyword
            Case "PIPE" : AllocateElement(EType.Pipe)
            Case "ELBOW", "BEND" : AllocateElement(EType.Elbow)
            Case "TEE" : AllocateElement(EType.Tee)
            Case "CROSS" : AllocateElement(EType.Cross)
            Case "OLET" : AllocateElement(EType.Olet)
            Case "FLANGE" : AllocateElement(EType.Flange)
            Case "VALVE" : AllocateElement(EType.Valve)
            Case "VALVE-ANGLE" : AllocateElement(EType.Valve_Angle)
            Case "VALVE-3WAY" : AllocateElement(EType.Valve_3Way)
            Case "VALVE-4WAY" : AllocateElement(EType.Valve_4Way)
            Case "REDUCER-CONCENTRIC" : AllocateElement(EType.Reducer_Concentric)
            Case "REDUCER-ECCENTRIC" : AllocateElement(EType.Reducer_Eccentric)
            Case "INSTRUMENT" : AllocateElement(EType.Instrument)
            Case "INSTRUMENT-ANGLE" : AllocateElement(EType.Instrument_Angle)
            Case "INSTRUMENT-3WAY" : AllocateElement(EType.Instrument_3Way)
            Case "INSTRUMENT-4WAY" : AllocateElement(EType.Instrument_4Way)
            Case "INSTRUMENT-OFFSET" : AllocateElement(EType.Instrument_Offset)
            Case "INSTRUMENT-TEE" : AllocateElement(EType.Instrument_Tee)
            Case "FILTER" : AllocateElement(EType.Filter)
            Case "FILTER-ANGLE" : AllocateElement(EType.Filter_Angle)
            Case "FILTER-OFFSET" : AllocateElement(EType.Filter_Offset)
            Case "TRAP" : AllocateElement(EType.Trap)
            Case "TRAP-ANGLE" : AllocateElement(EType.Trap_Angle)
            Case "TRAP-OFFSET" : AllocateElement(EType.Trap_Offset)
            Case "MISC-COMPONENT" : AllocateElement(EType.Misc_Component)
            Case "MISC-COMPONENT-ANGLE" : AllocateElement(EType.Misc_Component_Angle)
            Case "MISC-COMPONENT-OFFSET" : AllocateElement(EType.Misc_Component_Offset)
            Case "MISC-HYGIENIC" : AllocateElement(EType.Misc_Hygenic)
            Case "UNION" : AllocateElement(EType.Union)
            Case "LAPJOINT-RING" : AllocateElement(EType.Lapjoint_Ring)
            Case "LAPJOINT-STUBEND" : AllocateElement(EType.Lapjoint_Stubend)
            Case "Y-PIECE-FITTING" : AllocateElement(EType.Y_Piece_Fitting)
            Case "ELBOW-TEED" : AllocateElement(EType.Elbo_Teed)
            Case "SUPPORT"
                numlnod = numlnod + 1
                ReDim Preserve LNodes(numlnod)
                LNodes(numlnod) = New _LNodes
                ' The support's position is filled in place when its CO-ORDS line is read.
                SupportPntsCount = SupportPntsCount + 1
                ReDim Preserve SupportPnts(SupportPntsCount)
                SupportPnts(SupportPntsCount) = LNodes(numlnod).Pos
                Return LNodes(numlnod)
            Case Else : Return Nothing
        End Select
        Return element(numelements).pEtype
    End Function

    ''' <summary>
    ''' Reads General's Pcf file to its end. Every line is reduced to single blanks before any
    ''' Read gets it. False, after a message that names the line, when a line cannot be read.
    ''' </summary>
    Public Function Read() As Boolean
        Dim Line As String = Pcf.Read()
        Dim Item As Object = Nothing
        Dim Toks() As String
        Dim Indented As Boolean
        Dim InMaterials As Boolean = False
        LineNumber = 1
        While Line <> "FINISH"
            Try
                Indented = Line.Length > Line.TrimStart().Length
                Line = ToSingleBlank(Line)
                Toks = Split(Line, " ")
                If Not Indented And Not InMaterials Then Item = OpenBlock(Toks(0))
                If InMaterials Then
                    ' Every line goes to the newest entry; an ITEM-CODE line appends the next one.
                    If numMtrl_Info > 0 Then Item = Mtrl_Info(numMtrl_Info)
                    Item.Read(Line)
                ElseIf Item Is Nothing Then
                    Select Case Toks(0)
                        Case "UNITS-BORE"
                            BoreUnits = Left(Toks(1), 2)
                            IsInchSixteenths = (Toks(1) = "INCH-SIXTEENTH")
                        Case "UNITS-CO-ORDS"
                            CoordUnits = Toks(1)
                        Case "UNITS-WEIGHT"
                            WtUnits = Left(Toks(1), 2)
                        Case "PIPELINE-REFERENCE"
                            PipeLineRef = Toks(1)
                        Case "PIPELINE-TEMP"
                            LoadSegId = AllocateLoad(Toks(1))
                        Case "PIPELINE-PRESSURE"
                            LoadSegId = AddPressure(Toks(1))
                        Case "MATERIALS"
                            InMaterials = True
                            ' Takes the lines before the first ITEM-CODE.
                            Item = New _Material_Info
                    End Select
                ElseIf Indented Then
                    Item.Read(Line)
                End If
            Catch
                ShowError("Unable to read line " & LineNumber & " of PCF file '" & Pcf.FileName & "'. Conversion Failed.")
                Return False
            End Try
            LineNumber = LineNumber + 1
            Line = Pcf.Read()
        End While
        Return True
    End Function

    ''' <summary>
    ''' Runs over all elements of the run, not only those of the file this reader read. Olets and
    ''' supports first split the pipes they lie inside, so that their nodes join the run.
    ''' </summary>
    Public Function Process() As Boolean
        Dim i As Integer
        For i = 1 To OletCentrPntsCount
            SplitPipes(OletCentrPnts(i))
        Next
        For i = 1 To SupportPntsCount
            SplitPipes(SupportPnts(i))
        Next
        For i = 1 To numelements
            element(i).pEtype.Process()
        Next
        Return True
    End Function

    ''' <summary>
    ''' Splits each pipe that Cp lies inside. It runs over the pieces that earlier splits appended,
    ''' so one pipe can carry several olets and supports.
    ''' </summary>
    Private Sub SplitPipes(ByVal Cp As _Position)
        Dim i As Integer
        For i = 1 To numelements
            If element(i).Etype = EType.Pipe AndAlso PointOnLine(element(i).pEtype.valP1, element(i).pEtype.valP2, Cp) Then
                BreakPipe(i, Cp)
            End If
        Next
    End Sub

    Public Function Write()
        Dim i As Integer
        For i = 1 To numelements
            element(i).pEtype.Write()
        Next
    End Function
End Class
