''' <summary>
''' Options the host program sets once for every strip: the wording of the insert list and the
''' colour and layout variants.
''' </summary>
Public Class Settings
    Public Shared InsertCaption As String = "Insert"
    Public Shared InsertPluralCaption As String = "Inserts"
    Public Shared LightColors As Boolean = False
    Public Shared ShowInOutSettings As Boolean = True
End Class
