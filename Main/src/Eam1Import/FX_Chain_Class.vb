' Reads one effect chain from an FX_Chain_Class element. For each numbered Fx item it builds an
' FxList_Struct with its enabled flag and priority, plus an FX_Data_Class loaded from its Data
' element, and adds it to FXList; the list is then sorted by priority. FxList_TotalI ends as the
' count of effects that loaded, while FXList keeps the failed ones too, so the two can differ.
Namespace Eam1Import
Public Class FX_Chain_Class
    '
    '
    '
    Public Class FxList_Struct
        Implements IComparable(Of FxList_Struct)
        '
        Public ID As Double 'Get from the fx preset itself 
        Public Priority As Integer
        Public FXDataObj As FX_Data_Class
        Public FXHandle As Integer
        Public Enabled As Boolean
        '
        Public Function CompareTo(ByVal other As FxList_Struct) As Integer Implements System.IComparable(Of FxList_Struct).CompareTo
            ' Gives ascending priority order for FXList.Sort: the difference is negative, zero or
            ' positive as this priority is lower, equal or higher.
            CompareTo = Me.Priority - other.Priority
        End Function
    End Class
    '
    '
    '
    Public FXList As List(Of FxList_Struct) 'Stores the settings for the FX chain
    Private FxList_TotalI As Integer 'Stores the total number of fx's (may include empty ones)

    Public Sub New()
        MyBase.New()
        FXList = New List(Of FxList_Struct)
    End Sub
    '
    '
    '   FxList_TotalI
    '
    '
    Public ReadOnly Property FX_TotalN() As Integer
        Get
            ' One less than the valid effect count. With three effects where one fails its data
            ' load, FXList holds three entries, FxList_TotalI is 2 and this returns 1.
            FX_TotalN = FxList_TotalI - 1
        End Get
    End Property
    '
    '
    ' LoadXMLData()
    '
    '
    Public Function LoadXMLData(ByVal XMLData As String, ByVal AssignNewIDs As Boolean) As Boolean
        Dim XMLReaderOBJ2 As UTIL_XMLRead
        Dim Element_String As String
        Dim FxList_T As FxList_Struct
        Dim FxI As Integer
        Dim NewFx_Invalid As Boolean
        '
        '
        Dim XMLReaderOBJ As New UTIL_XMLRead
        XMLReaderOBJ.HasMasterTag = True
        XMLReaderOBJ.SetXMLString(XMLData)
        '
        '********************************************************************************
        '   Check the XML node type for validity
        '********************************************************************************
        If LCase(XMLReaderOBJ.MasterTag) = LCase("FX_Chain_Class") = False Then Exit Function 'Invalid node type
        '
        '********************************************************************************
        '   FX_ChainList
        '********************************************************************************
        Dim dblDataPackID As Double
        Dim I As Integer
        Dim TotalN As Integer
        Dim Subs As String
        Dim Pan As Integer
        Dim Volume As Integer
        XMLReaderOBJ.ReadElement("ID", dblDataPackID, 0)
        XMLReaderOBJ.ReadElement("Pan", Pan, 0)
        XMLReaderOBJ.ReadElement("Volume", Volume, 100)
        XMLReaderOBJ.ReadElement("TotalFx", FxList_TotalI, 0)
        ' A count above the text length is refused, and FxList_TotalI is reset so FX_TotalN reads
        ' -1.
        If FxList_TotalI > Len(XMLData) Then
            FxList_TotalI = 0
            Exit Function
        End If
        '
        Dim fxTotalN As Integer
        fxTotalN = 0
        For FxI = 0 To FxList_TotalI - 1
            NewFx_Invalid = False
            FxList_T = New FxList_Struct
            '********************************************************************************
            '  EffectData   Get the data & read the effect status
            '********************************************************************************
            XMLReaderOBJ.ReadElement("Fx item=""" & CStr(FxI) & """", Element_String, "", True)
            'Handle the XML data
            XMLReaderOBJ2 = New UTIL_XMLRead
            XMLReaderOBJ2.HasMasterTag = False
            XMLReaderOBJ2.SetXMLString(Element_String)
            '
            XMLReaderOBJ2.ReadElement("Enabled", FxList_T.Enabled, False)
            XMLReaderOBJ2.ReadElement("Priority", FxList_T.Priority, 10)
            '
            '********************************************************************************
            '   Read the SubClasses
            '********************************************************************************
            If dblDataPackID <> -1 Then
                FxList_T.ID = dblDataPackID
                '
                '
                XMLReaderOBJ2.ReadElement("Data", Element_String, "", True)
                FxList_T.FXDataObj = New FX_Data_Class
                If FxList_T.FXDataObj.LoadXMLData(Element_String) = False Then NewFx_Invalid = True
            Else
                NewFx_Invalid = True
            End If

            '
            '
            'Dont update the DataPack.FxList_TotalI if here is invalid data,
            ' that way additions and subtractions are correct.
            'NOTE: the SubClass loads above could change this after being run

            If NewFx_Invalid = False Then fxTotalN = fxTotalN + 1
            ' Invalid effects are still added; only the count skips them.
            FXList.Add(FxList_T)
        Next FxI
        FxList_TotalI = fxTotalN

        ' List(Of T).Sort is not stable, so effects with equal priority may end in any order.
        FXList.Sort()

        '
        '
        '
        LoadXMLData = True

    End Function


End Class
End Namespace
