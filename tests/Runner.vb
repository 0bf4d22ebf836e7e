Imports System.IO
Imports Xunit

' Every test starts the program, and the program's messages show on one display.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the built program as a user does, in a folder of its own, and answers its message boxes
''' with the Return key (the tests run under Xvfb), so that no run waits for a person.
''' </summary>
Public Module Runner
    Public Function NewFolder() As String
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "pcf2pdn-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dir)
        Return Dir
    End Function

    ''' <summary>
    ''' Writes the PCF texts as line1.pcf, line2.pcf, ..., lists them in list.txt and starts the
    ''' program on them with the output line.n in the same folder. Returns the folder.
    ''' </summary>
    Public Function ConvertIn(ByVal ParamArray Pcfs As String()) As String
        Dim Dir As String = NewFolder()
        Dim Names As New List(Of String)
        For i As Integer = 1 To Pcfs.Length
            Names.Add("line" & i & ".pcf")
            File.WriteAllText(Path.Combine(Dir, Names.Last), Pcfs(i - 1))
        Next
        File.WriteAllLines(Path.Combine(Dir, "list.txt"), Names)
        Start(Dir, "list.txt line.n 1.0")
        Return Dir
    End Function

    ''' <summary>
    ''' The lines of the neutral file written for the PCF texts.
    ''' </summary>
    Public Function Convert(ByVal ParamArray Pcfs As String()) As String()
        Return File.ReadAllLines(Path.Combine(ConvertIn(Pcfs), "line.n"))
    End Function

    ''' <summary>
    ''' Runs the program with these arguments and returns how many times a message box of its was
    ''' found and answered.
    ''' </summary>
    Public Function Start(ByVal Dir As String, ByVal Arguments As String) As Integer
        Dim Exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PCF2PDN.exe")
        Dim Info As New ProcessStartInfo("mono", Exe & " " & Arguments) With {.WorkingDirectory = Dir, .UseShellExecute = False}
        Dim Boxes As Integer = 0
        Using P As Process = Process.Start(Info)
            For Tries As Integer = 1 To 120
                If P.WaitForExit(500) Then Return Boxes
                If Xdotool("search --name PCF") <> "" Then
                    Boxes += 1
                    Xdotool("key Return")
                End If
            Next
            P.Kill()
        End Using
        Throw New TimeoutException("The program did not end: " & Arguments)
    End Function

    Private Function Xdotool(ByVal Arguments As String) As String
        Dim Info As New ProcessStartInfo("xdotool", Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using P As Process = Process.Start(Info)
            Dim Output As String = P.StandardOutput.ReadToEnd()
            P.WaitForExit()
            Return Output.Trim()
        End Using
    End Function

    ''' <summary>
    ''' The element records (two-letter component types) in the order written.
    ''' </summary>
    Public Function Elements(ByVal Lines As String()) As String()
        Return Lines.Where(Function(L) L.IndexOf(",") = 2).ToArray()
    End Function

    ''' <summary>
    ''' The fields of the first line that starts with the prefix.
    ''' </summary>
    Public Function Fields(ByVal Lines As String(), ByVal Prefix As String) As String()
        Return Lines.First(Function(L) L.StartsWith(Prefix)).Split(","c)
    End Function

    ''' <summary>
    ''' The number of the node at "x,y,z".
    ''' </summary>
    Public Function NodeAt(ByVal Lines As String(), ByVal At As String) As String
        Return Lines.Single(Function(L) L.StartsWith("MNODE,") And L.EndsWith("," & At & ",2")).Split(","c)(1)
    End Function
End Module
