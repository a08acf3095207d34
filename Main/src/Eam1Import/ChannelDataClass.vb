' Keeps a channel's events in a growable array of slots and threads the used slots into a doubly
' linked list ordered by TimePos, so callers can walk events in time order with GetFirstEvent_ID
' and GetNextEvent_ID. Callers address events by an integer ID from a counter, not by slot index;
' UTIL_GetIndex_From_ID maps an ID to its slot by linear scan and returns -1 when no used slot
' carries it. AddEvent, DeleteEvent and LoadXMLData rebuild the links through Generate_LIST.
' AddEvent leaves the wave object empty, so SetEventObj must follow it.
Namespace Eam1Import
Class ChannelDataClass
    '
    '
    '   ClassID
    '
    '
    Private privClassID As Double
    '
    '
    '   ChannelDataClass Vars
    '
    '
    Private Structure priv_EventStruct
        ''' <summary>
        ''' Only slots with Used set take part in lookups, links and fast-export resets; freed slots
        ''' are reused by UTIL_FindFreeItemI.
        ''' </summary>
        Dim Used As Boolean
        '
        Dim ID As Integer
        Dim EventType As EventType_Enum
        Dim TimePos As Double
        '
        Dim OBJs As priv_EventStruct_OBJInstances
        '
        Dim PrevItemI As Integer
        Dim NextItemI As Integer
    End Structure
    '
    Private Structure priv_EventStruct_OBJInstances
        Dim WaveEvent_OBJ As CDC_Event_Wave_Class
    End Structure
    '
    Private EventsA() As priv_EventStruct
    Private List_FirstItem As Integer
    ''' <summary>
    ''' Next ID to hand out; it starts at 10 and AddEvent increments it for each event.
    ''' </summary>
    Private EventIDCounter As Integer
    '
    Private Sub Class_Initialize_Renamed()
        List_FirstItem = -1
        EventIDCounter = 10
        ' Slots 0 to 10, eleven in all, start empty.
        ReDim EventsA(10)
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Drops every slot and the list head but leaves EventIDCounter as it is, so later IDs continue
    ''' after the old ones.
    ''' </summary>
    Public Sub DeleteAllEvents()
        List_FirstItem = -1
        ReDim EventsA(10)
    End Sub

    Public ReadOnly Property ClassID() As Double
        Get
            ClassID = privClassID
        End Get
    End Property

    ''' <summary>
    ''' Expects each used slot to hold a wave object, since WaveEvent_OBJ is dereferenced without a
    ''' check; AddEvent alone does not set one.
    ''' </summary>
    Public Sub FastExport_ClearFlags()
        Dim N As Integer
        For N = 0 To UBound(EventsA)
            If EventsA(N).Used = True Then
                EventsA(N).OBJs.WaveEvent_OBJ.FastExport_Played = False
                EventsA(N).OBJs.WaveEvent_OBJ.FastExport_Handle = 0
            End If
        Next N
    End Sub
    '
    '
    ' AddEvent
    '
    '
    Public Function AddEvent(ByVal EventType As Integer, ByVal TimePos As Double) As Integer
        Dim TempI As Integer
        Dim FreeI As Integer
        '
        FreeI = UTIL_FindFreeItemI() 'Get the next free item
        EventsA(FreeI).ID = EventIDCounter
        EventIDCounter = EventIDCounter + 1
        EventsA(FreeI).EventType = EventType
        EventsA(FreeI).TimePos = TimePos
        EventsA(FreeI).Used = True
        TempI = EventsA(FreeI).ID
        '
        Generate_LIST()
        '
        AddEvent = TempI

    End Function
    '
    '
    '
    '
    '
    Public Sub DeleteEvent(ByVal EventID As Integer)
        Dim Index As Integer
        '
        Index = UTIL_GetIndex_From_ID(EventID)
        If Index = -1 Then Exit Sub
        EventsA(Index).Used = False
        ' Clearing the object reference together with Used keeps a reused slot from carrying the
        ' old wave object into a new event.
        EventsA(Index).OBJs.WaveEvent_OBJ = Nothing
        '
        Generate_LIST()
        '
    End Sub
    '
    '
    '
    '
    '
    Public Sub GetEventOBJ(ByVal EventID As Integer, Optional ByRef waveEventOBJ As CDC_Event_Wave_Class = Nothing)
        Dim N As Integer
        '
        N = UTIL_GetIndex_From_ID(EventID)
        If N = -1 Then Exit Sub
        waveEventOBJ = EventsA(N).OBJs.WaveEvent_OBJ
    End Sub
    Public Sub SetEventObj(ByVal EventID As Integer, Optional ByRef waveEventOBJ As CDC_Event_Wave_Class = Nothing)
        Dim Index As Integer
        '
        Index = UTIL_GetIndex_From_ID(EventID)
        If Index = -1 Then Exit Sub
        EventsA(Index).OBJs.WaveEvent_OBJ = waveEventOBJ
    End Sub
    '
    '
    '
    '
    Public Function GetEventData(ByVal EventID As Integer, ByRef EventType As Integer, ByRef TimePos As Double) As Boolean
        Dim N As Integer
        '
        N = UTIL_GetIndex_From_ID(EventID)
        If N <> -1 Then
            EventType = EventsA(N).EventType
            TimePos = EventsA(N).TimePos
            GetEventData = True
        Else
            GetEventData = False
        End If
    End Function
    '
    '
    '
    '
    '
    Public Function SetEvent_TimePos(ByVal EventID As Integer, ByVal TimePos As Double) As Boolean
        Dim Index As Integer
        '
        Index = UTIL_GetIndex_From_ID(EventID)
        If Index <> -1 Then
            EventsA(Index).TimePos = TimePos
            SetEvent_TimePos = True
        Else
            SetEvent_TimePos = False
        End If
    End Function
    '
    '
    '
    '
    '
    Public Function GetFirstEvent_ID() As Integer
        ' An empty list returns -1, the same value GetNextEvent_ID gives after the last event, so
        ' a walk stops on -1 either way.
        If List_FirstItem = -1 Then
            GetFirstEvent_ID = List_FirstItem
            Exit Function
        End If
        GetFirstEvent_ID = EventsA(List_FirstItem).ID
    End Function

    ''' <summary>
    ''' Follows NextItemI from the current event's slot and returns that slot's ID, or -1 after the
    ''' last event.
    ''' </summary>
    Public Function GetNextEvent_ID(ByVal CurEventID As Integer) As Integer
        Dim Index As Integer
        '
        Index = UTIL_GetIndex_From_ID(CurEventID)
        If Index <> -1 Then
            If EventsA(Index).NextItemI = -1 Then
                GetNextEvent_ID = -1
                Exit Function
            End If
            GetNextEvent_ID = EventsA(EventsA(Index).NextItemI).ID
        End If
    End Function
    '
    '
    '
    '
    '
    Private Function Generate_LIST() As Integer
        Dim UBoundX As Integer
        Dim N As Integer
        Dim N2 As Integer
        Dim PrevItemI As Integer
        Dim LowestTimePos As Double
        Dim LowestTimePos_I As Integer
        '
        '
        UBoundX = UBound(EventsA)
        '
        '   Reset prev/next item pointers
        '
        For N = 0 To UBoundX
            ' Marking every slot -2 first is what lets the search below tell unlinked slots from
            ' linked ones; stale links from the last build would otherwise hide slots.
            EventsA(N).NextItemI = -2
            EventsA(N).PrevItemI = -2
        Next N

        '
        '
        '
        '
        '
        '
        N2 = 0
        PrevItemI = -1
        List_FirstItem = -1
        Do
            LowestTimePos_I = -1
            LowestTimePos = 2 ^ 32
            '
            '   Search for highest lower timepos
            '
            For N = 0 To UBoundX
                If EventsA(N).Used = True And EventsA(N).PrevItemI = -2 Then
                    If EventsA(N).TimePos <= LowestTimePos Then
                        LowestTimePos_I = N
                        LowestTimePos = EventsA(N).TimePos
                    End If
                End If
            Next N
            '
            '
            If LowestTimePos_I <> -1 Then
                EventsA(LowestTimePos_I).PrevItemI = PrevItemI
                If PrevItemI <> -1 Then
                    EventsA(PrevItemI).NextItemI = LowestTimePos_I
                Else
                    List_FirstItem = LowestTimePos_I
                End If
                PrevItemI = LowestTimePos_I
            End If
            '
        Loop Until LowestTimePos_I = -1
        '
        If PrevItemI <> -1 Then EventsA(PrevItemI).NextItemI = -1
    End Function
    '
    '
    '
    '
    '
    Private Function UTIL_FindFreeItemI() As Integer
        Dim Found As Boolean
        Dim N As Integer
        '
        For N = 0 To UBound(EventsA)
            If EventsA(N).Used = False Then
                Found = True
                Exit For
            End If
        Next N
        If Found = False Then
            ReDim Preserve EventsA(UBound(EventsA) + 10)
        End If
        UTIL_FindFreeItemI = N
    End Function
    '
    '
    '
    '
    '
    Private Function UTIL_GetIndex_From_ID(ByVal ID As Integer) As Integer
        Dim F As Integer
        Dim N As Integer
        '
        F = -1
        For N = 0 To UBound(EventsA)
            If EventsA(N).Used = True Then
                If EventsA(N).ID = ID Then
                    F = N
                    Exit For
                End If
            End If
        Next N
        UTIL_GetIndex_From_ID = F
    End Function
    '
    '
    ' LoadXMLData
    '
    '
    Public Function LoadXMLData(ByVal XMLData As String, ByVal AssignNewIDs As Boolean, ByVal ShowWarnings As Boolean, ByVal Project As ProjectFile_Class) As Boolean
        Dim XMLReaderOBJ As UTIL_XMLRead
        Dim Element_String As String
        Dim EventOBJData_String As String
        '
        XMLReaderOBJ = New UTIL_XMLRead
        XMLReaderOBJ.HasMasterTag = True
        XMLReaderOBJ.SetXMLString(XMLData)

        '********************************************************************************
        '   Get the ClassID
        '********************************************************************************
        If AssignNewIDs = True Then
        Else
            ' With AssignNewIDs the stored ClassID is left as it was instead of being read.
            If XMLReaderOBJ.ReadElement("ClassID", privClassID, -1) = False Then
                MsgBox("ChannelDataClass::LoadXMLData" & vbNewLine & _
                       "Invalid channel ID, channel won't be loaded")
                Exit Function
            End If
        End If


        '********************************************************************************
        '   ChannelDataClass Vars
        '********************************************************************************
        Dim EventsA_Size As Integer
        XMLReaderOBJ.ReadElement("EventsA_Size", EventsA_Size, 10)
        ' The size is the highest slot index; -1 gives an empty array, and a value larger than the
        ' XML text's length is refused, which caps the allocation at the input length.
        If EventsA_Size < -1 Or EventsA_Size > Len(XMLData) Then Exit Function
        ReDim EventsA(EventsA_Size)
        '
        XMLReaderOBJ.ReadElement("EventIDCounter", EventIDCounter, 1000)
        ' New IDs restart at 10 and are given in slot order below, so IDs stored in the file are
        ' not used.
        If AssignNewIDs = True Then EventIDCounter = 10
        '
        XMLReaderOBJ.ReadElement("List_FirstItem", List_FirstItem, -1)
        '
        '********************************************************************************
        '   EventsA_Size
        '********************************************************************************
        Dim N As Integer
        ' Slot N reads the element tagged EventData with item="N"; an empty read marks the slot
        ' unused.
        For N = 0 To EventsA_Size
            ' Read the event data
            XMLReaderOBJ.ReadElement("EventData item=""" & CStr(N) & """", Element_String, "", True)
            'If the read was invalid then set the event to invalid
            If Element_String = "" Then
                EventsA(N).Used = False
                GoTo Continue_Loop
            End If
            '
            '   Event XML Objects
            '
            Dim XMLReaderOBJ2 As UTIL_XMLRead
            XMLReaderOBJ2 = New UTIL_XMLRead
            XMLReaderOBJ2.HasMasterTag = False
            XMLReaderOBJ2.SetXMLString(Element_String)
            '
            If AssignNewIDs Then
                'Assign a new event ID
                EventsA(N).ID = EventIDCounter
                ' Otherwise, a slot whose ID element cannot be read is marked unused, as is one
                ' whose EventType is missing or whose wave object fails to load.
                EventIDCounter += 1
            Else
                'Read the existing event ID
                If XMLReaderOBJ2.ReadElement("ID", EventsA(N).ID, -1) = False Then GoTo Continue_Loop
            End If
            '
            '
            If XMLReaderOBJ2.ReadElement("EventType", EventsA(N).EventType, 0) = False Then GoTo Continue_Loop
            XMLReaderOBJ2.ReadElement("TimePos", EventsA(N).TimePos, 0)
            ' The stored links are read, but Generate_LIST replaces them at the end, so order
            ' comes from TimePos alone.
            XMLReaderOBJ2.ReadElement("PrevItemI", EventsA(N).PrevItemI, 0)
            XMLReaderOBJ2.ReadElement("NextItemI", EventsA(N).NextItemI, 0)
            '
            XMLReaderOBJ2.ReadElement("EventOBJData", EventOBJData_String, "", True)
            '
            Select Case EventsA(N).EventType
                ' Only wave events get an object; other types are kept as used slots with no
                ' object.
                Case EventType_Enum.waveEvent
                    EventsA(N).OBJs.WaveEvent_OBJ = New CDC_Event_Wave_Class
                    If EventsA(N).OBJs.WaveEvent_OBJ.LoadXMLData(EventOBJData_String, ShowWarnings, Project) = False Then GoTo Continue_Loop
            End Select

            EventsA(N).Used = True
            GoTo Dont_Loop
' Every failing step jumps here to clear Used, and the success path jumps past it.
Continue_Loop:
            EventsA(N).Used = False
Dont_Loop:
        Next N
        '
        '
        LoadXMLData = True
        '
        Generate_LIST()
    End Function
End Class
End Namespace
