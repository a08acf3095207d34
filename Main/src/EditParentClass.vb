''' <summary>
''' Base for editing classes, holding the ProjectClass instance that their methods change.
''' </summary>
Public MustInherit Class EditParentClass

    Public Project As ProjectClass

End Class
