' Stand-in for System.Diagnostics.Process.Start(url), built only where the program runs under Mono
' (see App.vbproj). Mono's own Process.Start does not hand a URL on to xdg-open, so frmMain's
' Help > Homepage would fail here; inside namespace Mafia this class takes the place of
' System.Diagnostics.Process for that one call and runs the xdg-open on PATH with the URL.
Namespace Mafia
    Friend NotInheritable Class Process
        Public Shared Function Start(ByVal url As String) As System.Diagnostics.Process
            Dim startInfo As New System.Diagnostics.ProcessStartInfo("xdg-open", """" & url & """")
            startInfo.UseShellExecute = False
            Return System.Diagnostics.Process.Start(startInfo)
        End Function
    End Class
End Namespace
