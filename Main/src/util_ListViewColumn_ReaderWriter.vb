' Saves and restores a ListView's column layout as XML. SaveToFile writes one Column element per
' column holding index;display order;width, and LoadFromFile reads Column elements until the named
' end element, applying order and width to the column at the stored index. wList must be set
' before either call.
Imports System.Xml

Public Class util_ListViewColumn_ReaderWriter

    Public wList As ListView

    Public Sub SaveToFile(ByVal XmlObj As XmlTextWriter)
        Dim wText As String
        Dim wIndex As Integer
        wText = ""
        wIndex = 0

            For Each t As ColumnHeader In wList.Columns
                wText = t.Index & ";" & t.DisplayIndex & ";" & t.Width
                XmlObj.WriteElementString("Column", wText)

                wIndex += 1
            Next
    End Sub

    Public Sub LoadFromFile(ByVal XmlObj As XmlTextReader, ByVal EndElementString As String)

        Do While XmlObj.Read()

            If XmlObj.NodeType = XmlNodeType.Element Then
                Select Case LCase(XmlObj.Name)
                    Case LCase("Column")
                        Dim wReadString As String
                        Dim wValue() As String
                        wReadString = XmlObj.ReadString

                        wValue = Split(wReadString, ";")
                        If wValue.Length = 3 Then
                            ' Entries without exactly three parts are skipped; e.g. 2;0;120 moves
                            ' column 2 to the first display position at 120 pixels wide.
                            wList.Columns(CInt(wValue(0))).DisplayIndex = CInt(wValue(1))
                            wList.Columns(CInt(wValue(0))).Width = CInt(wValue(2))

                        End If

                End Select

            ElseIf XmlObj.NodeType = XmlNodeType.EndElement Then
                If LCase(XmlObj.Name) = LCase(EndElementString) Then Exit Do
            End If
        Loop

    End Sub
End Class
