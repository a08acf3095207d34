#Region " HeadedContextMenuStrip "
''' <summary>
''' A very simple ContextMenuStrip that disables the default 'OnItemClicked' function.
''' All clicks on ContextMenuStrip is done at [ContextMenuHeader]. This disables that [Headers] disappear after been clicked.
''' </summary>
''' <remarks>NEED to be used with  [ContextMenuHeader]  class</remarks>
Public Class HeadedContextMenuStrip
    Inherits System.Windows.Forms.ContextMenuStrip
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyBase.New(container)
    End Sub
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub OnItemClicked(ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)
        If TypeOf e.ClickedItem Is ContextMenuHeader Then
        Else
            MyBase.OnItemClicked(e)
        End If
    End Sub
End Class
#End Region
#Region " ContextMenuHeader "
''' <summary>
''' A header item
''' </summary>
''' <remarks>Can can have any item in its dropdown. Even sub headers</remarks>
Public Class ContextMenuHeader
    Inherits System.Windows.Forms.ToolStripMenuItem
    Protected Overrides ReadOnly Property DismissWhenClicked() As Boolean
        Get
            Return False
        End Get
    End Property
    Private Sub New()
    End Sub
    Public Sub New(ByVal text As String)
        MyBase.New(text)
        Me.BackColor = SystemColors.GradientInactiveCaption
        Me.Font = New System.Drawing.Font(Me.Font, FontStyle.Bold)
        Me.ForeColor = SystemColors.MenuText
    End Sub
    Protected Overrides Function CreateDefaultDropDown() As System.Windows.Forms.ToolStripDropDown
        Dim result As New System.Windows.Forms.ToolStripDropDownMenu
        result.OwnerItem = Me
        Return result
    End Function
End Class
#End Region
