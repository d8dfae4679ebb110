''' <summary>
''' Empty class with no members, fields or behaviour of its own.
''' </summary>
Public Class magcombo_painel
End Class
