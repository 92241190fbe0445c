Imports Migrador_Nativo

''' <summary>
''' The Settings.txt contents below, including the '#' line, are what the default form instance
''' reads when it opens.
''' </summary>
Public Class InicioTest

    <Fact>
    Public Sub AbreLaVentanaConLaVersionYLaCarpetaDeSettings()
        Dim carpeta = CarpetaNueva()
        ' Written into the folder that CarpetaNueva has just made current, before the form is
        ' fetched, with Origen set to that same folder.
        File.WriteAllLines("Settings.txt", {"# prueba", "Origen=" & carpeta, "Trabajo=trabajo", "DBView=."})
        Dim f As Migrador = Global.Migrador_Nativo.My.MyProject.Forms.Migrador
        f.Show()
        Try
            Assert.Contains(" - Version: ", f.Text)
            ' The settings tab is expected to be gone from the tab control, which leaves seven
            ' tabs.
            Assert.False(f.tbcPrincipal.TabPages.Contains(f.tbpSeteos))
            Assert.Equal(7, f.tbcPrincipal.TabPages.Count)
            Assert.Equal(carpeta, f.txtCarpeta.Text)
        Finally
            f.Close()
        End Try
    End Sub

End Class
