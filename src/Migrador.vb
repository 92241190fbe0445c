Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.Odbc

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Migrador
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents dgvProveedores As System.Windows.Forms.DataGridView
    Friend WithEvents dgvTransportes As System.Windows.Forms.DataGridView
    Friend WithEvents lblProductos As System.Windows.Forms.Label
    ''' <summary>
    ''' RadioButtons that share a parent container are mutually exclusive, so exactly one of these
    ''' three product migration scopes can be checked at a time.
    ''' </summary>
    Friend WithEvents rdbProductos As System.Windows.Forms.RadioButton
    Friend WithEvents rdbProductosYRelacionados As System.Windows.Forms.RadioButton
    Friend WithEvents rdbProductosProveedoresHabituales As System.Windows.Forms.RadioButton

#Region "Variables Públicas"

    ''' <summary>
    ''' Targets the local named instance SQLEXPRESS and the SIGA catalog with Windows
    ''' authentication, so the tool runs under the signed-in user's database rights and this string
    ''' holds no credentials.
    ''' </summary>
    Private ConexionCadena As String = "Data Source=.\SQLEXPRESS;Initial Catalog=SIGA;Integrated Security=True" 'cadena de conexión que será usada para la conexión a la base de datos.
    Private myConnection As System.Data.Common.DbConnection                      'conexión a base de datos
    ''' <summary>
    ''' Commands and connections created through a DbProviderFactory come back as the base Db types,
    ''' which lets the same fields hold either SqlClient or Odbc objects.
    ''' </summary>
    Private myProvider As System.Data.Common.DbProviderFactory      'proveedor de base de datos
    ''' <summary>
    ''' While this transaction is open, every command run on its connection must have its
    ''' Transaction property set to it; SqlClient refuses to execute a command on a connection with
    ''' a pending local transaction otherwise.
    ''' </summary>
    Private myTransaction As System.Data.Common.DbTransaction               'transacción. Se utiliza para que los cambios realizados sobre la DB sean transaccionales
    Private myCommand As System.Data.Common.DbCommand                  'comando a utilizar (INSERT, UPDATE,DELETE)
    ''' <summary>
    ''' A command belongs to a single connection, so the SQL Server side keeps its own command apart
    ''' from the ODBC one.
    ''' </summary>
    Private myCommandSQL As System.Data.Common.DbCommand                  'comando a utilizar (INSERT, UPDATE,DELETE)
    ''' <summary>
    ''' Separate from myCommandSQL because an ODBC command cannot run on a SqlConnection, nor the
    ''' other way round.
    ''' </summary>
    Private myCommandODBC As System.Data.Common.DbCommand                  'comando a utilizar (INSERT, UPDATE,DELETE)

#End Region

#Region "Variables Privadas"

    ''' <summary>
    ''' A relative path resolves against the process working directory, not the executable's folder,
    ''' so launching from a shortcut with a different start folder points this somewhere else.
    ''' </summary>
    Private _carpetaTrabajo As String = ".\Nativo\Datos"

    ''' <summary>
    ''' An absolute path under the 32-bit Program Files folder; on a machine where that viewer is
    ''' installed elsewhere this value has to change. It ends in a backslash, so anything joined to
    ''' it by plain concatenation depends on that.
    ''' </summary>
    Private _pathDBView As String = "c:\Program Files (x86)\DBF Viewer 2000\"
#End Region

    ''' <summary>
    ''' InitializeComponent must run before any control or the typed DataSet is touched, since every
    ''' WithEvents field above is Nothing until it does.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally guarantees the base form is disposed even if disposing a designer component
        ' throws.
        Try
            ' components stays Nothing when the designer added no non-visual components, hence the
            ' check; on a finalizer call (disposing False) managed components are left alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
