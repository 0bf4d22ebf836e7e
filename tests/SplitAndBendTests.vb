Imports Xunit

Public Class SplitAndBendTests
    <Fact>
    Public Sub AnOletAndASupportSplitThePipeAtTheirNodes()
        ' The pipe runs from 0 to 3000 along x. The olet centre at 1000 and the support at 2000
        ' lie inside it, while the second support sits on the pipe's start.
        Dim Lines As String() = Convert("PIPE
    END-POINT 0 0 0 150
    END-POINT 3000 0 0 150
OLET
    CENTRE-POINT 1000 0 0
    BRANCH1-POINT 1000 100 0 50
SUPPORT
    CO-ORDS 2000 0 0
    ATTRIBUTE1 0 1 0
    ATTRIBUTE2 1 2 3 4 5 6
SUPPORT
    CO-ORDS 0 0 0
")
        Dim Node As Func(Of String, String) = Function(At) NodeAt(Lines, At)
        ' NodeAt uses Single, so each position must have exactly one node; a split reuses the node
        ' at its point rather than writing another.
        Dim Start As String = Node("0,0,0"), Olet As String = Node("1000,0,0"), Support As String = Node("2000,0,0"), Finish As String = Node("3000,0,0")
        Dim Items As String() = Elements(Lines)
        ' The olet's own PI runs from the header to its branch; the other three are the pipe's pieces.
        Dim Pieces = Items.Where(Function(L) L.StartsWith("PI,")).Select(Function(L) String.Join(",", L.Split(","c).Skip(5))).ToArray()
        ' Skipping five fields leaves the two node numbers of each PI. The expected order is start
        ' to olet, the olet's branch, olet to support, and support to finish.
        Assert.Equal({Start & "," & Olet, Olet & "," & Node("1000,100,0"), Olet & "," & Support, Support & "," & Finish}, Pieces)
        Assert.EndsWith("," & Olet & "," & Olet & ",OLET", Items.Single(Function(L) L.StartsWith("HA,")))
        ' Only the support that has attributes gets LNOD records: ATTRIBUTE1 becomes the MV record
        ' and ATTRIBUTE2 the AL record. The support at 0 writes none.
        Assert.Equal({"LNOD," & Support & ",MV,1,0,1,0,0,0,0", "LNOD," & Support & ",AL,1,1,2,3,4,5,6"}, Lines.Where(Function(L) L.StartsWith("LNOD,")))
    End Sub

    ''' <summary>
    ''' Right-angled corners 300 apart: each elbow runs between the midpoints of its neighbouring
    ''' centre points, so each has a bend radius of 300.
    ''' </summary>
    <Theory>
    <InlineData(2, "0 600 0")>
    <InlineData(3, "-300 1200 0")>
    Public Sub EachCentrePointOfABendIsAnElbowOfItsOwn(ByVal Centres As Integer, ByVal EndPoint As String)
        Dim Points As String() = {"300 0 0", "300 600 0", "-300 600 0"}
        Dim Lines As String() = Convert("BEND
    END-POINT 0 0 0 150
    END-POINT " & EndPoint & " 150
" & String.Join("", Points.Take(Centres).Select(Function(P) "    CENTRE-POINT " & P & vbLf)))
        Dim Node As Func(Of String, String) = Function(At) NodeAt(Lines, At.Replace(" ", ","))
        Dim Ends = Elements(Lines).Select(Function(E) String.Join(",", E.Split(","c).Skip(5).Take(2)))
        ' The joints are the start, then the midpoints between successive centres, then the end
        ' point. For example, 300 300 0 lies halfway from 300 0 0 to 300 600 0. With 2 centres the
        ' joints are 0 0 0, 300 300 0 and 0 600 0.
        Dim Joints As String() = {"0 0 0", "300 300 0", "0 600 0"}.Take(Centres).Concat({EndPoint}).Select(Node).ToArray()
        ' Fields 5 and 6 of each element are its end nodes, so elbow i must run from joint i to
        ' joint i+1.
        Assert.Equal(Enumerable.Range(0, Centres).Select(Function(i) Joints(i) & "," & Joints(i + 1)), Ends)
        ' For EL property 2 records, field 4 must be 300, the distance from each right-angled
        ' corner to the midpoints beside it.
        Assert.All(Lines.Where(Function(L) L.StartsWith("MPROP,EL,") AndAlso L.Split(","c)(3) = "2"), Sub(L) Assert.Equal("300", L.Split(","c)(4)))
    End Sub
End Class
