''' <summary>
''' Inicio's startup check, shown as the program shows it, against the real database: each test
''' seeds the rows for this machine's id and answers the message boxes itself.
''' </summary>
Public Class InicioTests
    Implements IDisposable

    Private ReadOnly id As String = Inicio.GetHardwareId()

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
        Sql("INSERT INTO Registro VALUES (@p0, @p1, @p2)", id, fecha_actualizacion, actualizar_inicio)
    End Sub

    Private Sub Publicar(fecha As Date, obligatorio As Boolean)
        Sql("INSERT INTO Actualizaciones (fecha, obligatorio) VALUES (@p0, @p1)", fecha, obligatorio)
    End Sub

    Private Function Arrancar(ParamArray respuestas() As DialogResult) As List(Of String)
        Return Responder(AddressOf New Inicio().Show, respuestas)
    End Function

    Private Function MainFormAbierto() As Boolean
        Return Application.OpenForms.OfType(Of MainForm)().Any()
    End Function

    <Fact>
    Public Sub PrimerArranqueRegistraLaMaquina()
        Publicar(fecha_actualizacion_G, False)

        Dim mensajes = Arrancar(DialogResult.OK)

        Assert.Equal({"Software registrado correctamente. Su numero de registro es: " & id}, mensajes)
        Assert.Equal(1L, Sql("SELECT COUNT(*) FROM Registro WHERE numero_registro = @p0 AND NOT actualizar_inicio", id))
        Assert.Equal(0, Sql("SELECT creditos FROM Creditos_Disponibles WHERE numero_registro = @p0", id))
        Assert.Equal(id, Numero_Registro)
        Assert.True(MainFormAbierto())
    End Sub

    <Fact>
    Public Sub MaquinaRegistradaAlDiaAbreMainForm()
        Registrar(Today, False)
        Publicar(Today.AddDays(-1), False)

        Assert.Empty(Arrancar(DialogResult.OK))

        Assert.Equal(1L, Sql("SELECT COUNT(*) FROM Registro"))
        Assert.Equal(0L, Sql("SELECT COUNT(*) FROM Creditos_Disponibles"))
        Assert.Equal(id, Numero_Registro)
        Assert.True(MainFormAbierto())
    End Sub
End Class
