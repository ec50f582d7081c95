''' <summary>
''' Values that Inicio's startup check shares with the rest of the program.
''' </summary>
Public Module Globales
    ''' <summary>This machine's registration number, set by both success paths of Inicio.</summary>
    Public Numero_Registro As String

    ''' <summary>The release date of this build, compared with the registration's and the newest release's dates.</summary>
    Public fecha_actualizacion_G As Date = #12/16/2026#
End Module
