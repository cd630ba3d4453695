' Loads application XML files through clscRMXMLReader into public fields: clscRM_cRMFile holds a
' project file and clscRM_ETPFile an export template. Each constructor stores the path and builds
' a reader on it. Nodes are read by backslash-separated paths only when the reader produced a DOM;
' otherwise every field keeps its default. Repeated child nodes are gathered into arrays grown by
' one element at a time, with a counter kept equal to the array length.
Option Explicit On

Imports System.Text

#Region "Class clscRM_cRMFile"

Public Class clscRM_cRMFile
    Private objReader As clscRMXMLReader
    Private strFilePath As String = String.Empty
    Public LastError As String = String.Empty

    Public FileVersion As String = String.Empty
    Public ID As String = String.Empty
    Public DBName As String = String.Empty
    Public Name As String = String.Empty
    Public Description As String = String.Empty
    Public CallReceiverView As String = String.Empty
    Public CallReceiverView2 As String = String.Empty
    Public ExportCodeDescriptions As Boolean = False
    Public DMSSystem As Integer = 0
    Public UrlInfoCenter As String = String.Empty
    Public ViewNames() As String = Nothing
    Public ViewCount As Integer = 0

    ''' <summary>
    ''' FilePath must contain a backslash, because sPath is the text before the last one; without
    ''' one, Substring gets a length of -1 and the constructor throws, which ProjectInfo catches.
    ''' </summary>
    Sub New(ByVal FilePath As String)
        Dim objViews As clscRMXMLReader.DOMNode
        Dim objView As clscRMXMLReader.DOMNode
        Dim vbItem As Object = Nothing
        Dim sPath As String = String.Empty
        Dim sViewName As String

        strFilePath = FilePath
        sPath = strFilePath.Substring(0, strFilePath.LastIndexOf("\"))

        objReader = New clscRMXMLReader(FilePath)
        If Not objReader.DOM Is Nothing Then
            With objReader
                FileVersion = .Item("root\profile\list\fileversion")
                ID = .Item("root\profile\list\id")
                Name = .Item("root\profile\list\name")
                DBName = .Item("root\profile\list\dbname")
                Description = .Item("root\profile\list\description")
                CallReceiverView = .Item("root\profile\list\callreceiverview")
                CallReceiverView2 = .Item("root\profile\list\callreceiverview2")
                ' Flags and numbers go through Val, so a missing or non-numeric value reads as 0,
                ' and "1" becomes True or 1.
                ExportCodeDescriptions = CBool(Val(.Item("root\profile\list\exportcodedescriptions")))
                DMSSystem = CInt(Val(.Item("root\profile\list\dmssystem")))
                ' Resolves UrlInfoCenter relative to the project file's folder the same way
                ' ProjectQuickInfo does; here only the « and » markers are removed beforehand.
                UrlInfoCenter = .Item("root\profile\list\UrlInfoCenter").Replace("«", "").Replace("»", "")
                If UrlInfoCenter.StartsWith("cRM.Project.Path") Then
                    UrlInfoCenter = sPath & UrlInfoCenter.Substring(16).Replace("+", "").Trim.Replace(Chr(34), "")
                ElseIf UrlInfoCenter.StartsWith("cRM.Application.Path") Then
                    UrlInfoCenter = sPath & UrlInfoCenter.Substring(20).Replace("+", "").Trim.Replace(Chr(34), "")
                End If

                ' Each view element adds every non-empty name child to ViewNames in file order;
                ' ViewNames stays Nothing and ViewCount 0 when the views node is absent or holds
                ' no named view.
                objViews = .GetNode("root\profile\list\views")
                If Not objViews Is Nothing Then
                For Each objView In objViews.Childs
                    If objView.Name.ToLower = "view" Then
                        ' vbItem is typed Object, so Name and Value are resolved by late binding.
                        For Each vbItem In objView.Childs
                            If vbItem.Name.ToLower = "name" Then
                                sViewName = vbItem.Value

                                If sViewName.Length > 0 Then
                                    If ViewCount = 0 Then
                                        ReDim ViewNames(ViewCount)
                                    Else
                                        ReDim Preserve ViewNames(ViewCount)
                                    End If

                                    ViewNames(ViewCount) = sViewName
                                    ViewCount += 1
                                End If
                            End If
                        Next vbItem
                        DisposeObject(vbItem)
                    End If
                Next objView
                End If
            End With
        End If
    End Sub

    Public ReadOnly Property FilePath() As String
        Get
            Return strFilePath
        End Get
    End Property

End Class

Public Class clscRM_ETPFile
    Private objReader As clscRMXMLReader
    Private strFilePath As String = String.Empty
    Public LastError As String = String.Empty

    ' Template parameter
    Public Name As String = String.Empty
    Public ExportPath As String = String.Empty
    Public Format As String = String.Empty
    Public DateFormat As String = String.Empty
    Public AskFileName As Boolean = False
    Public WithHeader As Boolean = False
    Public Editable As Boolean = False
    Public Braces As String = String.Empty
    Public TextEncoding As System.Text.Encoding
    Public ColumnSeparator As String = String.Empty
    Public DateSeparator As String = String.Empty
    Public LineSeparator As String = String.Empty
    Public DecimalSeparator As String = String.Empty

    ' Columns & EventScript
    Public Columns() As clsColumn
    ''' <summary>
    ''' Equals the length of Columns, or 0 while Columns is Nothing.
    ''' </summary>
    Public ColumnCount As Integer = 0

    Public Class clsColumn
        Public Name As String = String.Empty
        Public Formula As String = String.Empty
    End Class

    Sub New(ByVal FilePath As String)
        Dim objAssignments As clscRMXMLReader.DOMNode
        Dim objAssignment As clscRMXMLReader.DOMNode
        Dim objItem As clscRMXMLReader.NodeItem
        Dim sCharset As String

        strFilePath = FilePath
        objReader = New clscRMXMLReader(FilePath)

        If Not objReader.DOM Is Nothing Then
            With objReader
                ' General information
                Me.Name = .Item("root\profile\template\description")

                ' Parameter
                Me.ExportPath = .Item("root\profile\template\parameters\filename")
                Me.Format = .Item("root\profile\template\format")
                Me.AskFileName = CBool(Val(.Item("root\profile\template\parameters\askfilename")))
                Me.WithHeader = CBool(Val(.Item("root\profile\template\parameters\headerline")))
                Me.Editable = CBool(Val(.Item("root\profile\template\parameters\modifyable")))
                Me.Braces = .Item("root\profile\template\parameters\braces")
                ' "unicode" maps to UTF-16 little-endian and "html" to UTF-8, and any other or
                ' missing charset falls back to Encoding.Default.
                sCharset = .Item("root\profile\template\parameters\charset").ToLower
                Select Case sCharset
                    Case "unicode" : Me.TextEncoding = System.Text.Encoding.Unicode
                    Case "ascii" : Me.TextEncoding = System.Text.Encoding.ASCII
                    Case "html" : Me.TextEncoding = System.Text.Encoding.UTF8
                    Case Else : Me.TextEncoding = System.Text.Encoding.Default
                End Select
                Me.ColumnSeparator = .Item("root\profile\template\parameters\colsep")
                Me.DateSeparator = .Item("root\profile\template\parameters\datesep")
                ' The template writes line breaks as {CR} and {LF} markers, so "{CR}{LF}" becomes
                ' a carriage return followed by a line feed.
                Me.LineSeparator = .Item("root\profile\template\parameters\linesep").Replace("{CR}", vbCr).Replace("{LF}", vbLf)
                Me.DecimalSeparator = .Item("root\profile\template\parameters\decsep")

                ' Codes 0 to 5 pick a pattern, for example 1 gives "dd.MM.yyyy"; a missing or
                ' non-numeric value reads as 0 and gives "MM.dd.yyyy", while any other number
                ' leaves DateFormat empty.
                Select Case CDbl(Val(.Item("root\profile\template\parameters\dateformat")))
                    Case 0 : Me.DateFormat = "MM.dd.yyyy"
                    Case 1 : Me.DateFormat = "dd.MM.yyyy"
                    Case 2 : Me.DateFormat = "yyyy.MM.dd"
                    Case 3 : Me.DateFormat = "M.d.yy"
                    Case 4 : Me.DateFormat = "d.M.yy"
                    Case 5 : Me.DateFormat = "yy.M.d"
                End Select

                ' Feldzuordnungen
                objAssignments = .GetNode("root\profile\template\assignment")
                If Not objAssignments Is Nothing Then
                    ' Only column elements with both a non-empty name and a non-empty formula are
                    ' added, in file order; Columns stays Nothing when none qualify.
                    For Each objAssignment In objAssignments.Childs
                        If objAssignment.Name.ToLower = "column" Then
                            Dim objColumn As New clsColumn

                            For Each objItem In objAssignment.Childs
                                Select Case objItem.Name.ToLower
                                    Case "name" : objColumn.Name = objItem.Value
                                    Case "formula" : objColumn.Formula = objItem.Value
                                End Select
                            Next

                            If objColumn.Name.Length > 0 And objColumn.Formula.Length > 0 Then
                                If Me.ColumnCount = 0 Then
                                    ReDim Me.Columns(0)
                                Else
                                    ReDim Preserve Me.Columns(Me.ColumnCount)
                                End If
                                Me.Columns(Me.ColumnCount) = objColumn
                                Me.ColumnCount += 1
                            End If
                        End If

                    Next
                Else
                    ' The reader's LastError is copied only when the assignment node is missing.
                    LastError = .LastError
                End If
            End With
        End If
    End Sub

    Public ReadOnly Property FilePath() As String
        Get
            Return strFilePath
        End Get
    End Property
End Class

Public Class clscRM_VLCFile
    Private objReader As clscRMXMLReader
    Private strFilePath As String = String.Empty
    Public LastError As String = String.Empty


    Public Name As String = String.Empty

    Sub New(ByVal FilePath As String)

        LastError = "Baustelle: clscRM_VLCFile"
        strFilePath = FilePath

        objReader = New clscRMXMLReader(FilePath)

        If Not objReader.DOM Is Nothing Then

        End If

    End Sub

    Public ReadOnly Property FilePath() As String
        Get
            Return strFilePath
        End Get
    End Property


End Class
#End Region
