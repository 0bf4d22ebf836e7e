Imports System.IO
Imports Xunit

Public Class ErrorTests
    ''' <summary>
    ''' Runs the program on a list of the PCF texts and returns the lines of its report, after
    ''' checking that it showed a message and wrote no neutral file.
    ''' </summary>
    Private Function Report(ByVal Pcf As String, Optional ByVal List As String = "line1.pcf") As String()
        Dim Dir As String = NewFolder()
        If Pcf IsNot Nothing Then File.WriteAllText(Path.Combine(Dir, "line1.pcf"), Pcf)
        File.WriteAllText(Path.Combine(Dir, "list.txt"), List)
        Assert.True(Start(Dir, "list.txt line.n 1.0") > 0)
        Assert.False(File.Exists(Path.Combine(Dir, "line.n")))
        Return File.ReadAllLines(Path.Combine(Dir, "line.rpt"))
    End Function

    <Fact>
    Public Sub ALineThatCannotBeReadIsNamedInTheReport()
        Assert.Equal({"Unable to read line 4 of PCF file 'line1.pcf'. Conversion Failed."}, Report("UNITS-CO-ORDS MM
PIPE
    END-POINT 0 0 0 150
    END-POINT 1000 x 0 150
"))
    End Sub

    <Fact>
    Public Sub AListedPcfThatDoesNotExistIsReported()
        ' Passing Nothing leaves line1.pcf unwritten while list.txt still names it.
        Assert.Equal({"PCF file 'line1.pcf' does not exists. Conversion Failed."}, Report(Nothing))
    End Sub

    <Fact>
    Public Sub AMissingPcfOfSeveralStopsTheConversion()
        ' line1.pcf is valid and written, but line2.pcf, listed second, is never written, so the
        ' report names only line2.pcf and no neutral file appears.
        Assert.Equal({"PCF file 'line2.pcf' does not exists. Conversion Failed."}, Report("PIPE
    END-POINT 0 0 0 150
    END-POINT 1000 0 0 150
", "line1.pcf" & vbLf & "line2.pcf"))
    End Sub

    <Fact>
    Public Sub APcfWithoutComponentsIsReported()
        ' A WELD block alone yields no piping component, so this file is read without error but
        ' still stops with a message.
        Assert.Equal({"No Piping components available. Check PCF file and Proceed."}, Report("UNITS-BORE MM
WELD
    END-POINT 0 0 0 150
"))
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData("list.txt line.n")>
    Public Sub WithoutAllThreeArgumentsTheProgramStopsWithoutAReport(ByVal Arguments As String)
        Dim Dir As String = NewFolder()
        File.WriteAllText(Path.Combine(Dir, "list.txt"), "line1.pcf")
        ' With no arguments or only two, a message is still shown, yet the folder afterwards holds
        ' only list.txt: neither a report nor a neutral file is written.
        Assert.True(Start(Dir, Arguments) > 0)
        Assert.Equal({"list.txt"}, Directory.GetFiles(Dir).Select(Function(F) Path.GetFileName(F)))
    End Sub

    <Fact>
    Public Sub TheReportTakesTheNeutralFileNameWithItsOwnExtension()
        Dim Dir As String = NewFolder()
        File.WriteAllText(Path.Combine(Dir, "list.txt"), "line1.pcf")
        ' Only the last extension is replaced, so line.new.n gives line.new.rpt rather than
        ' line.rpt; line1.pcf is never written here, so the run fails and the report is expected
        ' anyway.
        Assert.True(Start(Dir, "list.txt line.new.n 1.0") > 0)
        Assert.True(File.Exists(Path.Combine(Dir, "line.new.rpt")))
    End Sub
End Class
