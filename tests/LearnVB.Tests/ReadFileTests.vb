Imports System.Diagnostics
Imports System.IO
Imports Xunit

Public Class ReadFileTests
    Private ReadOnly trainFile As String = Path.Combine(Path.GetTempPath(), "_train.csv")
    Private ReadOnly resultFile As String = Path.Combine(Path.GetTempPath(), "_result.csv")

    ' Starts LearnVB.exe with mono as its users do, after clearing the last result.
    Private Function Run(Optional lang As String = "C") As Integer
        File.Delete(resultFile)
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LearnVB.exe")
        Dim info As New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False}
        info.EnvironmentVariables("LC_ALL") = lang
        Using p As Process = Process.Start(info)
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub FitsTheLineAndWritesSlopeAndIntercept()
        File.WriteAllLines(trainFile, {"2.5,1", "4.5,2", "6.5,3", "10.5,5"})
        Assert.Equal(1, Run())
        Assert.Equal("2.000,0.500", File.ReadAllText(resultFile).Trim())
        ' A culture with a decimal comma reads and writes the file the same way.
        Assert.Equal(1, Run("de_DE.UTF-8"))
        Assert.Equal("2.000,0.500", File.ReadAllText(resultFile).Trim())
    End Sub

    <Fact>
    Public Sub WritesNothingOnMissingOrUnreadableInput()
        File.Delete(trainFile)
        Assert.Equal(0, Run())
        Assert.False(File.Exists(resultFile))
        For Each lines As String() In {New String() {"2.5,1", "4.5"}, New String() {"2.5,1"}}
            File.WriteAllLines(trainFile, lines)
            Assert.Equal(0, Run())
            Assert.False(File.Exists(resultFile))
        Next
        ' A line it cannot read leaves the file closed, free to be opened alone.
        File.WriteAllLines(trainFile, {"2.5,1", "4.5"})
        Assert.Equal(0, New frmMain().ReadFile())
        File.Open(trainFile, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
    End Sub
End Class
