Imports MySqlConnector

''' <summary>
''' The tables of the zalvonor_mensajes_whatsapp database that Inicio reads: machine registrations,
''' their credits and the released versions. The tables exist from construction, so binding sources
''' can bind to them by name before they are filled.
''' </summary>
Public Class zalvonor_mensajes_whatsappDataSet
    Inherits DataSet

    ''' <summary>
    ''' Each table is created once in the constructor and exposed read-only, so code that fills or
    ''' binds to it always works on the same DataTable object.
    ''' </summary>
    Public ReadOnly Property Registro As DataTable
    Public ReadOnly Property Creditos_Disponibles As DataTable
    Public ReadOnly Property Actualizaciones As DataTable

    Public Sub New()
        ' The column names and types must match what the adapters' SELECT statements return, since
        ' Fill maps result columns onto table columns by name.
        Registro = Tables.Add("Registro")
        Registro.Columns.Add("numero_registro", GetType(String))
        Registro.Columns.Add("fecha_actualizacion", GetType(Date))
        Registro.Columns.Add("actualizar_inicio", GetType(Boolean))
        Creditos_Disponibles = Tables.Add("Creditos_Disponibles")
        Creditos_Disponibles.Columns.Add("numero_registro", GetType(String))
        Creditos_Disponibles.Columns.Add("creditos", GetType(Integer))
        Actualizaciones = Tables.Add("Actualizaciones")
        ' No id column is kept even though Fill orders by id, because the ordering happens in the
        ' database.
        Actualizaciones.Columns.Add("fecha", GetType(Date))
        Actualizaciones.Columns.Add("obligatorio", GetType(Boolean))
    End Sub
End Class

Namespace zalvonor_mensajes_whatsappDataSetTableAdapters

    ''' <summary>
    ''' Runs one statement against the database of My.Settings, its values passed as @p0, @p1...;
    ''' with a table it fills the table, emptied first when ClearBeforeFill is on.
    ''' </summary>
    Public MustInherit Class TableAdapterBase
        ''' <summary>
        ''' On by default, so each Fill replaces the table's rows; set to False, repeated fills
        ''' append to them.
        ''' </summary>
        Public Property ClearBeforeFill As Boolean = True

        Protected Function Ejecutar(table As DataTable, sql As String, ParamArray valores() As Object) As Integer
            Using conexion As New MySqlConnection(My.Settings.zalvonor_mensajes_whatsappConnectionString),
                  comando As New MySqlCommand(sql, conexion)
                For i As Integer = 0 To valores.Length - 1
                    comando.Parameters.AddWithValue("@p" & i, valores(i))
                Next
                If table Is Nothing Then
                    ' The connection is opened only on this path; on the fill path the data
                    ' adapter opens the closed connection and closes it again itself.
                    conexion.Open()
                    Return comando.ExecuteNonQuery()
                End If
                ' Clearing happens before the query runs, so if the fill throws the table is
                ' already empty.
                If ClearBeforeFill Then table.Clear()
                Using adapter As New MySqlDataAdapter(comando)
                    Return adapter.Fill(table)
                End Using
            End Using
        End Function
    End Class

    Public Class RegistroTableAdapter
        Inherits TableAdapterBase

        Public Function Fill(dataTable As DataTable) As Integer
            Return Ejecutar(dataTable, "SELECT numero_registro, fecha_actualizacion, actualizar_inicio FROM Registro")
        End Function

        Public Function FillByNumReg(dataTable As DataTable, numero_registro As String) As Integer
            ' With no matching row the table ends up empty, when ClearBeforeFill is on, and 0 is
            ' returned.
            Return Ejecutar(dataTable, "SELECT numero_registro, fecha_actualizacion, actualizar_inicio FROM Registro WHERE numero_registro = @p0", numero_registro)
        End Function

        Public Function UpdateFecha_actualizacion(fecha_actualizacion As Date, actualizar_inicio As Boolean, numero_registro As String) As Integer
            ' The date and the flag change in one statement; 0 comes back when this number has no
            ' row.
            Return Ejecutar(Nothing, "UPDATE Registro SET fecha_actualizacion = @p0, actualizar_inicio = @p1 WHERE numero_registro = @p2", fecha_actualizacion, actualizar_inicio, numero_registro)
        End Function

        Public Function UpdateQuery(actualizar_inicio As Boolean, numero_registro As String) As Integer
            ' Only the flag changes here, and fecha_actualizacion keeps its stored value.
            Return Ejecutar(Nothing, "UPDATE Registro SET actualizar_inicio = @p0 WHERE numero_registro = @p1", actualizar_inicio, numero_registro)
        End Function

        ''' <summary>A new registration is stamped now and not flagged for an update.</summary>
        Public Function InsertQuery(numero_registro As String) As Integer
            ' Now is bound as @p1, so the stamp is this machine's local clock at the call, not the
            ' database server's time.
            Return Ejecutar(Nothing, "INSERT INTO Registro (numero_registro, fecha_actualizacion, actualizar_inicio) VALUES (@p0, @p1, FALSE)", numero_registro, Now)
        End Function
    End Class

    Public Class Creditos_DisponiblesTableAdapter
        Inherits TableAdapterBase

        Public Function Fill(dataTable As DataTable) As Integer
            Return Ejecutar(dataTable, "SELECT numero_registro, creditos FROM Creditos_Disponibles")
        End Function

        ''' <summary>A new machine starts with no credits.</summary>
        Public Function InsertQuery(numero_registro As String) As Integer
            ' The number is the only parameter; the zero credits are literal in the statement.
            Return Ejecutar(Nothing, "INSERT INTO Creditos_Disponibles (numero_registro, creditos) VALUES (@p0, 0)", numero_registro)
        End Function
    End Class

    Public Class ActualizacionesTableAdapter
        Inherits TableAdapterBase

        ''' <summary>The releases in the order they were added, the newest last.</summary>
        Public Function Fill(dataTable As DataTable) As Integer
            Return Ejecutar(dataTable, "SELECT fecha, obligatorio FROM Actualizaciones ORDER BY id")
        End Function
    End Class

    ''' <summary>
    ''' It only stores adapter references and two options and has no methods, so each adapter above
    ''' is still called on its own.
    ''' </summary>
    Public Class TableAdapterManager
        Public Enum UpdateOrderOption
            InsertUpdateDelete = 0
            UpdateInsertDelete = 1
        End Enum

        Public Property UpdateOrder As UpdateOrderOption
        Public Property BackupDataSetBeforeUpdate As Boolean
        Public Property RegistroTableAdapter As RegistroTableAdapter
        Public Property Creditos_DisponiblesTableAdapter As Creditos_DisponiblesTableAdapter
        Public Property ActualizacionesTableAdapter As ActualizacionesTableAdapter
        Public Property telefonosTableAdapter As Object
    End Class
End Namespace
