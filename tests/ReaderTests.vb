Imports Xunit

Public Class ReaderTests
    <Fact>
    Public Sub EachComponentKeywordMakesTheElementOfItsClass()
        Dim Keywords As String() = {"PIPE", "ELBOW", "BEND", "TEE", "CROSS", "OLET", "FLANGE", "VALVE", "VALVE-ANGLE",
            "VALVE-3WAY", "VALVE-4WAY", "REDUCER-CONCENTRIC", "REDUCER-ECCENTRIC", "INSTRUMENT", "INSTRUMENT-ANGLE",
            "INSTRUMENT-3WAY", "INSTRUMENT-4WAY", "INSTRUMENT-OFFSET", "INSTRUMENT-TEE", "FILTER", "FILTER-ANGLE",
            "FILTER-OFFSET", "TRAP", "TRAP-ANGLE", "TRAP-OFFSET", "MISC-COMPONENT", "MISC-COMPONENT-ANGLE",
            "MISC-COMPONENT-OFFSET", "MISC-HYGIENIC", "UNION", "LAPJOINT-RING", "LAPJOINT-STUBEND", "Y-PIECE-FITTING",
            "ELBOW-TEED", "GASKET", "BOLT"}
        ' Each keyword sits on a line of its own with no points under it; Substring(0, 2) keeps
        ' only the type of each element record.
        Dim Types As String() = Elements(Convert(String.Join(vbLf, Keywords) & vbLf)).Select(Function(L) L.Substring(0, 2)).ToArray()
        ' The types are matched in order, so a keyword may account for two entries or none. After
        ' CROSS, OLET gives PI and then HA, as in the split tests.
        Assert.Equal({"PI", "EL", "EL", "TW", "CR", "PI", "HA", "FL", "VA", "RB", "3W", "4W", "RD", "ER", "RB", "RB", "3W", "4W",
            "ER", "TW", "RB", "EL", "ER", "RB", "RB", "ER", "RB", "RB", "ER", "RB", "PI", "FL", "FL", "TW", "TW"}, Types)
    End Sub

    <Fact>
    Public Sub LinesOfABlockPassedOverReachNoElement()
        ' The extra spaces in the first END-POINT check that fields are found across runs of
        ' spaces. The WELD block and its point at 5000 must leave no trace.
        Dim Lines As String() = Convert("PIPE
    END-POINT   0  0 0   150
    END-POINT 1000 0 0 150
WELD
    END-POINT 5000 0 0 150
")
        Assert.Equal("PI", Elements(Lines).Single().Substring(0, 2))
        ' Only the pipe's two ends become nodes, numbered from 10, with the spacing gone.
        Assert.Equal({"MNODE,10,0,0,0,2", "MNODE,11,1000,0,0,2"}, Lines.Where(Function(L) L.StartsWith("MNODE,")))
    End Sub
End Class
