''' <summary>
''' Lets the user pick the default recording input: each input alone and each pair of inputs as
''' a stereo input. On OK the caller stores SelectedDeviceName and points the channels at it.
''' </summary>
Public Class frmChooseInput

    ''' <summary>
    ''' Must be set before the form loads, because Load fills the list from it.
    ''' </summary>
    Public Project As ProjectClass

    ''' <summary>
    ''' The name of the chosen input, as Project_Audio.GetInputDeviceID_by_Name looks it up.
    ''' </summary>
    Public SelectedDeviceName As String = ""

    Private Sub frmChooseInput_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The current default input is selected when it is still in the list.
        If Not Project.Audio.LoadInputList(ListBox1, GlobalSettings.Engine.DefaultInput) Then
            Label1.Text = "No audio inputs available"
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If ListBox1.SelectedItem Is Nothing Then
            MsgBox("Please select an input", MsgBoxStyle.Exclamation, "Audio input")
            Exit Sub
        End If
        SelectedDeviceName = ListBox1.SelectedItem.ToString
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
