' Declares a container class that has no members.
Imports System.Windows.Forms

Public Class ctrlContainer

End Class
