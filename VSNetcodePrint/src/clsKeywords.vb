' Loads indentation and connection rules for keywords from an XML file into a table keyed by
' keyword name, and answers lookups for the indenting code. Each entry is a clsKeyword built from
' one Keyword element. isKeyword selects the current entry, and the read-only properties then
' report that entry's fields, so they are valid only after isKeyword has returned True at least
' once.
Option Compare Text
Option Strict On
Option Explicit On

Friend Class clsKeywords
    Private Const COMPONENT_NAME As String = "Keywords"

    ''' <summary>
    ''' Keyed by the Name attribute exactly as loaded; Hashtable uses its default comparer, so
    ''' lookups are case-sensitive even under Option Compare Text.
    ''' </summary>
    Private VBNetKeywords As New Collections.Hashtable
    Private VBNetTwoWordKeywords As New Collections.Hashtable
    ''' <summary>
    ''' Entry chosen by the last successful isKeyword call; a failed call leaves the previous entry
    ''' in place.
    ''' </summary>
    Private m_CurrentKeyword As clsKeyword

    ''' <summary>
    ''' The three connection flags are True only when the matching Connect part in the file was
    ''' exactly 1.
    ''' </summary>
    Public ReadOnly Property ConnectionStart() As Boolean
        Get
            Return m_CurrentKeyword.ConnectionStart
        End Get
    End Property

    Public ReadOnly Property ConnectionMiddle() As Boolean
        Get
            Return m_CurrentKeyword.ConnectionMiddle
        End Get
    End Property

    Public ReadOnly Property ConnectionEnd() As Boolean
        Get
            Return m_CurrentKeyword.ConnectionEnd
        End Get
    End Property

    ''' <summary>
    ''' True when the keyword name contains a space.
    ''' </summary>
    Public ReadOnly Property TwoWordKeyword() As Boolean
        Get
            Return m_CurrentKeyword.TwoWordKeyword
        End Get
    End Property

    ''' <summary>
    ''' Offset added to the running level before the line's level is returned; GetIndentAfter is
    ''' added afterwards for the next line.
    ''' </summary>
    Public ReadOnly Property GetIndentBefore() As Double
        Get
            Return m_CurrentKeyword.IndentBefore
        End Get
    End Property

    Public ReadOnly Property GetIndentAfter() As Double
        Get
            Return m_CurrentKeyword.IndentAfter
        End Get
    End Property

    ''' <summary>
    ''' Returns whether Token is a loaded keyword and, when it is, makes it the current keyword for
    ''' the properties above.
    ''' </summary>
    Public Function isKeyword(ByVal Token As String) As Boolean
        If VBNetKeywords.ContainsKey(Token) Then
            m_CurrentKeyword = DirectCast(VBNetKeywords.Item(Token), clsKeyword)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns False when the file is missing or a system exception escapes, such as a malformed
    ''' document in doc.Load; otherwise True, even when every element was skipped.
    ''' </summary>
    Public Function LoadLanguageKeywords(ByVal Language As Main.enSupportedLanguages) As Boolean
        Dim strProcName As String

        Dim objKeyword As clsKeyword
        Dim doc As New Xml.XmlDocument()
        Dim strFileName As String
        Dim node As Xml.XmlNode
        Dim nodes As Xml.XmlNodeList
        Dim strConnection As String
        Dim strIndent As String
        Dim strConnectionStart As String
        Dim strConnectionMiddle As String
        Dim strConnectionEnd As String
        Dim strIndentBefore As String
        Dim strIndentAfter As String
        Dim strKeywordName As String
        Dim arrSplitArray() As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "LoadLanguageKeywords")

            ' The file is read from the config folder under the add-in path.
            strFileName = getAddinPath() & "/config/CurrentLanguageKeywords.xml"

            If System.IO.File.Exists(strFileName) = True Then
                doc.Load(strFileName)
                Debug.WriteLine(Now() & " XML Start")
                ' Keyword elements are taken from any depth of the document.
                nodes = doc.SelectNodes("//Keyword")

                For Each node In nodes
                    ' An element missing a Name, Indent or Connect attribute throws when its value
                    ' is read; the error is logged and only that element is skipped. A duplicate
                    ' Name makes Add throw too, so the first entry wins, and a second call keeps
                    ' the entries already loaded.
                    Try
                        objKeyword = New clsKeyword()

                        'Load keyword name
                        strKeywordName = Trim(node.Attributes("Name").Value)

                        'Load keyword indention
                        strIndent = Trim(node.Attributes("Indent").Value)

                        'Load keyword connection
                        strConnection = Trim(node.Attributes("Connect").Value)

                        ' Indent holds 'before,after', e.g. '0, 1' gives IndentBefore 0 and
                        ' IndentAfter 1; any other number of parts or a non-numeric part skips the
                        ' element through NextRec without adding it.
                        arrSplitArray = strIndent.Split(CChar(","))
                        If arrSplitArray.Length <> 2 Then
                            Debug.WriteLine("Syntax error in line. Indent field. " & strIndent)
                            GoTo NextRec
                        End If
                        strIndentBefore = Trim(arrSplitArray(0))
                        strIndentAfter = Trim(arrSplitArray(1))
                        If IsNumeric(strIndentBefore) = False Then
                            Debug.WriteLine("Syntax error in line. Indent before is not numeric. " & strIndent)
                            GoTo NextRec
                        End If
                        If IsNumeric(strIndentAfter) = False Then
                            Debug.WriteLine("Syntax error in line. Indent After is not numeric. " & strIndent)
                            GoTo NextRec
                        End If

                        'Set keyword attributes that we have so far
                        With objKeyword
                            .Name = strKeywordName
                            ' CInt rounds numeric text that is not whole, halves to even: '1.5'
                            ' gives 2 and '2.5' gives 2.
                            .IndentBefore = CInt(strIndentBefore)
                            .IndentAfter = CInt(strIndentAfter)
                            .TwoWordKeyword = InStr(strKeywordName, " ") > 0
                        End With

                        ' Connect holds 'start,middle,end', each of which must be numeric.
                        arrSplitArray = strConnection.Split(CChar(","))
                        If arrSplitArray.Length <> 3 Then
                            Debug.WriteLine("Syntax error in line. Connection field. " & strConnection)
                            GoTo NextRec
                        End If
                        strConnectionStart = Trim(arrSplitArray(0))
                        strConnectionMiddle = Trim(arrSplitArray(1))
                        strConnectionEnd = Trim(arrSplitArray(2))

                        If IsNumeric(strConnectionStart) = False Then
                            Debug.WriteLine("Syntax error in line. ConnectionStart is not numeric. " & strConnection)
                            GoTo NextRec
                        End If
                        If IsNumeric(strConnectionMiddle) = False Then
                            Debug.WriteLine("Syntax error in line. ConnectionMiddle is not numeric. " & strConnection)
                            GoTo NextRec
                        End If
                        If IsNumeric(strConnectionEnd) = False Then
                            Debug.WriteLine("Syntax error in line. ConnectionEnd is not numeric. " & strConnection)
                            GoTo NextRec
                        End If

                        With objKeyword
                            .Name = strKeywordName
                            .IndentBefore = CInt(strIndentBefore)
                            .IndentAfter = CInt(strIndentAfter)
                            .TwoWordKeyword = InStr(strKeywordName, " ") > 0
                            ' A flag is True only for the text '1'; other numbers such as '0' or
                            ' '2' pass the numeric check but give False. Example: '1,0,0' sets
                            ' only ConnectionStart.
                            .ConnectionStart = strConnectionStart = "1"
                            .ConnectionMiddle = strConnectionMiddle = "1"
                            .ConnectionEnd = strConnectionEnd = "1"
                        End With

                        VBNetKeywords.Add(strKeywordName, objKeyword)
' Every skipped element jumps here, past the Add.
NextRec:
                    Catch ex As Exception
                        Debug.WriteLine("Keyword not loaded - " & ex.Message)
                    End Try

                Next node
            Else

                ' The user is told and no keywords are loaded.
                MsgBox("Visula Basic .NET keywords file '" & strFileName & "' does not exist. " & _
                    "Reinstalling VSNETcxocePrint may fix the problem")
                Return False

            End If

            Return True

        Catch e As SystemException
            ShowError(e, strProcName)
            Return False
        End Try

    End Function
    Public Sub New()

    End Sub
End Class

''' <summary>
''' One keyword's settings as read from the file; LoadLanguageKeywords fills the fields and
''' clsKeywords exposes them for the current entry.
''' </summary>
Friend Class clsKeyword

    Public Name As String
    Public IndentBefore As Integer
    Public IndentAfter As Integer
    Public TwoWordKeyword As Boolean
    Public ConnectionStart As Boolean
    Public ConnectionMiddle As Boolean
    Public ConnectionEnd As Boolean

    Public Sub New()
    End Sub
End Class
