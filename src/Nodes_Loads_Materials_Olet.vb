Public Class _LNodes
    ' pcf is the ONLY keyword which this class handles
    ' Need to apply here the tam, tail and support loads code

    Public Node As Integer
    Public NX As Double
    Public NY As Double
    Public NZ As Double
    Public AX As Double
    Public AY As Double
    Public AZ As Double
    Public Type As String
    Public Service As Integer = 1  ' PDS recognises 0, 1, ...
    Public FX As Double
    Public FY As Double
    Public FZ As Double
    Public MX As Double
    Public MY As Double
    Public MZ As Double
    Public Pos As New _Position
    Public TAM As Boolean = False
    Public ALL As Boolean = False
    Public Function Read(ByVal LineInfo As String)

        ' The Line is like :-
        ' REPORT-INCLUSIVE-LOADS

        Dim totalinfo() As Object

        ' We need to parse the line up against the keywordsto extract info out of it

        totalinfo = Split(LineInfo, " ")

        ' Split on a single space means a doubled space gives an empty token and moves every later
        ' field along by one.
        Select Case totalinfo(0)

            Case "CO-ORDS"

                Pos.x = Decode_double(totalinfo(1))
                Pos.y = Decode_double(totalinfo(2))
                Pos.z = Decode_double(totalinfo(3))
                ' The node number comes from the position, so CO-ORDS must be read before write
                ' for the records to carry a real node.
                Node = AllocateNode(Pos)

            Case "ATTRIBUTE1" ' Orientation

                ' We are using attribute 1 to store tam and nx,ny,nz
                NX = Decode_double(totalinfo(1))
                NY = Decode_double(totalinfo(2))
                NZ = Decode_double(totalinfo(3))
                AX = 0 : AY = 0 : AZ = 0
                TAM = True

            Case "ATTRIBUTE2" ' Loading

                FX = Decode_force(totalinfo(1))
                FY = Decode_force(totalinfo(2))
                FZ = Decode_force(totalinfo(3))

                MX = Decode_moment(totalinfo(4))
                MY = Decode_moment(totalinfo(5))
                MZ = Decode_moment(totalinfo(6))
                ALL = True

        End Select

    End Function

    ''' <summary>
    ''' Each record is written only if its own ATTRIBUTE line was read, so a node can get neither,
    ''' one or both.
    ''' </summary>
    Public Sub write()

        ' Writes out all the LNODE statements in the PDN file

        If TAM Then Nfile.Write(MLNOD & "," & Node & ",MV," & Service & "," & NX & "," & NY & "," & NZ & "," & AX & "," & AY & "," & AZ)

        If ALL Then Nfile.Write(MLNOD & "," & Node & ",AL," & Service & "," & FX & "," & FY & "," & FZ & "," & MX & "," & MY & "," & MZ)


    End Sub

    Public Sub New()

    End Sub

End Class
Public Class _Loads

    ' This class deals with the LOADS PCF keyword

    ' Keyword is LOADS

    'HELM-SUPPORT-LOADS
    'F1 0.0 T1 0.0
    'F2 0.0 T2 0.0
    'F3 0.0 T3 0.0

    'REPORT-FRICTION
    'F4 0.0 T4 0.0
    'F5 0.0 T5 0.0
    'F6 0.0 T6 0.0


    Public P1, P2, P3, P4, P5, P6 As Double
    Public T1, T2, T3, T4, T5, T6 As Double

    ' Support load information

    Public SegId As String
    Public Sub New()
        P1 = 0.0
        P2 = 0.0
        P3 = 0.0
        P4 = 0.0
        P5 = 0.0
        P6 = 0.0
        T1 = 0.0
        T2 = 0.0
        T3 = 0.0
        T4 = 0.0
        T5 = 0.0
        T6 = 0.0

    End Sub
    Public Function GenerateSegId() As Double
        ' Generate a random number for the segid
        Randomize(10000)
        ' Rnd is in [0, 1), so the result runs from 10000 to 109998; for example Rnd = 0.5 gives
        ' Int(59999.5) = 59999.
        SegId = CInt(Int(99999 * Rnd() + 10000))
        ' Components created after this call pick up the new load set through LoadSegId.
        LoadSegId = SegId
    End Function

    Public Sub write()

        ' Writes out the LOADS information in the PDN file and also the LSET statements

        Nfile.Write(MLOAD & "," & SegId & ",1,3," & P1 & "," & T1 & "," & P2 & "," & T2 & "," & P3 & "," & T3)
        Nfile.Write(MLOAD & "," & SegId & ",4,6," & P4 & "," & T4 & "," & P5 & "," & T5 & "," & P6 & "," & T6 & "," & SpGravity)
        ' The LSET record refers to the same SegId as the two load records above it.
        Nfile.Write("LSET," & SegId & ",3,5,6,3")


    End Sub

End Class
Public Class _Material_Info

    ' This class is used to determine the material of the components used for weight computations

    Public Item_Code As String
    Public Type As String
    Public Spec As String
    Public Clas As String
    Public Material As String
    Public Grade As String
    Public Schedule As String

    Public Function Read(ByVal LineInfo As String)

        Dim strall() As String

        strall = Split(LineInfo, " ")

        ' A keyword with no value is ignored, so strall(1) always exists in the cases below.
        If UBound(strall) < 1 Then Exit Function

        Select Case UCase(strall(0))

            Case "ITEM-CODE" ' Always comes first and then followed by others

                AllocateMaterialInfo(strall(1))

            Case "TYPE"

                Type = strall(1)

            Case "SPEC"

                Spec = strall(1)

            Case "CLASS"

                Clas = strall(1)

            Case "MATERIAL"

                Material = strall(1)

            Case "GRADE"

                Grade = strall(1)

            Case "SCHEDULE"

                Schedule = strall(1)

        End Select
    End Function

End Class
Public Class _Misc_Component
    Inherits _Connector
    ' This class is meant to handle what is written for a elbow, tees etc. in PDMS
End Class
Public Class _Misc_Component_Angle
    Inherits _Connector
End Class
Public Class _Misc_Component_Offset
    Inherits _Reducer_Eccentric
End Class
Public Class _Misc_Hygenic
    Inherits _Connector
End Class
Public Class _Nodes

    ' This class is to handle the output in the PDN file for NODE statement
    ' HYGENIC statements does not generate these nodes
    Public Index As Integer
    Public Pos As New _Position
    Public Iden As Integer = 2
    Public Function Process(ByVal Nindex As Integer, ByVal Node As _Position)

        ' The values are copied into this node's own position rather than keeping the caller's
        ' object.
        Pos.x = Node.x
        Pos.y = Node.y
        Pos.z = Node.z

        ' To generate a unique index for the node

        Index = Nindex

    End Function

    Public Sub write()

        ' Write the node statement in the PDN file

        Nfile.Write(MNODE & "," & Index & "," & Pos.x & "," & Pos.y & "," & Pos.z & "," & Iden)

    End Sub

End Class
Public Class _Olet

    ' This class is used to identify OLET and handle them

    Public einx As Integer
    Protected P1 As New _Position   'Centre point
    Protected P2 As New _Position

    Protected PointDefined As Short = 0 ' 0 for no point and 1 for point defined

    Protected NS1 As Double      ' These are node numbers for centre point and olet connection
    Protected NS2 As Double      ' This applies  so far for this arrangement only coz of cii limitation
    Protected Wtk1 As Double
    Protected Wtk2 As Double
    Protected Od1 As Double
    Protected Od2 As Double
    Protected Conn1 As String = ""
    Protected Conn2 As String = ""
    Protected Rating1 As String = ""
    Protected Rating2 As String = ""
    Protected DryWt As Double
    Protected ComType As String = "PI"
    Protected ComId As String
    ''' <summary>
    ''' Also captured at creation, so a later pipeline reference does not reach an olet that already
    ''' exists.
    ''' </summary>
    Protected PipeSpec As String = PipeLineRef
    Protected Code As String = "CODE0"
    Protected Arrive As Integer
    Protected Leave As Integer

    ' Menus on which the  bom info needs to be processed

    Protected Material As String
    Protected WetWt As Double = 0.0
    Protected IntenFacAtCen As Double = 0.0
    Protected Radius As Double = 0.0
    Protected InsulationWt As Double = 0.0
    Protected SymbolId As String = 0
    ''' <summary>
    ''' Captured once, when the olet is created, so the olet takes the load set current at that
    ''' moment; a later GenerateSegId call does not change it.
    ''' </summary>
    Protected SegId As String = LoadSegId

    'ITEM-CODE        	    <item_code>
    'SPECIFICATION       	<specification_ID>
    'WEIGHT          		<weight>
    Protected ItemCode As String
    Public Function Read(ByVal LineInfo As String)

        ' The Line is like :-
        ' CENTRE-POINT <Centre point coordinates>
        ' SUBJECT-TO-CONNECTION (this need not be used since the centre point attribute simply mentions this)
        ' BRANCH1-POINT <Centre point coordinates>           ' This gives the node ,type and axis of the olet
        ' SKEY <identification key>
        ' ITEM-CODE <STEEL_WELDING>
        ' CONNECTION-STYLE BCS (This should give the connnection type and the olet diemeter from the item data)
        ' END-CONNECTION-STYLE
        ' PIPELINE-REFERENCE J141AA
        ' WEIGHT <Weight>
        ' UNIQUE COMPONENT IDENTIFIER XYH1C1 <Needs to be unique for every component)
        ' <unique-component-identifier1 x><uci2 olet name in ditabase)
        ' BOLTING-POINT <coordinates>   
        ' ANGULAR-POSITION 0.0 <deg>
        ' OLET-DIAMETER   0.0


        Dim strall
        ' We need to parse the line up against the keywordsto extract info out of it

        strall = Split(LineInfo, " ")

        ' CENTRE-POINT needs three coordinates and BRANCH1-POINT needs four fields; a shorter line
        ' throws, since the token count is not checked here.
        Select Case strall(0)

            Case "CENTRE-POINT"

                P1.x = Decode_double(strall(1))
                P1.y = Decode_double(strall(2))
                P1.z = Decode_double(strall(3))
                ' The count goes up before the ReDim, so the first point lands at index 1 and
                ' index 0 stays unused; every CENTRE-POINT line adds another entry.
                OletCentrPntsCount = OletCentrPntsCount + 1
                ReDim Preserve OletCentrPnts(OletCentrPntsCount)
                OletCentrPnts(OletCentrPntsCount) = P1

            Case "BRANCH1-POINT"

                P2.x = Decode_double(strall(1))
                P2.y = Decode_double(strall(2))
                P2.z = Decode_double(strall(3))
                NS2 = decode_ns(strall(4))
                ' Both connection records carry the branch size, because only BRANCH1-POINT
                ' supplies one.
                NS1 = NS2

            Case "ITEM-CODE"

                ItemCode = strall(1)


            Case "WEIGHT"

                DryWt = decode_weight(strall(1))

            Case "UNIQUE-COMPONENT-IDENTIFIER", "UCI"

                ComId = ToName(strall(1))
        End Select

    End Function

    Public Function AssignConns()

        ' Gets the nodes allocated for the centre and branch1 points
        Arrive = AllocateNode(P1)
        Leave = AllocateNode(P2)

    End Function


    ''' <summary>
    ''' Process must run before Write, because Write uses the Arrive and Leave nodes found here.
    ''' </summary>
    Public Function Process()
        AssignConns()
        ' This replaces any identifier read from a UNIQUE-COMPONENT-IDENTIFIER or UCI line, so the
        ' value read there is never written.
        ComId = GenerateUniqueNumber()
        Dim mt As String = GetMaterial(ItemCode)
        ' An empty lookup keeps whatever Material already held instead of clearing it.
        If (mt <> "") Then
            Material = mt
        End If
    End Function


    Public Function Write()

        ' 11 Apr 04 : This was for OLET alone earlier. Now this is changed with an HA component added
        ' to the gubbins


        Nfile.Write(ComType & "," & ComId & "," & PipeSpec & ",," & Code & "," & Arrive & "," & Leave)

        Nfile.Write(MPROP & "," & ComType & "," & ComId & ",1," & Material & "," & DryWt & "," & WetWt & "," & IntenFacAtCen & "," & SymbolId & "," & Radius & "," & InsulationWt)

        Nfile.Write(MPROP & "," & ComType & "," & ComId & ",3," & NS1 & "," & Od1 & "," & Conn1 & "," & Wtk1 & "," & Rating1 & "," & SegId)


        Nfile.Write(MPROP & "," & ComType & "," & ComId & ",4," & NS2 & "," & Od2 & "," & Conn2 & "," & Wtk2 & "," & Rating2 & "," & SegId)


        ' 11 Apr 04 : Adding the small HA component to the gubbins

        ComId = GenerateUniqueNumber()
        ' The HA component arrives at and leaves from the centre node, so it has no length and
        ' sits on the header at the olet.
        Nfile.Write("HA," & ComId & "," & PipeSpec & ",," & Code & "," & Arrive & "," & Arrive & ",OLET")
        Nfile.Write(MPROP & ",HA," & ComId & ",1," & Material & "," & DryWt & ",99," & SymbolId)
        Nfile.Write(MPROP & ",HA," & ComId & ",2,0,0,0,0,0,0")
        Nfile.Write(MPROP & ",HA," & ComId & ",4,1,0,0,0,0,1")


    End Function

End Class
