' Stand-in (stubs/) del proveedor OLE DB Jet 4.0 con el driver dBASE, que Mono no tiene: solo lo que usa
' DBF.vb. Se compila en el programa fuera de Windows; un tipo declarado en el código gana al del framework.
' Data Source es la carpeta y cada .DBF es una tabla: SELECT * o una lista de columnas FROM tabla o [archivo].
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Carpeta As String

        Public Sub New(ByVal connectionString As String)
            Dim cadena As New Common.DbConnectionStringBuilder With {.ConnectionString = connectionString}
            Carpeta = CStr(cadena("Data Source")).Replace("\"c, Path.DirectorySeparatorChar)
        End Sub

        Public Function CreateCommand() As OleDbCommand
            Return New OleDbCommand With {.Connection = Me}
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String
        Public Property Connection As OleDbConnection
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly _comando As OleDbCommand

        Public Sub New(ByVal selectCommand As OleDbCommand)
            _comando = selectCommand
        End Sub

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Dim consulta As Match = Regex.Match(_comando.CommandText, "^\s*SELECT\s+(.+?)\s+FROM\s+(\[[^\]]+\]|\S+)\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not consulta.Success Then Throw New InvalidOperationException("Sintaxis no soportada: " & _comando.CommandText)
            Dim nombre As String = consulta.Groups(2).Value.Trim("["c, "]"c)
            If Path.GetExtension(nombre) = "" Then nombre &= ".DBF"
            Dim archivo As String = TablaDbf.Buscar(_comando.Connection.Carpeta, nombre)
            If archivo Is Nothing Then Throw New InvalidOperationException("No se encuentra la tabla '" & nombre & "'.")
            Dim tabla As New TablaDbf(archivo)

            Dim pedidos As New List(Of TablaDbf.Campo)
            If consulta.Groups(1).Value.Trim = "*" Then
                pedidos.AddRange(tabla.Campos)
            Else
                For Each columna As String In consulta.Groups(1).Value.Split(","c)
                    Dim campo As TablaDbf.Campo = tabla.Buscar(columna.Trim)
                    If campo Is Nothing Then Throw New InvalidOperationException("No existe la columna '" & columna.Trim & "' en '" & nombre & "'.")
                    pedidos.Add(campo)
                Next
            End If
            For Each campo In pedidos
                dataTable.Columns.Add(campo.Nombre, tabla.TipoColumna(campo))
            Next
            Dim cantidad As Integer = 0
            For Each valores In tabla.Registros(pedidos)
                dataTable.Rows.Add(valores)
                cantidad += 1
            Next
            Return cantidad
        End Function
    End Class

End Namespace
