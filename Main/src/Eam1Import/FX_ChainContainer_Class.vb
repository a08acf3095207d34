' Reads an FX_ChainList element into a Collection of FX_Chain_Class objects, one per FxChain item
' numbered from 1 to TotalN, and skips any chain whose own load fails.
Namespace Eam1Import
Public Class FX_ChainContainer_Class
    '
    '
    Public FXChainList As Collection

    '
    '
    ' LoadXMLData
    '
    '
    Public Function LoadXMLData(ByVal XMLData As String, ByVal AssignNewIDs As Boolean) As Boolean
        Dim DataPackTemp As FX_Chain_Class
        Dim XMLReaderOBJ As New UTIL_XMLRead
        Dim Element_String As String
        '
        FXChainList = New Collection
        '
        XMLReaderOBJ.HasMasterTag = True
        XMLReaderOBJ.SetXMLString(XMLData)
        '
        '********************************************************************************
        '   Check the XML node type for validity
        '********************************************************************************
        If LCase(XMLReaderOBJ.MasterTag) = LCase("FX_ChainList") = False Then Exit Function 'Invalid node type
        '
        '********************************************************************************
        '   FX_ChainList
        '********************************************************************************
        Dim TestDataPackID As Double
        Dim TotalN As Integer
        Dim I As Integer

        XMLReaderOBJ.ReadElement("ID", TestDataPackID, 0)
        XMLReaderOBJ.ReadElement("TotalN", TotalN, 0)
        '
        '
        '   Loop through every FX_Chain_Class class
        '
        For I = 1 To TotalN
            '
            '   Read the FX_Chain_Class data
            '
            XMLReaderOBJ.ReadElement("FxChain item=""" & CStr(I) & """", Element_String, "", True)
            '
            DataPackTemp = New FX_Chain_Class
            If DataPackTemp.LoadXMLData(Element_String, AssignNewIDs) = True Then
                'Add the datapack the master datapack list
                FXChainList.Add(DataPackTemp, CStr(DataPackTemp.GetHashCode))
            End If

        Next I


        ' True even when some or all chains were skipped.
        LoadXMLData = True


    End Function

End Class
End Namespace
