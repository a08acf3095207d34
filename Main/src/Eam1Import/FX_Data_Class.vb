' Checks that an effect's data element carries the Fx_Data_Class master tag, then keeps its FxType
' text and the whole XML string for later use. Any other tag shows a message box and returns
' False.
Namespace Eam1Import
Public Class FX_Data_Class
    '
    '
    ' FX settings 
    '
    '
    Public wFxType As String
    Public wXMLString As String


    Public Function LoadXMLData(ByVal XMLData As String) As Boolean
        Dim TestStr As String

        '
        '********************************************************************************
        '   Select XML node
        '********************************************************************************
        Dim XMLReaderOBJ As New UTIL_XMLRead
        XMLReaderOBJ.HasMasterTag = True
        XMLReaderOBJ.SetXMLString(XMLData)
        If LCase(XMLReaderOBJ.MasterTag) = LCase("Fx_Data_Class") = True Then
            XMLReaderOBJ.ReadElement("FxType", TestStr, -1)
            wFxType = TestStr
            wXMLString = XMLData
            LoadXMLData = True
        Else
            MsgBox("FX_Data_Class::LoadXMLData" & vbNewLine & "Invalid data")
            Exit Function
        End If

    End Function

End Class
End Namespace
