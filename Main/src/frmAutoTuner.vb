''' <summary>
''' Declares frmAutoTuner, which adds no members or behaviour here.
''' </summary>
Class frmAutoTuner

End Class
