''' <summary>
''' Starts the built exe as a user would, from a fresh folder with the installer stand-ins from
''' stubs/ beside it, and reads the install.log that the stand-ins write.
''' </summary>
Public Class InstallerTests

    ''' <summary>
    ''' The order of this array is the order in which the log must record the installers.
    ''' </summary>
    Private Shared ReadOnly Installers As String() =
        {"CRRedist2005_x86.msi", "CRRedist2008_x86.msi", "CRRedist2005_x64.msi", "CRRedist2008_x64.msi"}

    Private Shared Function RunSetup(missing As String, ByRef log As String()) As Integer
        Dim root As String = AppContext.BaseDirectory
        ' Walks up from the test output folder until it finds a directory that contains stubs, and
        ' treats that directory as the repository root.
        Do Until Directory.Exists(Path.Combine(root, "stubs"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Dim exeDir As String = Path.Combine(root, "src", "bin", "Debug", "net48")
        ' Each run gets its own temporary folder, so no files or log carry over between tests.
        Dim work As String = Directory.CreateTempSubdirectory("setup").FullName
        For Each f As String In Directory.GetFiles(exeDir)
            File.Copy(f, Path.Combine(work, Path.GetFileName(f)))
        Next
        Dim stubs As String = Path.Combine(work, "Component", "CrystalReports")
        Directory.CreateDirectory(stubs)
        For Each f As String In Directory.GetFiles(Path.Combine(root, "stubs", "Component", "CrystalReports"))
            ' VB compares Nothing as an empty string, so when missing is Nothing every file name
            ' differs and all are copied.
            If Path.GetFileName(f) <> missing Then File.Copy(f, Path.Combine(stubs, Path.GetFileName(f)))
        Next
        ' xvfb-run -a gives mono a virtual display, so the windowed exe can run without a screen.
        Using p As Process = Process.Start("xvfb-run", {"-a", "mono", Path.Combine(work, "SetupCrystalReport.exe")})
            ' 120000 ms is two minutes; Kill(True) also ends child processes.
            If Not p.WaitForExit(120000) Then
                p.Kill(True)
                Assert.Fail("the program did not end by itself")
            End If
            Dim logFile As String = Path.Combine(stubs, "install.log")
            ' A missing log becomes an empty array, so the test fails on the comparison rather
            ' than on a file error.
            log = If(File.Exists(logFile), File.ReadAllLines(logFile), {})
            Return p.ExitCode
        End Using
    End Function

    Private Shared Function Expected(names As IEnumerable(Of String)) As String()
        ' For example, {"a", "b"} gives "start a", "end a", "start b", "end b".
        Return names.SelectMany(Function(n) {"start " & n, "end " & n}).ToArray()
    End Function

    <Fact>
    Public Sub RunsAllFourInstallersInTurnThenEnds()
        Dim log As String() = Nothing
        Assert.Equal(0, RunSetup(Nothing, log))
        Assert.Equal(Expected(Installers), log)
    End Sub

    <Fact>
    Public Sub SkipsAMissingInstallerAndRunsTheRest()
        Dim log As String() = Nothing
        ' Removing the second installer checks that the remaining three keep their relative order.
        Assert.Equal(0, RunSetup("CRRedist2008_x86.msi", log))
        Assert.Equal(Expected(Installers.Where(Function(n) n <> "CRRedist2008_x86.msi")), log)
    End Sub

End Class
