''' <summary>
''' Inicio's startup check, shown as the program shows it, against the real database: each test
''' seeds the rows for this machine's id and answers the message boxes itself.
''' </summary>
Public Class InicioTests
    Implements IDisposable

    ''' <summary>
    ''' The id is read from the real hardware, so every test seeds and queries rows under this
    ''' machine's registration number.
    ''' </summary>
    Private ReadOnly id As String = Inicio.GetHardwareId()

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this constructor empties all three tables and
    ''' resets the shared Numero_Registro before every test; with parallel runs turned off in
    ''' Ayudas, tests never see each other's rows.
    ''' </summary>
    Public Sub New()
        Sql("DELETE FROM Registro")
        Sql("DELETE FROM Creditos_Disponibles")
        Sql("DELETE FROM Actualizaciones")
        Numero_Registro = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CerrarFormularios()
    End Sub

    Private Sub Registrar(fecha_actualizacion As Date, actualizar_inicio As Boolean)
        ' With no column list, the values fill the columns in table order: numero_registro,
        ' fecha_actualizacion, actualizar_inicio.
        Sql("INSERT INTO Registro VALUES (@p0, @p1, @p2)", id, fecha_actualizacion, actualizar_inicio)
    End Sub

    Private Sub Publicar(fecha As Date, obligatorio As Boolean)
        Sql("INSERT INTO Actualizaciones (fecha, obligatorio) VALUES (@p0, @p1)", fecha, obligatorio)
    End Sub

    ''' <summary>This machine's fecha_actualizacion and actualizar_inicio.</summary>
    Private Function Registro() As Object()
        ' Each scalar query returns Nothing when no row has this id, so a missing registration
        ' shows up as two Nothing entries.
        Return {Sql("SELECT fecha_actualizacion FROM Registro WHERE numero_registro = @p0", id),
                Sql("SELECT actualizar_inicio FROM Registro WHERE numero_registro = @p0", id)}
    End Function

    Private Function Arrancar(ParamArray respuestas() As DialogResult) As List(Of String)
        ' Inicio is shown as the program would show it, and each message box it raises during that
        ' call gets the next answer in respuestas.
        Return Responder(AddressOf New Inicio().Show, respuestas)
    End Function

    Private Function MainFormAbierto() As Boolean
        Return Application.OpenForms.OfType(Of MainForm)().Any()
    End Function

    <Fact>
    Public Sub PrimerArranqueRegistraLaMaquina()
        ' The only release carries the build's own date, so nothing newer than this build is
        ' published.
        Publicar(fecha_actualizacion_G, False)

        Dim mensajes = Arrancar(DialogResult.OK)

        Assert.Equal({"Software registrado correctamente. Su numero de registro es: " & id}, mensajes)
        ' COUNT(*) comes back as a Long, hence 1L, and NOT actualizar_inicio checks the FALSE that
        ' InsertQuery writes.
        Assert.Equal(1L, Sql("SELECT COUNT(*) FROM Registro WHERE numero_registro = @p0 AND NOT actualizar_inicio", id))
        Assert.Equal(0, Sql("SELECT creditos FROM Creditos_Disponibles WHERE numero_registro = @p0", id))
        Assert.Equal(id, Numero_Registro)
        Assert.True(MainFormAbierto())
    End Sub

    <Fact>
    Public Sub MaquinaRegistradaAlDiaAbreMainForm()
        Registrar(Today, False)
        Publicar(Today.AddDays(-1), False)

        ' An empty list of texts means no message box was raised at all.
        Assert.Empty(Arrancar(DialogResult.OK))

        ' The counts confirm that startup added neither a second registration nor a credits row
        ' for an already registered machine.
        Assert.Equal(1L, Sql("SELECT COUNT(*) FROM Registro"))
        Assert.Equal(0L, Sql("SELECT COUNT(*) FROM Creditos_Disponibles"))
        Assert.Equal(id, Numero_Registro)
        Assert.True(MainFormAbierto())
    End Sub

    <Fact>
    Public Sub BuildMasViejaQueElRegistroTerminaElArranque()
        ' The registration is one day newer than the build, and the row must come out unchanged.
        Registrar(fecha_actualizacion_G.AddDays(1), True)
        Publicar(fecha_actualizacion_G, False)

        Assert.Equal({"Debes instalar la ultima version del software que descargaste."}, Arrancar(DialogResult.OK))

        Assert.Equal({CObj(fecha_actualizacion_G.AddDays(1)), True}, Registro())
        Assert.False(MainFormAbierto())
    End Sub

    <Fact>
    Public Sub BuildActualizadaSellaElRegistroYSigue()
        Registrar(fecha_actualizacion_G.AddDays(-2), True)
        Publicar(fecha_actualizacion_G.AddDays(-1), False)
        ' The one-second margin lets the stamp pass even if the stored value drops the fraction of
        ' a second.
        Dim antes As Date = Now.AddSeconds(-1)

        Assert.Empty(Arrancar(DialogResult.OK))

        Dim fila = Registro()
        Assert.InRange(CDate(fila(0)), antes, Now)
        Assert.False(CBool(fila(1)))
        Assert.Equal(id, Numero_Registro)
        Assert.True(MainFormAbierto())
    End Sub

    <Fact>
    Public Sub VersionNuevaOpcionalCancelarSigue()
        Registrar(Today.AddDays(-2), False)
        Publicar(Today.AddDays(-1), False)

        ' Cancel on the optional prompt leaves the flag False, and startup still reaches MainForm.
        Assert.Equal({"Existe una nueva versión del software. Desea instalarla?"}, Arrancar(DialogResult.Cancel))

        Assert.False(CBool(Registro()(1)))
        Assert.Equal(id, Numero_Registro)
        Assert.True(MainFormAbierto())
    End Sub

    ' Mono cannot open the installer link: its Win32Exception reaches Application.ThreadException,
    ' so these check what happens up to that hand-off.
    <Theory>
    <InlineData(False, "Existe una nueva versión del software. Desea instalarla?")>
    <InlineData(True, "Debe instalar la nueva version del software.")>
    Public Sub VersionNuevaAceptadaUObligatoriaMarcaElRegistro(obligatorio As Boolean, mensaje As String)
        Registrar(Today.AddDays(-2), False)
        Publicar(Today.AddDays(-1), obligatorio)
        Dim errores As New List(Of Exception)
        ' Exceptions raised on the UI thread during startup are collected here instead of ending
        ' the test, and Finally removes the handler so later tests don't add to this list.
        Dim anotar As Threading.ThreadExceptionEventHandler = Sub(s, e) errores.Add(e.Exception)
        AddHandler Application.ThreadException, anotar

        Try
            Assert.Equal({mensaje}, Arrancar(DialogResult.OK))
        Finally
            RemoveHandler Application.ThreadException, anotar
        End Try

        Assert.True(CBool(Registro()(1)))
        ' Assert.All also passes on an empty list, so the test holds whether or not opening the
        ' link raised an error.
        Assert.All(errores, Sub(e) Assert.IsType(Of ComponentModel.Win32Exception)(e))
        ' Numero_Registro is still the Nothing the constructor set, so startup stopped before
        ' assigning it.
        Assert.Null(Numero_Registro)
        Assert.False(MainFormAbierto())
    End Sub
End Class
