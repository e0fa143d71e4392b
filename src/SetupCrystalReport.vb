' On load, this form runs four Crystal Reports runtime .msi packages from Component\CrystalReports
' beside the executable, then ends the application. WaitForExit makes each installer finish before
' the next one starts, and an empty Catch around each launch lets the remaining packages still run
' if one fails.
Imports Microsoft.VisualBasic.ControlChars
Public Class SetupCrystalReport

    Private Sub SetupCrystalReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Install Crystal Reports runtime x86
            Application.DoEvents()
            Try
                Dim procCR2005x86 As System.Diagnostics.Process
                ' Process.Start opens the .msi through the shell's file association, so Windows
                ' Installer runs it.
                procCR2005x86 = System.Diagnostics.Process.Start(Application.StartupPath & "\Component\CrystalReports\CRRedist2005_x86.msi")
                procCR2005x86.WaitForExit()
            Catch ex As Exception
            End Try
            Try
                Dim procCR2008x86 As System.Diagnostics.Process
                procCR2008x86 = System.Diagnostics.Process.Start(Application.StartupPath & "\Component\CrystalReports\CRRedist2008_x86.msi")
                procCR2008x86.WaitForExit()
            Catch ex As Exception
            End Try

            'Install Crystal Reports runtime x64
            Try
                Dim procCR2005x64 As System.Diagnostics.Process
                procCR2005x64 = System.Diagnostics.Process.Start(Application.StartupPath & "\Component\CrystalReports\CRRedist2005_x64.msi")
                procCR2005x64.WaitForExit()
            Catch ex As Exception

            End Try
            ' After this last package exits, End terminates the whole application, as does the
            ' outer handler on any error.
            Try
                Dim procCR2008x64 As System.Diagnostics.Process
                procCR2008x64 = System.Diagnostics.Process.Start(Application.StartupPath & "\Component\CrystalReports\CRRedist2008_x64.msi")
                procCR2008x64.WaitForExit()
            Catch ex As Exception

            End Try
            End
        Catch ex As Exception
            End
        End Try
    End Sub

End Class
