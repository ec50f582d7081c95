Imports System.ComponentModel

''' <summary>
''' Main window that builds its controls in code at load, fills a ListView with one row per running
''' process and acts on the selected row; every reload path goes through CargarProcesos.
''' </summary>
Public Class MainForm

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "Monitor de Procesos - VB.NET"
        Me.Size = New Size(900, 600)

        ' The order matters: the ListView must exist before its columns are added, and txtFiltrar
        ' must exist before CargarProcesos reads its text.
        CrearControles()
        ConfigurarListView()
        CargarProcesos()
        IniciarActualizacionAutomatica()
    End Sub

    Private Sub CrearControles()
        ' TextBox para filtrar
        txtFiltrar = New TextBox() With {
            .Location = New Point(10, 10),
            .Size = New Size(200, 25),
            .AccessibleName = "Filtrar por nombre...", ' Texto de ayuda
            .Text = ""
        }
        ' The fields are declared WithEvents, so assigning a new control here is what connects the
        ' Handles clauses further down.
        Me.Controls.Add(txtFiltrar)

        ' Botón actualizar
        btnActualizar = New Button() With {
            .Location = New Point(220, 10),
            .Size = New Size(100, 25),
            .Text = "Actualizar",
            .BackColor = Color.LightBlue
        }
        Me.Controls.Add(btnActualizar)

        ' Botón cerrar proceso
        btnCerrarProceso = New Button() With {
            .Location = New Point(330, 10),
            .Size = New Size(120, 25),
            .Text = "Cerrar Proceso",
            .BackColor = Color.LightCoral,
            .Enabled = False
        }
        Me.Controls.Add(btnCerrarProceso)

        ' Label contador
        lblContador = New Label() With {
            .Location = New Point(460, 15),
            .Size = New Size(200, 20),
            .Text = "Procesos: 0"
        }
        Me.Controls.Add(lblContador)

        ' ListView para mostrar procesos
        lstProcesos = New ListView() With {
            .Location = New Point(10, 45),
            .Size = New Size(870, 500),
            .View = View.Details,
            .FullRowSelect = True,
            .GridLines = True,
            .MultiSelect = False
        }
        Me.Controls.Add(lstProcesos)
    End Sub

    ''' <summary>
    ''' The column order fixes the SubItems indexes that the close and detail handlers read: 0 ID, 1
    ''' name, 2 title, 3 memory, 4 path, 5 state.
    ''' </summary>
    Private Sub ConfigurarListView()
        ' Configurar columnas
        lstProcesos.Columns.Add("ID", 80, HorizontalAlignment.Left)
        lstProcesos.Columns.Add("Nombre", 150, HorizontalAlignment.Left)
        lstProcesos.Columns.Add("Título Ventana", 250, HorizontalAlignment.Left)
        lstProcesos.Columns.Add("Memoria (MB)", 100, HorizontalAlignment.Right)
        lstProcesos.Columns.Add("Ruta", 350, HorizontalAlignment.Left)
        lstProcesos.Columns.Add("Estado", 80, HorizontalAlignment.Left)
    End Sub

    Private Sub CargarProcesos()
        Try
            ' Every reload starts from an empty list, so the rows always reflect one fresh
            ' snapshot from GetProcesses.
            lstProcesos.Items.Clear()

            Dim procesos() As Process = Process.GetProcesses()
            ' The filter is trimmed and lowercased once so the matching below ignores case; an
            ' empty filter shows every process.
            Dim filtro As String = txtFiltrar.Text.Trim().ToLower()
            ' The total counts every process returned, including ones later filtered out or
            ' skipped by the inner Catch.
            Dim totalProcesos As Integer = procesos.Length
            Dim procesosVisibles As Integer = 0

            For Each proceso As Process In procesos
                ' An exception while reading one process only skips that process, and the loop
                ' continues with the rest.
                Try
                    Dim nombre As String = proceso.ProcessName
                    Dim id As String = proceso.Id.ToString()
                    ' Processes without a window get a fixed placeholder, which the coloring test
                    ' later compares against.
                    Dim titulo As String = If(String.IsNullOrEmpty(proceso.MainWindowTitle),
                                           "(Sin ventana)", proceso.MainWindowTitle)

                    ' Intentar obtener información adicional
                    Dim memoria As String = ""
                    Dim ruta As String = ""
                    ' Nothing below changes this value, so the state column always reads "Activo".
                    Dim estado As String = "Activo"

                    Try
                        ' Bytes become megabytes through floating division, shown with two
                        ' decimals in the current culture; for example, 52428800 bytes gives
                        ' 50.00.
                        memoria = (proceso.WorkingSet64 / 1024 / 1024).ToString("N2")
                    Catch
                        memoria = "N/A"
                    End Try

                    Try
                        ' Reading the main module can throw for processes the current user cannot
                        ' open, but the row is still added with a placeholder path.
                        ruta = proceso.MainModule.FileName
                    Catch ex As Exception
                        ruta = "(Acceso denegado)"
                    End Try

                    ' Verificar filtro
                    If String.IsNullOrEmpty(filtro) OrElse
                   nombre.ToLower().Contains(filtro) OrElse
                   titulo.ToLower().Contains(filtro) Then

                        ' The filter matches the name or the displayed title, so the placeholder
                        ' title also takes part; typing "sin" matches every process without a
                        ' window.
                        Dim item As New ListViewItem(id)
                        item.SubItems.Add(nombre)
                        item.SubItems.Add(titulo)
                        item.SubItems.Add(memoria)
                        item.SubItems.Add(ruta)
                        item.SubItems.Add(estado)

                        ' Colorear según condiciones
                        If proceso.SessionId = 0 Then
                            item.BackColor = Color.Lavender
                        End If

                        ' Only processes with a real window title are drawn in dark blue, and
                        ' session 0 processes also get a lavender background above.
                        If titulo <> "(Sin ventana)" Then
                            item.ForeColor = Color.DarkBlue
                        End If

                        lstProcesos.Items.Add(item)
                        procesosVisibles += 1
                    End If

                Catch ex As Exception
                    ' Ignorar procesos que no se pueden acceder
                Finally
                    proceso.Dispose()
                End Try
            Next

            ' Actualizar contador
            lblContador.Text = $"Procesos: {procesosVisibles} de {totalProcesos}"

            ' Ordenar alfabéticamente
            lstProcesos.Sorting = SortOrder.Ascending
            ' Sort compares the item text, which is the ID column, so the order is textual: "10"
            ' comes before "9".
            lstProcesos.Sort()

        Catch ex As Exception
            ' Only failures outside the per-process Try reach here, such as GetProcesses itself
            ' failing.
            MessageBox.Show($"Error al cargar procesos: {ex.Message}", "Error",
                       MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Eventos
    Private Sub btnActualizar_Click(sender As Object, e As EventArgs) Handles btnActualizar.Click
        CargarProcesos()
    End Sub

    Private Sub txtFiltrar_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtFiltrar.KeyPress
        ' Enter reloads with the current filter, and setting Handled stops the TextBox from
        ' processing the key further.
        If e.KeyChar = ChrW(Keys.Enter) Then
            CargarProcesos()
            e.Handled = True
        End If
    End Sub

    Private Sub lstProcesos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstProcesos.SelectedIndexChanged
        ' This keeps the close button usable only while a row is selected.
        btnCerrarProceso.Enabled = (lstProcesos.SelectedItems.Count > 0)
    End Sub

    Private Sub btnCerrarProceso_Click(sender As Object, e As EventArgs) Handles btnCerrarProceso.Click
        If lstProcesos.SelectedItems.Count > 0 Then
            Try
                Dim itemSeleccionado As ListViewItem = lstProcesos.SelectedItems(0)
                ' The ID comes from the row text captured at the last reload, so the process may
                ' have ended since then.
                Dim id As Integer = Integer.Parse(itemSeleccionado.Text)
                Dim nombre As String = itemSeleccionado.SubItems(1).Text

                Dim confirmacion As DialogResult = MessageBox.Show(
                    $"¿Estás seguro de cerrar el proceso?" & vbCrLf &
                    $"ID: {id}" & vbCrLf &
                    $"Nombre: {nombre}",
                    "Confirmar cierre",
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Exclamation)

                If confirmacion = DialogResult.Yes Then
                    ' GetProcessById throws if no process has that ID anymore, and that error
                    ' lands in the general Catch below.
                    Using proceso As Process = Process.GetProcessById(id)
                        proceso.Kill()
                    End Using
                    MessageBox.Show($"Proceso {nombre} cerrado correctamente", "Éxito",
                               MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Reloading drops the killed row and refreshes the counter.
                    CargarProcesos() ' Actualizar lista
                End If

            Catch ex As Win32Exception
                ' Win32Exception is caught first, so it gets the permission message instead of the
                ' generic one.
                MessageBox.Show("Acceso denegado. No tienes permisos para cerrar este proceso.",
                           "Error de permisos", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch ex As Exception
                MessageBox.Show($"Error al cerrar el proceso: {ex.Message}", "Error",
                           MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub lstProcesos_DoubleClick(sender As Object, e As EventArgs) Handles lstProcesos.DoubleClick
        If lstProcesos.SelectedItems.Count > 0 Then
            Dim itemSeleccionado As ListViewItem = lstProcesos.SelectedItems(0)
            ' The details come from the row's cached text rather than a new query, so the values
            ' are as of the last reload.
            Dim info As New System.Text.StringBuilder()

            info.AppendLine("INFORMACIÓN DETALLADA DEL PROCESO")
            info.AppendLine("=================================")
            info.AppendLine($"ID: {itemSeleccionado.Text}")
            info.AppendLine($"Nombre: {itemSeleccionado.SubItems(1).Text}")
            info.AppendLine($"Título ventana: {itemSeleccionado.SubItems(2).Text}")
            info.AppendLine($"Memoria: {itemSeleccionado.SubItems(3).Text} MB")
            info.AppendLine($"Ruta: {itemSeleccionado.SubItems(4).Text}")
            info.AppendLine($"Estado: {itemSeleccionado.SubItems(5).Text}")

            MessageBox.Show(info.ToString(), "Detalles del proceso",
                       MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' The timer is declared WithEvents so the Tick handler below attaches when
    ''' IniciarActualizacionAutomatica assigns a new Timer.
    ''' </summary>
    Private WithEvents timerActualizacion As Timer

    Private Sub IniciarActualizacionAutomatica()
        ' The timer ticks every 10000 ms, and each Tick runs a full reload, which clears the list
        ' and any current selection.
        timerActualizacion = New Timer() With {
        .Interval = 10000 ' 10 segundos
    }
        timerActualizacion.Start()
    End Sub

    Private Sub timerActualizacion_Tick(sender As Object, e As EventArgs) Handles timerActualizacion.Tick
        CargarProcesos()
    End Sub
End Class
