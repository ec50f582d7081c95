Imports System.Reflection
Imports MySqlConnector

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the program's database, the answers to the message boxes that the forms
''' show, and the protected members that stand for the user's keys, clicks and the timer.
''' </summary>
Public Module Ayudas
    Private Const Conexion As String = "Server=localhost;Database=zalvonor_mensajes_whatsapp;User ID=envio;Password=envio"
    Private Const Ocultos As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>Runs one statement, its values as @p0, @p1...; returns the first value it reads.</summary>
    Public Function Sql(texto As String, ParamArray valores() As Object) As Object
        Using conexion As New MySqlConnection(Ayudas.Conexion), comando As New MySqlCommand(texto, conexion)
            For i As Integer = 0 To valores.Length - 1
                comando.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            conexion.Open()
            Return comando.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Runs the action while a timer answers each message box that it shows with the next answer
    ''' (the last one repeats); returns the texts of the boxes.
    ''' </summary>
    Public Function Responder(accion As Action, ParamArray respuestas() As DialogResult) As List(Of String)
        Dim textos As New List(Of String)
        Using reloj As New Timer With {.Interval = 50}
            AddHandler reloj.Tick,
                Sub()
                    For Each caja As Form In Application.OpenForms.Cast(Of Form).ToList()
                        If caja.GetType().Name = "MessageBoxForm" AndAlso caja.DialogResult = DialogResult.None Then
                            textos.Add(CStr(caja.GetType().GetField("msgbox_text", Ocultos).GetValue(caja)))
                            caja.DialogResult = respuestas(Math.Min(textos.Count, respuestas.Length) - 1)
                        End If
                    Next
                End Sub
            reloj.Start()
            accion()
        End Using
        Return textos
    End Function

    ''' <summary>Calls a protected or private method, as a key, a click or a timer would.</summary>
    Public Sub Invocar(objeto As Object, metodo As String, ParamArray argumentos() As Object)
        objeto.GetType().GetMethod(metodo, Ocultos).Invoke(objeto, argumentos)
    End Sub

    Public Function Campo(objeto As Object, nombre As String) As Object
        Return objeto.GetType().GetField(nombre, Ocultos).GetValue(objeto)
    End Function

    ''' <summary>Closes every form that a test left open.</summary>
    Public Sub CerrarFormularios()
        For Each formulario As Form In Application.OpenForms.Cast(Of Form).ToList()
            formulario.Close()
            formulario.Dispose()
        Next
    End Sub
End Module
