' Tracks the block structure of printed Visual Basic source and draws connector lines beside it.
' For each statement, AnalyseVBStatementForConnections pushes a clsConnection onto a fixed stack.
' Each entry records where the printer pen stood when an opening, middle or closing keyword was
' printed, so analysis must run while the pen is at that keyword. DrawConnections walks the stack
' from the bottom, drawing a tick at each keyword and a vertical line from every opening keyword
' down to the current print line; closing keywords pop back through their opener via Unstack.
' AdjustCoordinates moves open entries to the top margin for a new page, and UnstackAll empties
' everything.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions

Friend Class clsDrawConnections

	Private Const COMPONENT_NAME As String = "clsDrawConnections"

    ''' <summary>
    ''' Fixed capacity of 201 entries (indices 0 to 200); m_TOS indexes the top entry and is -1 when
    ''' the stack is empty.
    ''' </summary>
    Private m_ConnectionStack(200) As clsConnection
	Private m_TOS As Integer
    ''' <summary>
    ''' Set when a Property was pushed: when its next statement is no Get or Set, it is auto-implemented and
    ''' has no End Property. Members declared inside an Interface have no End either.
    ''' </summary>
    Private m_PropertyOpened As Boolean
    ''' <summary>
    ''' True between an Interface declaration and End Interface; while set, declarations found by
    ''' the regex open no connection.
    ''' </summary>
    Private m_InInterface As Boolean

	'------------------------------------------------------------------------
	' Purpose: Initialise the object
	'------------------------------------------------------------------------
    Public Sub New()
        ' -1 marks an empty stack, which every method tests before indexing.
        m_TOS = -1
    End Sub

	'------------------------------------------------------------------------
	' Purpose: Return the current indentation represented by the connection
    '           control structures.  When wrapping, we apply this much
    '           indentation to the continued lines
	'------------------------------------------------------------------------
    Public ReadOnly Property getCurrentIndentation() As Double
        Get
            ' With nothing open, wrapped lines get no extra indentation; otherwise the innermost
            ' open structure's Indentation applies.
            If m_TOS = -1 Then
                getCurrentIndentation = 0
            Else
                getCurrentIndentation = m_ConnectionStack(m_TOS).Indentation
            End If
        End Get
    End Property

    ''' <summary>
    ''' Moves every open entry's yPos to the top margin and marks it Continued, so DrawConnections
    ''' draws still-open blocks from the top of the page and skips the ticks whose keywords are not
    ''' on it.
    ''' </summary>
    Public Sub AdjustCoordinates()
        Dim ctr As Integer
        Dim szFn As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "Initialise")

            If m_TOS = -1 Then
                Exit Sub
            End If

            For ctr = m_TOS To 0 Step -1
                With m_ConnectionStack(ctr)
                    .yPos = g_vsPrinter.MarginTop
                    .Continued = True
                End With
            Next ctr

        Catch l_ex As System.Exception
            ShowError(l_ex, szFn)
        End Try
    End Sub
    '------------------------------------------------------------------------
    Public Sub AnalyseVBStatementForConnections(ByVal SourceLine As String, ByVal Tokens() As String)
        Dim szFn As String
        Dim lc, lp, lc1, lpos As Integer
        Dim lt As String
        Dim lf As Object
        Dim l_statements() As String
        Dim l_statementCount As Integer
        Dim l_multipleStatements As Boolean
        Dim l_sourceSegment As String
        Dim objMatch As Match
        Dim objMatches As MatchCollection
        Dim szExpression As String
        Dim objGroup As Group
        Dim szValue As String
        Dim l_seqFound As Boolean
        Dim l_separatorFound As Boolean
        Dim justProcessed As Boolean

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "AnalyseVBStatementForConnections")

            'Analyse the SOURCE line passed to us and extract the appropriate keywords
            'and create a connection for each
            lp = 0
            ' Each pass of the ProcessStatement loop handles one colon-separated statement: a
            ' declaration found by the regex opens a start connection, otherwise the first
            ' non-blank token is classified through g_objKeywords. lp is the token cursor and
            ' carries over between passes.
            l_statementCount = 0
            l_multipleStatements = False

            l_statements = Split(SourceLine, ":")
            If InStr(SourceLine, ":") > 0 Then
                l_multipleStatements = True
            End If

ProcessStatement:
            justProcessed = False
            l_sourceSegment = Trim(l_statements(l_statementCount))

            ' Checked on the statement after a Property push; the pattern allows access modifiers
            ' before Get or Set.
            If m_PropertyOpened Then
                m_PropertyOpened = False
                If Not Regex.IsMatch(l_sourceSegment, "^((Private|Protected|Friend|Public)\s+)*(Get|Set)\b", RegexOptions.IgnoreCase) Then PopKeyword()
            End If
            If Regex.IsMatch(l_sourceSegment, "^\s*([A-Z0-9<>(). ])*Interface [A-Z]", RegexOptions.IgnoreCase) Then m_InInterface = True
            If Main.StartsWith(l_sourceSegment, "End Interface") Then m_InInterface = False

            ' Group 2 captures the declaring keyword. Requiring a name after it keeps 'End Sub' or
            ' 'Exit Function' from matching, while the leading class admits modifiers and
            ' attributes: '<Obsolete()> Public Sub Run' pushes 'Sub'.
            szExpression = "(?im)^\s*([A-Z0-9<>(). ])*(Sub|Function|Class|Module|Enum|Property|Structure) [A-Z]\w*"
            objMatches = Regex.Matches(l_sourceSegment, szExpression, RegexOptions.IgnoreCase)

            ' look for inline declarations
            For Each objMatch In objMatches
                If objMatch.Groups.Count > 1 Then
                    objGroup = objMatch.Groups(0)
                    szValue = objGroup.Value
                    ' Declare, Delegate, MustOverride and interface member lines have no closing
                    ' End, so they must not open a connection.
                    If (InStr(szValue, "Declare ") = 0) And _
                       (InStr(szValue, "Delegate Sub") = 0) And _
                       (InStr(szValue, "Delegate Function") = 0) And _
                       (InStr(szValue, "MustOverride ") = 0) And Not m_InInterface Then
                        objGroup = objMatch.Groups(2)
                        PushKeyword((objGroup.Value), True, False, False)
                        ' Option Compare Text makes this comparison case-insensitive; the flag
                        ' lets the next statement decide whether the Property stays open.
                        m_PropertyOpened = (objGroup.Value = "Property")
                        ' Once a declaration is pushed, the token path below is skipped, so the
                        ' statement is not pushed a second time.
                        justProcessed = True
                    End If
                End If
            Next

            If Not justProcessed Then
                ' Skip blank tokens from the cursor; lt becomes the statement's first real token.
                For lp = lp To UBound(Tokens)
                    If Trim(Tokens(lp)) <> "" Then
                        Exit For
                    End If
                Next lp

                lt = Tokens(lp)

                'Go and add the object and keyword to the connection array
                'and get the index of the inserted element.

                l_seqFound = True

                ' if it is a keyword we push it
                If g_objKeywords.isKeyword(lt) Then
                    l_seqFound = False
                    ' Only If needs its own rule: the single-line form closes on the same line and
                    ' must not open a connection.
                    Select Case lt
                        Case "If"
                            lc = 1
                            lf = l_sourceSegment
                            If Left(lf, 3) = "If " Or Left(lf, 4) = "#If " Then
                                ' Quoted text and any trailing comment are cut from lf so that a
                                ' 'Then' inside them is not seen. Each pass removes from an
                                ' opening quote through its closing quote; an unclosed quote
                                ' removes the rest of the line.
                                lpos = InStr(1, lf, Chr(34))
                                While lpos <> 0
                                    lc1 = InStr((lpos + 1), lf, Chr(34))
                                    If lc1 = 0 Then
                                        lc1 = Len(lf)
                                    End If

                                    lf = Left(lf, lpos - 1) & Mid(lf, lc1 + 1)
                                    lpos = InStr(1, lf, Chr(34))
                                End While

                                lpos = InStr(1, lf, "'")
                                If lpos > 0 Then
                                    lf = Left(lf, lpos - 1)
                                End If

                                ' Padding lets ' Then ' match when Then ends the statement. 'If a
                                ' Then' becomes ' If a Then ', only a space follows, so lc stays 1
                                ' and If is pushed; 'If a Then b = 1' leaves 'b = 1' after Then,
                                ' so lc becomes 0.
                                lf = " " & lf & " "

                                lpos = InStr(1, lf, " Then ")
                                If lpos > 0 Then
                                    If Trim(Mid(lf, lpos + 5)) <> "" Then
                                        lc = 0
                                    End If
                                End If
                            End If

                            If lc = 1 Then
                                PushKeyword((lt), True, False, False)
                            End If

                        ' Other keywords are pushed with exactly one role, read from g_objKeywords
                        ' after isKeyword; a keyword with none of the three flags is not pushed.
                        Case Else
                            If (g_objKeywords.ConnectionStart) Then
                                PushKeyword((lt), True, False, False)
                            ElseIf (g_objKeywords.ConnectionMiddle) Then
                                PushKeyword((lt), False, True, False)
                            ElseIf (g_objKeywords.ConnectionEnd) Then
                                PushKeyword((lt), False, False, True)
                            End If
                    End Select
                End If
            End If

            ' move on to the next statement on the same line
            If l_multipleStatements Then
                ' Move the token cursor just past the next ':' token and analyse the following
                ' segment; when no separator token remains, the line is finished.
                l_separatorFound = False
                For lp = lp To UBound(Tokens)
                    If Tokens(lp) = ":" Then
                        l_separatorFound = True
                        l_statementCount = l_statementCount + 1
                        lp = lp + 1
                        Exit For
                    End If
                Next lp

                If l_separatorFound Then
                    GoTo ProcessStatement
                End If
            End If

        Catch l_ex As System.Exception
            ShowError(l_ex, szFn)
        End Try
    End Sub
    ''' <summary>
    ''' Draws from the bottom of the stack up, outer blocks before inner ones. X sits Width left of
    ''' where the keyword was printed, Y at its mid-line: for a text height of 240 and yPos 1000, Y
    ''' = 1000 + 120 + 20 = 1140. Every opening keyword gets a vertical line from Y down to
    ''' mid-height of the printer's current line.
    ''' </summary>
    Public Sub DrawConnections()
        Dim szFn As String
        Dim Index As Integer
        Dim ThisConn As clsConnection
        Dim Height As Double
        Dim Width As Double
        Dim curX, curY, X, Y As Double
        Dim LineNumberFont As clsFont
        Dim KeywordFont As clsFont

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "Initialise")

            LineNumberFont = g_objOptions.Fonts("LineNumber")
            KeywordFont = g_objOptions.Fonts("Keyword")

            'Begin by drawing all the connections - the connector array contains the X & Y co-ords of each connector
            'and the order in which the connectors appear.

            LineNumberFont = g_objOptions.Fonts("LineNumber")
            KeywordFont = g_objOptions.Fonts("Keyword")

            With g_vsPrinter
                .GetMargins()
                .FontSize = KeywordFont.Size
                .FontName = KeywordFont.Name

                ' Line thickness is scaled by 15 for the pen width; without colour printing the
                ' lines are gray.
                .PenWidth = CInt(g_objOptions.Lines.Thickness) * 15

                If g_objOptions.ColorPrinting Then
                    .PenColor = g_objOptions.Lines.color
                Else
                    .PenColor = System.Drawing.Color.Gray
                End If

                Height = .TextHeight("Ag")
                ' Tick length: three quarters of the width of 'W' in the keyword font.
                Width = .TextWidth("W") * 3 / 4

                ' The For limit is read once at loop entry, so the check below is what stops the
                ' walk after Unstack has shrunk m_TOS.
                For Index = 0 To m_TOS
                    ' A Case's Unstack may have popped the entries above it.
                    If Index > m_TOS Then Exit For
                    ThisConn = m_ConnectionStack(Index)
                    If ThisConn.isStartKeyword Then
                        X = .X1 + ThisConn.xPos - Width
                        Y = ThisConn.yPos + Height / 2 + 20

                        curX = X + Width
                        curY = Y
                        ' dont redraw those haning off the page
                        If Not ThisConn.Continued Then
                            .DrawLine(X, Y, curX, curY)
                        End If

                        curX = X
                        ' The vertical line ends at the middle of the printer's current line,
                        ' however far below the keyword that is.
                        curY = .CurrentY + (Height / 2) + 20

                        'Draw the line between items
                        .DrawLine(X, Y, curX, curY)
                        ' Case-insensitive under Option Compare Text. Unstack pops only when the
                        ' top entry is an end keyword or a Case, clearing back through the nearest
                        ' start entry.
                        If (ThisConn.Keyword = "Case") Then
                            Unstack()
                        End If
                    ElseIf (ThisConn.isMiddleKeyword) Then
                        X = .X1 + ThisConn.xPos - Width
                        Y = ThisConn.yPos + Height / 2 + 20

                        curX = X + Width
                        curY = Y
                        ' dont redraw those haning off the page
                        If Not ThisConn.Continued Then
                            .DrawLine(X, Y, curX, curY)
                        End If
                    ElseIf ThisConn.isEndKeyword Then
                        X = .X1 + ThisConn.xPos - Width
                        Y = ThisConn.yPos + Height / 2 + 20

                        curX = X + Width
                        curY = Y
                        'Draw the line to the end of the source line

                        .DrawLine(X, Y, curX, curY)
                        ' Pops back through the nearest start entry, so the closed block is no
                        ' longer drawn.
                        Unstack()
                    End If
                Next Index
            End With

            KeywordFont = Nothing
            LineNumberFont = Nothing
        Catch l_ex As System.Exception
            ShowError(l_ex, szFn)
        End Try
    End Sub

    '------------------------------------------------------------------------
    Public Sub Unstack()
        Dim szFn As String
        Dim bFound As Boolean
        Dim ctr As Integer

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "Initialise")

            If m_TOS = -1 Then Exit Sub

            ' if the last keyword was an end keyword then this will be an end so we must
            ' unstack until after the first start keyword
            If (m_ConnectionStack(m_TOS).isEndKeyword) Or _
                (m_ConnectionStack(m_TOS).Keyword = "Case") Then
                ' ctr stays equal to m_TOS because each pass pops exactly one entry; the start
                ' entry itself is popped before the loop exits. With a start, a middle and an end
                ' on top, all three are popped and the entry below becomes the top.
                For ctr = m_TOS To 0 Step -1
                    ' pop items from the stack until we find start which is everytime this one is called
                    bFound = m_ConnectionStack(ctr).isStartKeyword
                    PopKeyword()
                    If bFound Then
                        Exit For
                    End If
                Next ctr
            End If

        Catch l_ex As System.Exception
            ShowError(l_ex, szFn)
        End Try
    End Sub

    '------------------------------------------------------------------------
    Public Sub UnstackAll()
        Dim szFn As String
        Dim ctr As Long

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "Initialise")

            'pop everything off the stack
            For ctr = m_TOS To 0 Step -1
                PopKeyword()
            Next ctr
            m_TOS = -1
            ' Clearing the flags too means the next analysis begins outside any pending Property
            ' or Interface.
            m_PropertyOpened = False
            m_InInterface = False

        Catch l_ex As System.Exception
            ShowError(l_ex, szFn)
        End Try
    End Sub

    '------------------------------------------------------------------------
    Public Sub PushKeyword(ByVal Keyword As String, ByRef StartKeyword As Boolean, _
        ByRef MiddleKeyword As Boolean, ByRef EndKeyword As Boolean)
        Dim szFn As String
        Dim ThisConn As clsConnection

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "Initialise")

            ' Captures the pen position at the moment of the call. xPos is stored relative to the
            ' left margin X1, which DrawConnections adds back, and GetMargins runs first so X1 is
            ' current.
            ThisConn = New clsConnection
            g_vsPrinter.GetMargins()
            With ThisConn
                .Keyword = Keyword
                .isStartKeyword = StartKeyword
                .isMiddleKeyword = MiddleKeyword
                .isEndKeyword = EndKeyword
                .xPos = g_vsPrinter.CurrentX - g_vsPrinter.X1
                .yPos = g_vsPrinter.CurrentY
                ' A new entry's tick is drawn on its own page until AdjustCoordinates marks it
                ' Continued.
                .Continued = False
                .Column = g_vsPrinter.CurrentColumn
                .Page = g_vsPrinter.CurrentPage
            End With

            m_TOS = m_TOS + 1
            m_ConnectionStack(m_TOS) = ThisConn

        Catch l_ex As System.Exception
            ShowError(l_ex, szFn)
        End Try
    End Sub

    '------------------------------------------------------------------------
    Public Function PopKeyword() As clsConnection
        Dim szFn As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "PopKeyword")

            ' Popping an empty stack does nothing; the top slot is cleared so the stack no longer
            ' refers to the popped entry.
            If m_TOS >= 0 Then
                m_ConnectionStack(m_TOS) = Nothing
                m_TOS = m_TOS - 1
            End If

        Catch l_ex As System.Exception
            ShowError(l_ex, szFn)
        End Try
    End Function
End Class

''' <summary>
''' Position and role of one structure keyword as recorded by PushKeyword; xPos is relative to the
''' left margin, yPos is the printer's absolute CurrentY.
''' </summary>
Public Class clsConnection
	Public Keyword As String
	Public isStartKeyword As Boolean
	Public isMiddleKeyword As Boolean
	Public isEndKeyword As Boolean
	Public xPos As Double
	Public xPosAdjustment As Double
	Public yPos As Double
	''' <summary>
	''' Set by AdjustCoordinates once the entry is carried onto a new page; DrawConnections then
	''' skips its horizontal tick.
	''' </summary>
	Public Continued As Boolean
	Public Page As Integer
	Public Column As Integer
	'Indentation is used to store the amount of indentation to apply when wrapping code
    Public Indentation As Double
End Class
