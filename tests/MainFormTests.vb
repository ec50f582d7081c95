Imports System.Drawing

''' <summary>
''' The process monitor shown under Xvfb and driven through its controls; a `sleep` that the test
''' starts stands for the process that the user looks for, closes or inspects.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new test-class instance for each test, so every test gets its own form,
    ''' which Dispose tears down afterwards.
    ''' </summary>
    Private ReadOnly ventana As New MainForm()
    ''' <summary>
    ''' Every sleep started through Dormir is recorded here so Dispose can kill any still running,
    ''' even when an assertion failed partway through.
    ''' </summary>
    Private ReadOnly hijos As New List(Of Process)

    Public Sub Dispose() Implements IDisposable.Dispose
        CerrarFormularios()
        ' Only children still running are killed, so a sleep the test already closed or killed is
        ' skipped.
        For Each hijo As Process In hijos.Where(Function(p) Not p.HasExited)
            hijo.Kill()
        Next
    End Sub

    Private Function Dormir() As Process
        ' A 300-second sleep outlives any single test, and UseShellExecute False starts the
        ' program directly without a shell.
        Dim hijo As Process = Process.Start(New ProcessStartInfo("sleep", "300") With {.UseShellExecute = False})
        hijos.Add(hijo)
        Return hijo
    End Function

    Private Function Lista() As ListView
        ' Single throws if the form has no ListView or more than one, so a layout change fails the
        ' tests at once.
        Return ventana.Controls.OfType(Of ListView)().Single()
    End Function

    Private Function FilaDe(proceso As Process) As ListViewItem
        ' Rows are matched by the PID text in the first column, and SingleOrDefault returns
        ' Nothing for an unlisted process, which ActualizarRecargaLaLista relies on.
        Return Lista().Items.Cast(Of ListViewItem)().SingleOrDefault(Function(i) i.Text = proceso.Id.ToString())
    End Function

    Private Function Contador() As String
        ' The form's single Label holds the counter in the form "Procesos: shown de total".
        Return ventana.Controls.OfType(Of Label)().Single().Text
    End Function

    Private Function Boton(texto As String) As Button
        Return ventana.Controls.OfType(Of Button)().Single(Function(b) b.Text = texto)
    End Function

    Private Sub Filtrar(texto As String)
        Dim caja As TextBox = ventana.Controls.OfType(Of TextBox)().Single()
        caja.Text = texto
        ' Setting the text alone is not expected to filter; the Enter keypress is what applies it.
        Invocar(caja, "OnKeyPress", New KeyPressEventArgs(ChrW(Keys.Enter)))
    End Sub

    <Fact>
    Public Sub ListaCadaProcesoConSusDatos()
        Dim hijo = Dormir()
        ventana.Show()

        Dim fila = FilaDe(hijo)
        Assert.Equal("sleep", fila.SubItems(1).Text)
        ' Memory must have exactly two decimals, for example "12.34".
        Assert.Matches("^\d+\.\d\d$", fila.SubItems(3).Text)
        Assert.Equal(hijo.MainModule.FileName, fila.SubItems(4).Text)
        Assert.Equal("Activo", fila.SubItems(5).Text)
        ' Comparing two booleans asserts both directions: a row is Lavender exactly when the
        ' process runs in session 0.
        Assert.Equal(hijo.SessionId = 0, fila.BackColor = Color.Lavender)
        Assert.Equal(fila.SubItems(2).Text <> "(Sin ventana)", fila.ForeColor = Color.DarkBlue)
        Assert.Matches($"^Procesos: {Lista().Items.Count} de \d+$", Contador())
        Dim ids = Lista().Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToList()
        ' Ids are compared as strings under the current culture, so "10" sorts before "9".
        Assert.Equal(ids.OrderBy(Function(t) t, StringComparer.CurrentCulture), ids)
    End Sub

    <Fact>
    Public Sub FiltrarConEnterMuestraSoloLosQueCoinciden()
        Dim hijo = Dormir()
        ventana.Show()
        Dim total As Integer = Lista().Items.Count

        ' Padding and upper case check that the filter trims the text and ignores case.
        Filtrar("  SLEEP ")

        Assert.NotNull(FilaDe(hijo))
        Assert.All(Lista().Items.Cast(Of ListViewItem)(), Sub(i) Assert.Contains("sleep", (i.SubItems(1).Text & i.SubItems(2).Text).ToLower()))
        ' The upper bound of total minus one requires the filter to have hidden at least one row.
        Assert.InRange(Lista().Items.Count, 1, total - 1)
        Assert.Matches($"^Procesos: {Lista().Items.Count} de \d+$", Contador())

        Filtrar("")

        Assert.Equal($"Procesos: {Lista().Items.Count} de {Lista().Items.Count}", Contador())
    End Sub

    <Fact>
    Public Sub ActualizarRecargaLaLista()
        ventana.Show()
        ' The sleep starts after the initial load, so it cannot appear until a reload.
        Dim hijo = Dormir()
        Assert.Null(FilaDe(hijo))

        Boton("Actualizar").PerformClick()

        Assert.NotNull(FilaDe(hijo))
    End Sub

    <Fact>
    Public Sub CerrarProcesoPideConfirmacion()
        Dim hijo = Dormir()
        ventana.Show()
        Dim cerrar = Boton("Cerrar Proceso")
        Assert.False(cerrar.Enabled)
        FilaDe(hijo).Selected = True
        Assert.True(cerrar.Enabled)

        ' Answering No must leave the process running and show only the confirmation prompt.
        Dim mensajes = Responder(AddressOf cerrar.PerformClick, DialogResult.No)
        Assert.StartsWith("¿Estás seguro de cerrar el proceso?", mensajes.Single())
        Assert.False(hijo.HasExited)

        ' Yes confirms the close, and OK dismisses the second message, the success notice.
        mensajes = Responder(AddressOf cerrar.PerformClick, DialogResult.Yes, DialogResult.OK)
        Assert.Equal("Proceso sleep cerrado correctamente", mensajes(1))
        Assert.True(hijo.WaitForExit(5000))
        Assert.Empty(Lista().SelectedItems)
    End Sub

    <Fact>
    Public Sub CerrarUnProcesoQueYaTerminoAvisaDelError()
        Dim hijo = Dormir()
        ventana.Show()
        FilaDe(hijo).Selected = True
        ' The process dies after its row is selected, so the close attempt targets a stale entry.
        hijo.Kill()
        hijo.WaitForExit()

        Dim mensajes = Responder(AddressOf Boton("Cerrar Proceso").PerformClick, DialogResult.Yes, DialogResult.OK)

        Assert.StartsWith("Error al cerrar el proceso: ", mensajes(1))
    End Sub

    <Fact>
    Public Sub DobleClicMuestraLosDetalles()
        Dim hijo = Dormir()
        ventana.Show()
        Dim fila = FilaDe(hijo)
        fila.Selected = True

        Dim detalle = Responder(Sub() Invocar(Lista(), "OnDoubleClick", EventArgs.Empty), DialogResult.OK).Single()

        Dim n As String = Environment.NewLine
        Assert.Contains($"ID: {hijo.Id}{n}Nombre: sleep{n}Título ventana: {fila.SubItems(2).Text}{n}" &
                        $"Memoria: {fila.SubItems(3).Text} MB{n}Ruta: {fila.SubItems(4).Text}{n}Estado: Activo", detalle)
    End Sub

    <Fact>
    Public Sub ElTemporizadorRecargaCadaDiezSegundos()
        ventana.Show()
        ' The timer is read through its private field name, so renaming that field breaks this
        ' test.
        Dim reloj As Timer = Campo(ventana, "_timerActualizacion")
        Assert.True(reloj.Enabled)
        Assert.Equal(10000, reloj.Interval)
        Dim hijo = Dormir()

        ' Raising the tick directly avoids waiting the real ten seconds.
        Invocar(reloj, "OnTick", EventArgs.Empty)

        Assert.NotNull(FilaDe(hijo))
    End Sub
End Class
