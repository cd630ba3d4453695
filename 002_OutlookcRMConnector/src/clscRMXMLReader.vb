' Loads a text file of nested tags into an in-memory tree and answers lookups by
' backslash-separated paths. CreateDOM puts an optional header ending at a "<!-- DATA -->" line
' into DTD and decodes several entities. It then hands the rest to ParseData, which recurses once
' per opened tag and builds DOMNode containers and NodeItem leaves under a root named "Root". The
' recursive calls share the ReadPosition field to tell each caller how far a child has read. Item
' and GetNode walk the finished tree, and their failures are logged and stored in LastError
' instead of thrown.
Option Explicit On

Imports System.IO
Imports System.Text.RegularExpressions

Public Class clscRMXMLReader
    Private strFilePath As String = String.Empty
    Private Depth As Integer = 0
    ''' <summary>
    ''' Offset just past the last tag consumed, within the Data string of the running ParseData
    ''' call; on return it is shifted into the caller's string.
    ''' </summary>
    Private ReadPosition As Integer = 0
    ''' <summary>
    ''' Only the Catch blocks assign this, so an old message survives later successful calls.
    ''' </summary>
    Public LastError As String = String.Empty
    Public DTD As String = String.Empty

    Enum ENTRYTYPE
        Node = 0
        Item = 1
    End Enum

    Public Class DOMNode
        Public Depth As Integer = 0
        Public Parent As DOMNode = Nothing
        Public Name As String = "(unnamed)"
        ''' <summary>
        ''' Holds DOMNode and NodeItem objects in document order; lookups read Name late-bound, so
        ''' both types need that member.
        ''' </summary>
        Public Childs As New Collection

        ReadOnly Property EntryType() As ENTRYTYPE
            Get
                Return ENTRYTYPE.Node
            End Get
        End Property
    End Class

    Public Class NodeItem
        Public Depth As Integer = 0
        Public Parent As DOMNode = Nothing
        Public Name As String = "(unnamed)"
        Public Value As Object = New Object

        Public Overrides Function ToString() As String
            Return Name
        End Function

        ReadOnly Property EntryType() As ENTRYTYPE
            Get
                Return ENTRYTYPE.Item
            End Get
        End Property
    End Class

    Public DOM As DOMNode = Nothing

    Public Sub New(ByVal FilePath As String)
        'open the specified file at <FilePath>
        Dim RawData As String = String.Empty

        strFilePath = FilePath
        Try
            RawData = My.Computer.FileSystem.ReadAllText(FilePath)
            If RawData.Length > 0 Then CreateDOM(RawData)
        Catch ex As Exception
            LastError = ex.Message
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Sub

    ReadOnly Property FilePath() As String
        Get
            Return strFilePath
        End Get
    End Property

    ''' <summary>
    ''' Walks a path such as "Root\Settings\Server" case-insensitively: the first part must equal
    ''' the root's name, and each later part takes the first child with that name until the last
    ''' part, whose item value is returned. A missing part gives an empty string. So does a Nothing
    ''' DOM, an item in mid-path or a node at the end, the last three through the Catch.
    ''' </summary>
    Default ReadOnly Property Item(ByVal XMLPath As String) As String
        Get
            Dim objItem As Object
            Dim loopItem As Integer
            Dim Result As String = String.Empty
            Dim bStep As Boolean = False
            Dim nav As DOMNode = DOM
            Dim XMLPathItems() As String

            If XMLPath.Trim.Length > 0 Then
                XMLPathItems = XMLPath.ToLower.Split("\"c)

                Try
                    If nav.Name.ToLower = XMLPathItems(XMLPathItems.GetLowerBound(0)) Then
                        For loopItem = XMLPathItems.GetLowerBound(0) + 1 To XMLPathItems.GetUpperBound(0)
                            bStep = False
                            For Each objItem In nav.Childs
                                If objItem.Name.ToString.ToLower = XMLPathItems(loopItem) Then
                                    bStep = True
                                    If loopItem = XMLPathItems.GetUpperBound(0) Then
                                        Result = CType(objItem.Value, String)
                                        Exit For
                                    Else
                                        nav = CType(objItem, DOMNode)
                                        Exit For
                                    End If
                                End If
                            Next

                            If Result.Length > 0 Then Exit For
                            ' A part with no matching child abandons the walk, leaving Result
                            ' empty.
                            If Not bStep Then Exit For
                        Next
                    End If
                Catch ex As Exception
                    LastError = ex.Message
                    objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End Try
            End If
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' Same walk as Item, but it returns the node reached by the last part. A path naming only the
    ''' root returns Nothing, because the loop never runs; a last part naming an item fails the cast
    ''' and also returns Nothing.
    ''' </summary>
    ReadOnly Property GetNode(ByVal XMLPath As String) As DOMNode
        Get
            Dim objItem As Object
            Dim loopItem As Integer
            Dim nav As DOMNode = DOM
            Dim bFound As Boolean = False
            Dim bStep As Boolean = False
            Dim XMLPathItems() As String

            If XMLPath.Trim.Length > 0 Then
                XMLPathItems = XMLPath.ToLower.Split("\"c)

                Try
                    If nav.Name.ToLower = XMLPathItems(XMLPathItems.GetLowerBound(0)) Then
                        For loopItem = XMLPathItems.GetLowerBound(0) + 1 To XMLPathItems.GetUpperBound(0)
                            bStep = False
                            For Each objItem In nav.Childs
                                If objItem.Name.ToString.ToLower = XMLPathItems(loopItem) Then
                                    bStep = True
                                    nav = CType(objItem, DOMNode)
                                    If loopItem = XMLPathItems.GetUpperBound(0) Then
                                        bFound = True
                                        Exit For
                                    Else
                                        Exit For
                                    End If
                                End If
                            Next

                            If bFound Then Exit For
                            If Not bStep Then Exit For
                        Next
                    End If
                Catch ex As Exception
                    LastError = ex.Message
                    objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End Try
            End If
            Return CType(IIf(bFound, nav, Nothing), DOMNode)
        End Get
    End Property

    Private Sub CreateDOM(ByVal Data As String)
        Dim PosDataMark As Integer 'Position of "<!-- DATA -->" in <Data> string

        ' This name is why every lookup path must start with "Root".
        DOM = New DOMNode
        DOM.Name = "Root"
        ' The marker is searched together with CRLF, so a marker line ending in a bare LF is
        ' missed and the header is parsed as data.
        PosDataMark = Data.IndexOf("<!-- DATA -->" & vbCrLf)
        ' A marker at position 0 also splits the text. Example: a marker at 40 gives DTD
        ' the first 53 characters, and data starts at 55, after the 13-character marker and
        ' the CRLF.
        If PosDataMark >= 0 Then
            DTD = Data.Substring(0, PosDataMark + 13)
            Data = Data.Substring(PosDataMark + 13 + 2)
        End If

        ' &lt;, &gt;, &quot; and &amp; stay encoded here and are decoded per name and value,
        ' &amp; last, so the tag pattern can't take them for tag brackets or quotes.
        Data = Data.Replace("&apos;", "'")
        ' These entities cannot form tag brackets or quotes, so they become characters before
        ' parsing; &shy; is dropped.
        Data = Data.Replace("&nbsp;", " ")
        Data = Data.Replace("&laquo;", "«")
        Data = Data.Replace("&raquo;", "»")
        Data = Data.Replace("&para;", vbCrLf)
        Data = Data.Replace("&shy;", "")
        Data = Data.Replace("&sect;", "§")
        Data = Data.Replace("&curren;", "€")
        Data = Data.Replace("&cent;", "¢")
        Data = Data.Replace("&micro;", "µ")

        ParseData(Data, DOM)
    End Sub

    ''' <summary>
    ''' Parses one level: an opening tag other than item adds a child node and recurses into the
    ''' text after it; "&lt;/item&gt;" closes a leaf; any other closing tag ends this level,
    ''' whatever its name. Example: for &lt;a&gt;&lt;item name="x"&gt;1&lt;/item&gt;&lt;/a&gt; the
    ''' root reads &lt;a&gt; (offset 3) and recurses. There the item opener ends at 15,
    ''' "&lt;/item&gt;" at 16 gives value "1", and "&lt;/a&gt;" sets 27. Adding DeltaReadPos 3
    ''' returns 30, so the root skips every later match.
    ''' </summary>
    Private Sub ParseData(ByRef Data As String, ByRef CurrentNode As DOMNode)
        Dim m As Match
        Dim regex As String = "<.*?>"
        Dim TagName As String = String.Empty
        Dim NameAttrib As String = String.Empty
        Dim RegEx_Obj As Regex = New Regex(regex)
        ' How far the caller had read, which is where this call's Data starts inside the caller's
        ' Data.
        Dim DeltaReadPos As Integer = ReadPosition

        ReadPosition = 0
        ' Matches are found over the whole string at once; those a recursive call already consumed
        ' fail the index test below.
        For Each m In RegEx_Obj.Matches(Data)
            If m.Success AndAlso m.Index >= ReadPosition Then
                TagName = m.Value
                ' Cleared only on opening tags, so "</item>" still sees the name from its own
                ' opener.
                If Not m.Value.StartsWith("</") Then NameAttrib = String.Empty
                GetTagElements(TagName, NameAttrib)
                If Not m.Value.StartsWith("</") Then
                    ' An item opener only marks where the value text begins; the leaf is built at
                    ' "</item>".
                    If m.Value.StartsWith("<item ") Or m.Value = "<item>" Then
                        ReadPosition = m.Index + m.Length
                        Continue For
                    End If

                    Dim NewNode As New DOMNode
                    With NewNode
                        .Parent = CurrentNode
                        .Depth = CurrentNode.Depth + 1
                        ' A name attribute wins over the tag name, so <node name="Contacts">
                        ' becomes "Contacts".
                        If NameAttrib.Length > 0 Then .Name = Unescape(NameAttrib) Else If TagName.Length > 0 Then .Name = Unescape(TagName)
                    End With
                    CurrentNode.Childs.Add(NewNode)
                    ReadPosition = m.Index + m.Length
                    ' On return, ReadPosition points just past the child's closing tag in this
                    ' call's Data.
                    ParseData(Data.Substring(ReadPosition), NewNode)
                Else
                    If m.Value = "</item>" Then
                        Dim NewItem As New NodeItem
                        With NewItem
                            .Parent = CurrentNode
                            .Depth = CurrentNode.Depth + 1
                            ' The value is the raw text between the end of the item opener and
                            ' "</item>".
                            .Value = Unescape(Data.Substring(ReadPosition, m.Index - ReadPosition))
                            If NameAttrib.Length > 0 Then .Name = Unescape(NameAttrib)
                        End With
                        CurrentNode.Childs.Add(NewItem)
                        ReadPosition = m.Index + m.Length
                    Else
                        'returning at end of current node
                        ReadPosition = m.Index + m.Length
                        Exit For
                    End If
                End If
            End If
        Next
        ReadPosition += DeltaReadPos
    End Sub

    ''' <summary>Decodes the entities that ParseData leaves encoded; &amp; last, so "&amp;lt;" stays "&lt;".</summary>
    Private Shared Function Unescape(ByVal Text As String) As String
        Return Text.Replace("&lt;", "<").Replace("&gt;", ">").Replace("&quot;", """").Replace("&amp;", "&")
    End Function

    ''' <summary>
    ''' Rewrites TagName to the bare tag name and sets NameAttrib from a name attribute;
    ''' "&lt;/item&gt;" matches neither pattern and leaves both unchanged.
    ''' </summary>
    Private Sub GetTagElements(ByRef TagName As String, ByRef NameAttrib As String)
        ' The first alternative captures the word after "<"; the second captures a whitespace-led
        ' attribute with a double-quoted value.
        Dim regex As String = "<(\w+)|(\s(\w*="".*?""))"
        Dim s As String = TagName
        Dim m As Match
        Dim RegEx_Obj As Regex = New Regex(regex)

        If s.Length > 0 Then
            For Each m In RegEx_Obj.Matches(s)
                If m.Value.Trim.Length > 0 Then
                    ' Only an attribute led by a space and spelled name= counts; its quotes are
                    ' stripped, so name="Server" gives Server.
                    If m.Value.StartsWith("<") Then TagName = m.Value.Substring(1).Trim() Else If m.Value.StartsWith(" name=") Then NameAttrib = m.Value.Substring(m.Value.IndexOf("=") + 1).Replace("""", "").Trim
                End If
            Next
        Else
            TagName = ""
        End If
    End Sub
End Class
