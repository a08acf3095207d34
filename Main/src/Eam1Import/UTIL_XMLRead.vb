' Reads values out of an XML string by scanning it as plain text rather than with an XML parser.
' SetXMLString stores the text once, with line breaks and the first <?...?> header removed. If
' HasMasterTag is set beforehand, the outer element is stripped on the first ReadElement or
' MasterTag call. ReadElement walks the tags through GetNextElem and tracks nested open tags of
' the searched name on a small stack. It returns the text between the matching open and close
' tags, optionally decoding a type prefix such as "int: ".
Namespace Eam1Import

Friend Class UTIL_XMLRead

    ''' <summary>
    ''' Holds a VB Boolean as an Integer (0 or -1), so any nonzero value reads back as True.
    ''' </summary>
    Private wHasMasterTag As Integer
    Private XMLString As String
    Private masterTagRemoved As Boolean
    Private XmlString_SetFlag As Boolean
    Private wMasterTag As String
    Public ReadElementType As Boolean
    ''' <summary>
    ''' Names of the open tags seen while searching; StackC indexes the top entry and is -1 when the
    ''' stack is empty. Neither is reset between ReadElement calls.
    ''' </summary>
    Private Stack() As String
    Private StackC As Integer

    ''' <summary>
    ''' Matching is case-insensitive because tag names and the search name are lowercased, but
    ''' Content is cut from the original text, so its case is kept. Example: "&lt;volume&gt;int:
    ''' 5&lt;/volume&gt;" with an empty stack sets StartLevel -1, the push makes StackC 0, the close
    ''' pops back to -1, Content is "int: 5" and Value becomes 5. A runtime error jumps to L0, so
    ''' the result is False and DefaultValue is not applied.
    ''' </summary>
    Public Function ReadElement(ByRef ElementName As String, ByRef Value As Object, ByVal DefaultValue As Object, Optional ByVal IsXMLString As Boolean = False) As Boolean
        Dim StartPos As Integer
        Dim FoundType As privXmlElem_Enum
        Dim Found As Boolean
        Dim FoundPos As Integer

        On Error GoTo L0

        If Not masterTagRemoved AndAlso wHasMasterTag <> 0 Then
            privRemoveMasterTag()
        End If

        Dim SearchTag, CurrentTag As String
        Dim SearchName As String = LCase(Trim(ElementName))
        SearchTag = XML_Remove_Attribute_From_ElementName(SearchName)

        Dim Content, ElemText As String
        ' -1000 marks that the first exact match has not been seen yet.
        Dim StartLevel As Integer = -1000
        Dim Position As Integer = 1
        Do
            ElemText = LCase(GetNextElem(Position, FoundType, Position, FoundPos))
            If FoundType = privXmlElem_Enum.eOpen Then
                CurrentTag = XML_Remove_Attribute_From_ElementName(ElemText)
                ' Only an exact match, attributes included, sets the start; a later open tag with
                ' the same name but other attributes is still pushed so that its own close tag
                ' does not end the search early.
                If ElemText = SearchName Then
                    If StartLevel = -1000 Then
                        StartLevel = StackC
                        privStack_Add(CurrentTag)
                        StartPos = Position
                    Else
                        privStack_Add(CurrentTag)
                    End If
                ElseIf CurrentTag = SearchTag Then
                    privStack_Add(CurrentTag)
                End If
            ElseIf FoundType = privXmlElem_Enum.eEmpty Then
                ' A self-closing element holds no content, so the search goes on past it.
            ElseIf FoundType = privXmlElem_Enum.eClose AndAlso ElemText = SearchTag Then
                privStack_RemoveLast()
                If StackC = StartLevel Then
                    ReadElement = True
                    ' FoundPos is the position of the "<" of the close tag, so the content ends
                    ' just before "</".
                    Content = Mid(XMLString, StartPos, FoundPos - StartPos)
                    ' Content with no recognised prefix leaves Value unchanged, yet Found is still
                    ' set, so DefaultValue is not used in that case.
                    If IsXMLString Or Not ReadElementType Then
                        Value = Content
                    ElseIf LCase(Left(Content, 5)) = "str: " Then
                        ' Each prefix includes its trailing space, so the text starts one past its
                        ' length, e.g. "str: " is 5 characters and the value starts at 6.
                        Value = XML_Convert_Entities_To_Chars(Mid(Content, 6, Len(Content) - 5))
                    ElseIf LCase(Left(Content, 5)) = "int: " Then
                        Value = Val(Mid(Content, 6, Len(Content) - 5))
                    ElseIf LCase(Left(Content, 7)) = "float: " Then
                        Value = Val(Mid(Content, 8, Len(Content) - 7))
                    ElseIf LCase(Left(Content, 6)) = "bool: " Then
                        Dim BoolText As String = Mid(Content, 7, Len(Content) - 6)
                        If Trim(LCase(BoolText)) = "true" Then
                            Value = True
                        Else
                            Value = False
                        End If
                    End If
                    Found = True
                    Exit Do
                End If
            End If
        Loop While ElemText <> ""

        If Not Found Then
            Value = DefaultValue
        End If
L0:
    End Function

    ''' <summary>
    ''' Empty names are not pushed. The array starts with 21 slots and grows to StackC + 10 when the
    ''' top passes its upper bound.
    ''' </summary>
    Private Sub privStack_Add(ByVal wString As String)
        If wString = "" Then Exit Sub
        StackC += 1
        If StackC > UBound(Stack, 1) Then
            ReDim Preserve Stack(StackC + 10)
        End If
        Stack(StackC) = wString
    End Sub

    Private Function privStack_ReadLast() As String
        Dim Result As String = Nothing
        If StackC >= 0 Then
            Result = Stack(StackC)
        End If
        Return Result
    End Function

    Private Sub privStack_RemoveLast()
        If StackC >= 0 Then
            StackC -= 1
        End If
    End Sub

    ''' <summary>
    ''' For a close tag the "/" is skipped, so ElemText holds the bare name; a trailing "/" marks a
    ''' self-closing tag. Runs of spaces are collapsed so the text compares equal to a normalised
    ''' search name. lastPos is left unchanged when nothing is found.
    ''' </summary>
    Private Function GetNextElem(ByVal StartPos As Integer, ByRef foundType As privXmlElem_Enum, ByRef lastPos As Integer, ByRef foundPos As Integer) As String
        Dim ElemText As String
        Dim OpenPos As Integer = InStr(StartPos, XMLString, "<")
        Dim ClosePos As Integer
        Dim Result As String
        If OpenPos <> 0 Then
            foundPos = OpenPos
            foundType = privXmlElem_Enum.eOpen
            If Mid(XMLString, OpenPos + 1, 1) = "/" Then
                foundType = privXmlElem_Enum.eClose
                OpenPos += 1
            End If
            ClosePos = InStr(OpenPos + 1, XMLString, ">")
            If ClosePos <> 0 Then
                ElemText = Mid(XMLString, OpenPos + 1, ClosePos - OpenPos - 1)
                ElemText = RemoveString_ExtraSpaces(ElemText)
                If Right(ElemText, 1) = "/" Then
                    foundType = privXmlElem_Enum.eEmpty
                End If
                lastPos = ClosePos + 1
                Result = ElemText
            Else
                Result = ""
            End If
        Else
            Result = ""
        End If
        Return Result
    End Function

    Public Property HasMasterTag() As Boolean
        Get
            Return CBool(wHasMasterTag)
        End Get
        Set(ByVal Value As Boolean)
            ' Once the outer element is cut away, changing this flag has no effect, so the change
            ' is refused with a message.
            If masterTagRemoved Then
                MsgBox("UTIL_XMLRead::HasMasterTag (Property)" & vbCrLf & "Can't set property after master tag was removed")
                Exit Property
            End If
            wHasMasterTag = CInt(Value)
        End Set
    End Property

    Public ReadOnly Property MasterTag() As String
        Get
            Dim Result As String = Nothing
            ' SetXMLString must come first; reading the tag also strips it from the stored text if
            ' that has not happened yet.
            If Not XmlString_SetFlag Then
                MsgBox("UTIL_XMLRead::MasterTag" & vbCrLf & "Set XML string first")
            Else
                If Not masterTagRemoved Then
                    privRemoveMasterTag()
                End If
                Result = wMasterTag
            End If
            Return Result
        End Get
    End Property

    Public Sub SetXMLString(ByRef wString As String)
        ' The string can be set only once per instance.
        If XmlString_SetFlag Then
            MsgBox("UTIL_XMLRead::SetXMLString (Property)" & vbCrLf & "Xml string already set")
            Exit Sub
        End If
        XMLString = Replace(wString, vbCr, "")
        XMLString = Replace(XMLString, vbLf, "")
        Dim HeaderStart As Integer = InStr(XMLString, "<?")
        If HeaderStart > 0 Then
            Dim HeaderEnd As Integer = InStr(HeaderStart + 2, XMLString, "?>")
            If HeaderEnd > 0 Then
                Dim Header As String = Mid(XMLString, HeaderStart, HeaderEnd - HeaderStart + 2)
                ' Replace removes every copy of that exact header text, not only the first.
                XMLString = Replace(XMLString, Header, "")
            End If
        End If
        XmlString_SetFlag = True
    End Sub

    ''' <summary>
    ''' Example: "&lt;root a='1'&gt;&lt;x&gt;1&lt;/x&gt;&lt;/root&gt;" stores "root a='1'" as the
    ''' tag and leaves "&lt;x&gt;1&lt;/x&gt;". The text is cut after the first "&gt;" and before the
    ''' last "&lt;/".
    ''' </summary>
    Private Sub privRemoveMasterTag()
        Dim Pos As Integer = InStr(XMLString, "<")
        Dim EndPos As Integer = InStr(Pos + 1, XMLString, ">")
        If Pos > 0 And EndPos > 0 Then
            wMasterTag = Trim(Mid(XMLString, Pos + 1, EndPos - Pos - 1))
        End If
        Pos = InStr(XMLString, ">")
        If Pos > 0 Then
            XMLString = Mid(XMLString, Pos + 1, Len(XMLString) - Pos)
        End If
        Pos = InStrRev(XMLString, "</")
        If Pos > 0 Then
            XMLString = Left(XMLString, Pos - 1)
        End If
        masterTagRemoved = True
    End Sub

    Private Sub Class_Initialize_Renamed()
        ' -1 means the stack is empty; ReadElementType defaults to decoding type prefixes.
        StackC = -1
        ReDim Stack(20)
        ReadElementType = True
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Function XML_Convert_Chars_To_Entities(ByVal wString As String) As String
        Dim Result As String = wString
        ' "&" is replaced first so the "&" of entities added by the later replacements is not
        ' escaped again.
        Result = Replace(Result, "&", "&amp;")
        Result = Replace(Result, "<", "&lt;")
        Result = Replace(Result, ">", "&gt;")
        Result = Replace(Result, "'", "&apos;")
        Result = Replace(Result, """", "&quot;")
        Return Result
    End Function

    Private Function XML_Convert_Entities_To_Chars(ByVal wString As String) As String
        Dim Result As String = wString
        Result = Replace(Result, "&amp;", "&")
        Result = Replace(Result, "&lt;", "<")
        Result = Replace(Result, "&gt;", ">")
        Result = Replace(Result, "&apos;", "'")
        Result = Replace(Result, "&quot;", """")
        Return Result
    End Function

    ''' <summary>
    ''' Returns the text before the first space, e.g. "item id=3" gives "item".
    ''' </summary>
    Private Function XML_Remove_Attribute_From_ElementName(ByRef ElementName As String) As String
        Dim SpacePos As Integer = InStr(ElementName, " ")
        Dim Result As String
        If SpacePos <> 0 Then
            Result = Mid(ElementName, 1, SpacePos - 1)
        Else
            Result = ElementName
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Trims the ends and keeps only the first space of each run; LastWasSpace uses -1 for true.
    ''' </summary>
    Private Function RemoveString_ExtraSpaces(ByVal wString As String) As String
        wString = Trim(wString)
        Dim Character As String
        Dim n As Integer, LastWasSpace As Integer = 0
        Dim Result As String = ""
        For n = 1 To Len(wString)
            Character = Mid(wString, n, 1)
            If Character = " " And LastWasSpace = -1 Then
                Continue For
            End If
            LastWasSpace = 0
            If Character = " " Then
                LastWasSpace = -1
            End If
            Result &= Character
        Next
        Return Result
    End Function

    Private Enum privXmlElem_Enum As Integer
        eOpen = 0
        eClose = 1
        eEmpty = 2
    End Enum

End Class

End Namespace
