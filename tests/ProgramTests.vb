Imports Xunit

Public Class ProgramTests
    ' Starts the built program with the stand-in device's ID in its environment; Nothing leaves a variable unset.
    Private Shared Function Run(preset As String, platform As String) As String()
        Dim info As New ProcessStartInfo("dotnet", "CreateDeviceID.dll") With {.RedirectStandardOutput = True}
        info.Environment("DEVICE_PRESET_ID") = preset
        info.Environment("DEVICE_PLATFORM_ID") = platform
        Using p As Process = Process.Start(info)
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' Pairs trimmed output with the exit code as text, so one assertion checks both.
            Return {output.Trim(), p.ExitCode.ToString()}
        End Using
    End Function

    <Fact>
    Public Sub PrintsTheDeviceID()
        ' The expected ID reverses the preset's byte groups of 4, 2, 2 and 2 bytes, then appends
        ' the platform value as the last group.
        Assert.Equal({"04030201-0605-0807-0A09-AABBCC", "0"}, Run("0102030405060708090A", "AABBCC"))
        ' An unset platform leaves the last group empty, yet the exit code is still 0.
        Assert.Equal({"CCDDEEFF-AABB-8899-6677-", "0"}, Run("FFEEDDCCBBAA99887766", Nothing))
    End Sub

    <Fact>
    Public Sub FailsWithoutAnID()
        ' With no preset there is no ID, so standard output stays empty and the exit code is 1.
        Assert.Equal({"", "1"}, Run(Nothing, "AABBCC"))
    End Sub
End Class
