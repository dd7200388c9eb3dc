Imports System.Reflection

Partial Public NotInheritable Class SplashScreen1
    Private Sub SplashScreen1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Set up the dialog text at runtime according to the application's assembly information.
        Dim vsi = ""
        vsi = "Harvester" & vbNewLine & "   Calibration" & vbNewLine & "     Loader"
        ' The version is appended to the title, e.g. 2.3.15 gives "Loader V2.3.15".
        vsi += " V" & My.Application.Info.Version.Major.ToString() & "." & My.Application.Info.Version.Minor.ToString() & "."
        vsi += My.Application.Info.Version.Build.ToString()
        ApplicationTitle.Text = vsi
        ' Cleared so the designer placeholder text does not show.
        Version.Text = ""

        Copyright.Text = ""

    End Sub


End Class
