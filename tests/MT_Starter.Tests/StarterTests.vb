Imports System.IO
Imports Xunit

Public Class StarterTests

    ''' <summary>
    ''' The starter's choice between the installer and the main program: it runs
    ''' %windir%\system32\cmd.exe /c "dotnet --info" and counts the runtime as present only when a
    ''' 6.0 listing of Microsoft.NETCore.App or Microsoft.WindowsDesktop.App is in the output. The
    ''' cmd.exe under a temporary %windir% notes its arguments and prints the listing of each case.
    ''' </summary>
    <Fact>
    Public Sub DetectsNet6RuntimeInDotnetInfo()
        Dim Root As String = Path.Combine(Path.GetTempPath(), "MT_Starter.Tests." & Guid.NewGuid().ToString("N"))
        Dim Listing As String = Path.Combine(Root, "listing.txt")
        Dim Calls As String = Path.Combine(Root, "calls.txt")
        Dim Cmd As String = Path.Combine(Root, "system32", "cmd.exe")
        Directory.CreateDirectory(Path.GetDirectoryName(Cmd))
        File.WriteAllText(Cmd, "#!/bin/sh" & vbLf & "echo ""$@"" >> '" & Calls & "'" & vbLf & "cat '" & Listing & "'" & vbLf)
        Using Chmod As Process = Process.Start(New ProcessStartInfo("chmod", "+x """ & Cmd & """") With {.UseShellExecute = False})
            Chmod.WaitForExit(10000)
        End Using
        Environment.SetEnvironmentVariable("windir", Root)

        Using f As New Global.MT_Starter.StarterForm()
            File.WriteAllText(Listing, "Microsoft.NETCore.App 6.0.36 [/usr/share/dotnet/shared/Microsoft.NETCore.App]" & vbLf)
            Assert.True(f.DetectNetCore())
            File.WriteAllText(Listing, "Microsoft.WindowsDesktop.App 6.0.36 [C:\Program Files\dotnet\shared\Microsoft.WindowsDesktop.App]" & vbLf)
            Assert.True(f.DetectNetCore())
            File.WriteAllText(Listing, "Microsoft.AspNetCore.App 6.0.36 [/usr/share/dotnet/shared/Microsoft.AspNetCore.App]" & vbLf &
                                       "Microsoft.NETCore.App 8.0.11 [/usr/share/dotnet/shared/Microsoft.NETCore.App]" & vbLf)
            Assert.False(f.DetectNetCore())
        End Using

        Assert.Equal({"/c dotnet --info", "/c dotnet --info", "/c dotnet --info"}, File.ReadAllLines(Calls))
        Directory.Delete(Root, True)
    End Sub

End Class
