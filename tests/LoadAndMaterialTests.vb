Imports Xunit

Public Class LoadAndMaterialTests
    ''' <summary>
    ''' Each load case as "temperature/pressure", by SegId.
    ''' </summary>
    Private Function Cases(ByVal Lines As String()) As Dictionary(Of String, String)
        ' Only MLOAD records containing ",1,3," count as load cases; field 1 is the SegId key, and
        ' fields 9 and 8 are joined as temperature then pressure. ToDictionary throws on a
        ' repeated SegId, so each case may be written only once.
        Return Lines.Where(Function(L) L.StartsWith("MLOAD,") And L.Contains(",1,3,")).Select(Function(L) L.Split(","c)) _
            .ToDictionary(Function(F) F(1), Function(F) F(9) & "/" & F(8))
    End Function

    ''' <summary>
    ''' The SegId of each element, from its MPROP 3 record.
    ''' </summary>
    Private Function SegIds(ByVal Lines As String()) As String()
        ' An element record starts with its two-letter type and has its number in field 1. For
        ' "PI,5,..." the first line starting "MPROP,PI,5,3," is found, and its field 9 is the
        ' SegId.
        Return Elements(Lines).Select(Function(E) Fields(Lines, "MPROP," & E.Substring(0, 2) & "," & E.Split(","c)(1) & ",3,")(9)).ToArray()
    End Function

    Private Function Pipeline(ByVal Name As String, ByVal Temp As String, ByVal Pressure As String, ByVal x As Integer) As String
        ' Each pipeline is one straight pipe 1000 long, starting at x, so pipelines placed at 0,
        ' 1000 and 2000 join end to end.
        Return $"PIPELINE-REFERENCE {Name}
    PIPELINE-TEMP {Temp}
    PIPELINE-PRESSURE {Pressure}
PIPE
    END-POINT {x} 0 0 150
    END-POINT {x + 1000} 0 0 150
"
    End Function

    <Fact>
    Public Sub EachPipelineCarriesTheCaseOfItsTemperatureAndPressure()
        ' L1 and L3 share 100/10, so only two distinct cases are expected, not three.
        Dim Lines As String() = Convert(Pipeline("L1", "100", "10", 0) & Pipeline("L2", "200", "20", 1000) & Pipeline("L3", "100", "10", 2000))
        Dim Found As Dictionary(Of String, String) = Cases(Lines)
        Assert.Equal({"100/10", "200/20"}, Found.Values)
        ' L3's element must point back at the first case rather than a new one.
        Assert.Equal({"100/10", "200/20", "100/10"}, SegIds(Lines).Select(Function(S) Found(S)))
        ' One LSET record is written for each distinct case.
        Assert.Equal(2, Lines.Count(Function(L) L.StartsWith("LSET,")))
    End Sub

    <Fact>
    Public Sub ANewPressureAtTheSameTemperatureIsACaseOfItsOwn()
        Dim Lines As String() = Convert(Pipeline("L1", "100", "10", 0) & Pipeline("L2", "100", "15", 1000))
        Dim Found As Dictionary(Of String, String) = Cases(Lines)
        ' The same temperature with pressure 15 instead of 10 still makes a second case.
        Assert.Equal({"100/10", "100/15"}, SegIds(Lines).Select(Function(S) Found(S)))
    End Sub

    <Fact>
    Public Sub WithoutTemperatureTheComponentsCarryTheWrittenCase()
        ' No PIPELINE-TEMP or PIPELINE-PRESSURE lines are given at all.
        Dim Lines As String() = Convert("PIPE
    END-POINT 0 0 0 150
    END-POINT 1000 0 0 150
VALVE
    END-POINT 1000 0 0 150
    END-POINT 1300 0 0 150
")
        Dim Found As Dictionary(Of String, String) = Cases(Lines)
        Assert.Equal("0/0", Found.Values.Single())
        ' The pipe and the valve both refer to the one case written, which reads 0/0.
        Assert.All(SegIds(Lines), Sub(S) Assert.Equal(Found.Keys.Single(), S))
    End Sub

    <Fact>
    Public Sub EachComponentTakesTheMaterialOfItsItemCode()
        ' X1 has no entry in the MATERIALS section. P1 and V1 list their MATERIAL lines among
        ' other lines, so the reader has to pick out the MATERIAL line within each entry.
        Dim Lines As String() = Convert("PIPE
    END-POINT 0 0 0 150
    END-POINT 1000 0 0 150
    ITEM-CODE P1
VALVE
    END-POINT 1000 0 0 150
    END-POINT 1300 0 0 150
    ITEM-CODE V1
CROSS
    END-POINT 1300 0 0 150
    END-POINT 1600 0 0 150
    ITEM-CODE X1
MATERIALS
ITEM-CODE P1
    DESCRIPTION PIPE
    MATERIAL A106-B
ITEM-CODE V1
    MATERIAL A216-WCB
    GRADE WCB
")
        ' Field 4 of each element's MPROP property 1 record is its material.
        Dim Materials = Elements(Lines).Select(Function(E) Fields(Lines, "MPROP," & E.Substring(0, 2) & "," & E.Split(","c)(1) & ",1,")(4))
        ' The cross, with no material entry, gets LMB.
        Assert.Equal({"A106-B", "A216-WCB", "LMB"}, Materials)
    End Sub
End Class
