' Keeps a list of marks, each with an ID, a time position and a title, in an array sorted by time
' that grows by ten slots as needed, with MarkList_MaxI as the last used index. AddMark inserts in
' time order and gives each mark the next number of a running counter. DeleteMark, GetMark_by_ID
' and UpdateMark find marks by a linear search on ID. LoadXMLData replaces the whole list from XML
' and either keeps the stored IDs and counter or renumbers the marks from 0.
Namespace Eam1Import
Class MarkList_Class
    Private Structure privMark_Struct
        Public ID As Integer
        Public TimePos As Double
        Public Title As String
    End Structure
    Private MarkList() As privMark_Struct
    ''' <summary>
    ''' Slots past this index are unused; -1 means there are no marks.
    ''' </summary>
    Private MarkList_MaxI As Integer
    Public ReadOnly Property ClassID() As Double
        Get
            Return 0
        End Get
    End Property
    Private Sub Class_Initialize_Renamed()
        ' Starts with eleven slots, indices 0 to 10, and no marks.
        ReDim MarkList(10)
        MarkList_MaxI = -1
    End Sub
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Source of new IDs: GetID returns its value and then increments it, so the first mark added
    ''' to a fresh list gets 0.
    ''' </summary>
    Private IDCounter As Integer
    Private Function GetID() As Integer
        GetID = IDCounter
        IDCounter += 1
    End Function
    Public Sub AddMark(ByVal TimePos As Double, ByRef Title As String)
        ' A full array grows by ten slots before the insert.
        If MarkList_MaxI = UBound(MarkList) Then
            ReDim Preserve MarkList(MarkList_MaxI + 10)
        End If
        Dim I As Integer
        ' The new mark goes before the first mark with a later time, or at the end, so marks with
        ' equal times keep the order they were added.
        Dim InsertBefore As Integer = MarkList_MaxI + 1
        For I = 0 To MarkList_MaxI
            If MarkList(I).TimePos > TimePos Then
                InsertBefore = I
                Exit For
            End If
        Next
        For I = MarkList_MaxI + 1 To InsertBefore + 1 Step -1
            MarkList(I) = MarkList(I - 1)
        Next
        ' A negative time is stored as 0, after its place was chosen by the original value.
        If TimePos < 0 Then TimePos = 0
        MarkList(I).ID = GetID()
        MarkList(I).TimePos = TimePos
        MarkList(I).Title = Title
        MarkList_MaxI += 1
    End Sub
    Public Sub DeleteMark(ByVal ID As Integer)
        Dim I As Integer
        Dim MarkI As Integer
        MarkI = GetMarkI(ID)
        If MarkI <> -1 Then
            ' Later marks move down one slot to close the gap; an unknown ID changes nothing.
            For I = MarkI To MarkList_MaxI - 1
                MarkList(I) = MarkList(I + 1)
            Next
            MarkList_MaxI -= 1
        End If
    End Sub
    Public Function GetTotalMarks() As Integer
        Return MarkList_MaxI
    End Function
    Public Function GetMark_by_Index(ByVal Index As Integer, ByRef ID As Integer, ByRef TimePos As Double, ByRef Title As String) As Boolean
        ' Returns False when the index lies outside 0 to MarkList_MaxI, leaving the ByRef
        ' arguments as they were.
        If Index < 0 Or Index > MarkList_MaxI Then Exit Function
        ID = MarkList(Index).ID
        TimePos = MarkList(Index).TimePos
        Title = MarkList(Index).Title
        Return True
    End Function
    Public Function GetMark_by_ID(ByVal ID As Integer, ByRef TimePos As Double, ByRef Title As String) As Boolean
        Dim MarkI As Integer = GetMarkI(ID)
        If MarkI <> -1 Then
            TimePos = MarkList(MarkI).TimePos
            Title = MarkList(MarkI).Title
            Return True
        End If
    End Function
    Public Sub UpdateMark(ByVal ID As Integer, ByVal TimePos As Double, ByRef Title As String)
        Dim MarkI As Integer = GetMarkI(ID)
        If MarkI <> -1 Then
            If TimePos < 0 Then TimePos = 0
            MarkList(MarkI).TimePos = TimePos
            MarkList(MarkI).Title = Title
        End If
    End Sub
    ''' <summary>
    ''' Linear search for the array index of a mark ID, giving -1 when no mark has it.
    ''' </summary>
    Private Function GetMarkI(ByVal ID As Integer) As Integer
        Dim I As Integer = -1
        For EventI As Integer = 0 To MarkList_MaxI
            If MarkList(EventI).ID = ID Then
                I = EventI
                Exit For
            End If
        Next
        Return I
    End Function
    ''' <summary>
    ''' Returns False and leaves the list as it is when the master tag is not MarkList_Class.
    ''' </summary>
    Public Function LoadXMLData(ByVal XMLData As String, ByVal AssignNewIDs As Boolean) As Boolean
        Dim J As Integer
        Dim I As Integer
        Dim xml As New UTIL_XMLRead
        xml.HasMasterTag = True
        xml.SetXMLString(XMLData)
        If LCase(xml.MasterTag) = LCase("MarkList_Class") Then
            ' TotalN is read into MarkList_MaxI and used as the last item number to try; the ReDim
            ' below drops the old marks.
            xml.ReadElement("TotalN", MarkList_MaxI, -1)
            If AssignNewIDs = True Then
                IDCounter = 0
            Else
                xml.ReadElement("IDCounter", IDCounter, 100)
            End If
            ReDim MarkList(10)
            J = 0
            For I = 0 To MarkList_MaxI
                Dim tXML As New UTIL_XMLRead
                Dim tXMLData As String
                xml.ReadElement("List item=""" & I & """", tXMLData, "", True)
                ' Items with no data are skipped and take no slot.
                If tXMLData <> "" Then
                    If J > UBound(MarkList) Then
                        ReDim Preserve MarkList(J + 10)
                    End If
                    tXML.HasMasterTag = False
                    tXML.SetXMLString(tXMLData)
                    tXML.ReadElement("Title", MarkList(J).Title, "title")
                    Dim fID As Boolean
                    fID = tXML.ReadElement("ID", MarkList(J).ID, 100)
                    Dim fTimePos As Boolean
                    fTimePos = tXML.ReadElement("TimePos", MarkList(J).TimePos, 10)

                    ' Only items with both ID and TimePos are kept, renumbered from 0 when
                    ' AssignNewIDs is set. An incomplete item's slot is reused by the next item.
                    If fID And fTimePos Then
                        If AssignNewIDs = True Then MarkList(J).ID = J
                        J += 1
                    End If
                End If
            Next
            MarkList_MaxI = J - 1
            LoadXMLData = True
        End If
        ' This runs only when marks were loaded with new IDs. With three marks loaded, the IDs are
        ' 0 to 2 and the next new one is 3.
        If LoadXMLData And AssignNewIDs Then IDCounter = MarkList_MaxI + 1
    End Function
End Class

End Namespace
