''' <summary>
''' Lo que comparten las pruebas: responde los cuadros modales (MessageBox, InputBox, FolderBrowserDialog)
''' que abre el programa, con un Timer que sigue corriendo mientras el cuadro está abierto.
''' </summary>
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Ui

    ''' <summary>Textos de los cuadros que se respondieron, en orden.</summary>
    Public Mensajes As New List(Of String)

    ''' <summary>
    ''' Corre accion respondiendo cada cuadro modal que se abra con la siguiente respuesta de la cola;
    ''' un String se escribe en el TextBox del cuadro (InputBox) y lo acepta, un DialogResult lo cierra así.
    ''' </summary>
    Public Sub Responder(ByVal accion As Action, ByVal ParamArray respuestas() As Object)
        Dim cola As New Queue(Of Object)(respuestas)
        Dim respondidos As New Dictionary(Of Form, Object)
        Dim timer As New Timer With {.Interval = 200}
        Mensajes.Clear()
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                    ' Mono vuelve a usar el formulario de un cuadro común (FolderBrowserDialog) y no lo cierra
                    ' con DialogResult: se responde cada vez que se muestra, con un clic de verdad en su botón.
                    Dim comun As Boolean = f.GetType.Name = "DialogForm"
                    If Not f.Modal OrElse Not f.Visible Then respondidos.Remove(f) : Continue For
                    If Not comun AndAlso f.DialogResult <> DialogResult.None Then Continue For
                    If Not respondidos.ContainsKey(f) Then
                        Dim texto = f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                        Mensajes.Add(If(texto IsNot Nothing, CStr(texto.GetValue(f)), f.Text))
                        respondidos(f) = If(cola.Count > 0, cola.Dequeue, DialogResult.Cancel)
                    End If
                    Dim respuesta = respondidos(f)
                    If TypeOf respuesta Is String Then
                        Controles(f).OfType(Of TextBox).First.Text = CStr(respuesta)
                        respuesta = DialogResult.OK
                    End If
                    If comun Then
                        Dim boton = Controles(f).OfType(Of Button).First(Function(b) b.Text = respuesta.ToString)
                        Dim centro = boton.PointToScreen(New Drawing.Point(boton.Width \ 2, boton.Height \ 2))
                        Process.Start("xdotool", String.Format("mousemove {0} {1} click 1", centro.X, centro.Y)).WaitForExit()
                    Else
                        f.DialogResult = CType(respuesta, DialogResult)
                    End If
                Next
            End Sub
        timer.Start()
        Try
            accion()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
    End Sub

    Private Function Controles(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(h) {h}.Concat(Controles(h)))
    End Function

    ''' <summary>Carpeta nueva y vacía que pasa a ser la carpeta actual, donde el programa busca Settings.txt.</summary>
    Public Function CarpetaNueva() As String
        Dim carpeta = Path.Combine(Path.GetTempPath, "migrador-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(carpeta)
        Environment.CurrentDirectory = carpeta
        Return carpeta
    End Function

    ''' <summary>
    ''' Abre el formulario principal con un Settings.txt en una carpeta nueva: Origen es la carpeta
    ''' dada, Trabajo una carpeta "trabajo" y DBView la del stand-in dbview.exe.
    ''' </summary>
    Public Function AbrirMigrador(ByVal origen As String) As Migrador_Nativo.Migrador
        CarpetaNueva()
        File.WriteAllLines("Settings.txt", {"Origen=" & origen, "Trabajo=trabajo", "DBView=" & AppDomain.CurrentDomain.BaseDirectory})
        Dim f As New Migrador_Nativo.Migrador
        f.Show()
        Return f
    End Function

    ''' <summary>
    ''' Cadena de conexión con usuario SQL a un catálogo nuevo del stand-in de SQL Server (stubs/SqlServer),
    ''' que se arranca si no está escuchando en 127.0.0.1:1433.
    ''' </summary>
    Public Function ConexionNueva() As String
        Try
            Using prueba As New Net.Sockets.TcpClient("127.0.0.1", 1433)
            End Using
        Catch ex As Net.Sockets.SocketException
            Dim bin = AppDomain.CurrentDomain.BaseDirectory
            Process.Start("mono", String.Format("""{0}"" ""{1}"" ""{2}""", Path.Combine(bin, "SqlServer.exe"), Path.Combine(Path.GetTempPath, "siga-pruebas"), Path.Combine(bin, "SIGA.sql")))
            Threading.Thread.Sleep(3000)
        End Try
        Return "Data Source=.\SQLEXPRESS;Initial Catalog=SIGA_" & Guid.NewGuid.ToString("N") & ";User ID=sa;Password=sa"
    End Function

    ''' <summary>Lee SIGA con SqlClient, fuera del programa.</summary>
    Public Function Leer(ByVal conexion As String, ByVal sql As String) As DataTable
        Dim dt As New DataTable
        Using cn As New SqlClient.SqlConnection(conexion)
            cn.Open()
            dt.Load(New SqlClient.SqlCommand(sql, cn).ExecuteReader)
        End Using
        Return dt
    End Function

End Module
