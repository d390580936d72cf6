''' <summary>
''' The modes of a capture screen (AccionMovimientoCob compares against them).
''' </summary>
Public Enum Accion
    Agregar = 1
    Actualizar = 2
    Consultar = 3
    Borrar = 4
    Imprimir = 5
End Enum
