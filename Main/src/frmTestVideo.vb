''' <summary>
''' Declares frmTestVideo, visible only within its own assembly, with an empty body.
''' </summary>
Friend Class frmTestVideo

End Class
