' Stand-in (stubs/): lector de tablas dBASE III / Clipper (.DBF con su memo .DBT), lo que hace el driver
' dBASE de Jet para este programa. Lo comparten el stand-in de OleDb y el de dbview.exe.
Imports System.IO
Imports System.Text

Namespace Global.System.Data.OleDb

    Friend Class TablaDbf

        Public Class Campo
            Public Nombre As String
            Public Tipo As Char
            Public Largo As Integer
            Public Desde As Integer
        End Class

        Public ReadOnly Campos As New List(Of Campo)
        Private ReadOnly _datos() As Byte
        Private ReadOnly _archivo As String
        Private ReadOnly _registros As Integer
        Private ReadOnly _inicio As Integer
        Private ReadOnly _largoRegistro As Integer
        ' Jet lee los campos de texto con la página de códigos de DOS 850.
        Private Shared ReadOnly Dos850 As Encoding = Encoding.GetEncoding(850)

        Public Sub New(ByVal archivo As String)
            _archivo = archivo
            _datos = File.ReadAllBytes(archivo)
            If _datos.Length < 32 OrElse (_datos(0) And 7) <> 3 Then
                Throw New InvalidDataException("'" & Path.GetFileName(archivo) & "' no es una tabla dBASE.")
            End If
            _registros = BitConverter.ToInt32(_datos, 4)
            _inicio = BitConverter.ToUInt16(_datos, 8)
            _largoRegistro = BitConverter.ToUInt16(_datos, 10)
            Dim pos As Integer = 32
            Dim desde As Integer = 1
            While pos + 32 <= _inicio AndAlso _datos(pos) <> &HD
                Campos.Add(New Campo With {
                    .Nombre = Encoding.ASCII.GetString(_datos, pos, 11).Split(ChrW(0))(0).Trim,
                    .Tipo = ChrW(_datos(pos + 11)),
                    .Largo = _datos(pos + 16),
                    .Desde = desde})
                desde += _datos(pos + 16)
                pos += 32
            End While
        End Sub

        ''' <summary>Busca un archivo en la carpeta sin distinguir mayúsculas, como en Windows.</summary>
        Public Shared Function Buscar(ByVal carpeta As String, ByVal nombre As String) As String
            If Not Directory.Exists(carpeta) Then Return Nothing
            Return Directory.GetFiles(carpeta).FirstOrDefault(Function(f) String.Equals(Path.GetFileName(f), nombre, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function Buscar(ByVal nombre As String) As Campo
            Return Campos.FirstOrDefault(Function(c) String.Equals(c.Nombre, nombre, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function TipoColumna(ByVal c As Campo) As Type
            Select Case Char.ToUpperInvariant(c.Tipo)
                Case "N"c, "F"c : Return GetType(Double)
                Case "D"c : Return GetType(Date)
                Case "L"c : Return GetType(Boolean)
                Case Else : Return GetType(String)
            End Select
        End Function

        ''' <summary>Los registros no borrados, con los valores de los campos pedidos.</summary>
        Public Iterator Function Registros(ByVal pedidos As IList(Of Campo)) As IEnumerable(Of Object())
            For r As Integer = 0 To _registros - 1
                Dim pos As Integer = _inicio + r * _largoRegistro
                If pos + _largoRegistro > _datos.Length Then Exit For
                If _datos(pos) = AscW("*"c) Then Continue For
                Dim valores(pedidos.Count - 1) As Object
                For i As Integer = 0 To pedidos.Count - 1
                    valores(i) = Valor(pedidos(i), Dos850.GetString(_datos, pos + pedidos(i).Desde, pedidos(i).Largo))
                Next
                Yield valores
            Next
        End Function

        Private Function Valor(ByVal c As Campo, ByVal texto As String) As Object
            Dim limpio As String = texto.Trim
            Select Case Char.ToUpperInvariant(c.Tipo)
                Case "C"c
                    Return texto.TrimEnd
                Case "N"c, "F"c
                    If limpio = "" Then Return DBNull.Value
                    Return Double.Parse(limpio, Globalization.CultureInfo.InvariantCulture)
                Case "D"c
                    If limpio = "" Then Return DBNull.Value
                    Return Date.ParseExact(limpio, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
                Case "L"c
                    If "TtYy".Contains(limpio) AndAlso limpio <> "" Then Return True
                    If "FfNn".Contains(limpio) AndAlso limpio <> "" Then Return False
                    Return DBNull.Value
                Case "M"c
                    Return Memo(limpio)
                Case Else
                    Return limpio
            End Select
        End Function

        ' El memo está en el .DBT, en bloques de 512 bytes, y termina con &H1A.
        Private Function Memo(ByVal bloque As String) As Object
            Dim numero As Integer
            If Not Integer.TryParse(bloque, numero) OrElse numero = 0 Then Return DBNull.Value
            Dim dbt As String = Buscar(Path.GetDirectoryName(_archivo), Path.GetFileNameWithoutExtension(_archivo) & ".DBT")
            If dbt Is Nothing Then Throw New FileNotFoundException("Falta el memo de '" & Path.GetFileName(_archivo) & "'.")
            Dim memos() As Byte = File.ReadAllBytes(dbt)
            ' Blocks are taken as 512 bytes, and any block size stored in the .DBT header is not
            ' read; dBASE IV memo files can use another size. For example, block 3 starts at byte
            ' 1536.
            Dim desde As Integer = numero * 512
            Dim hasta As Integer = desde
            While hasta < memos.Length AndAlso memos(hasta) <> &H1A
                hasta += 1
            End While
            Return Dos850.GetString(memos, desde, hasta - desde).TrimEnd
        End Function

    End Class

End Namespace
