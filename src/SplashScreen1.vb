''' <summary>
''' Pantalla de presentación que Migrador_Load muestra al iniciar: título y versión de la aplicación.
''' </summary>
Public NotInheritable Class SplashScreen1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Dim lblTitulo As New Label
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(360, 120)
        lblTitulo.Dock = DockStyle.Fill
        lblTitulo.TextAlign = ContentAlignment.MiddleCenter
        lblTitulo.Text = My.Application.Info.Title & vbCrLf & "Versión " & My.Application.Info.Version.ToString
        Me.Controls.Add(lblTitulo)
    End Sub

End Class
