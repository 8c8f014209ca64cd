' Computes the printed indentation level of each source line in turn, keeping a running level
' between calls so each result depends on the lines before it. getIndentation first matches
' declarations of Sub, Function, Class, Module, Enum, Property, Declare and Structure by pattern
' and raises the level after them, except for declarations without a body and members inside an
' Interface. Other lines are judged by their first non-blank token, looked up in the shared
' keyword table, whose before and after offsets move the level around the returned value;
' single-line If statements leave the level unchanged. ResetIndentation sets the starting level
' and clears the carried flags.
Option Compare Text
Option Explicit On 

Imports System.Text.RegularExpressions

Friend Class clsIndent
    Private Const COMPONENT_NAME As String = "clsIndent"

    ''' <summary>
    ''' Running level carried from one getIndentation call to the next; only ResetIndentation sets
    ''' it directly.
    ''' </summary>
    Private m_Indentation As Double
    ''' <summary>
    ''' Set when a Property declaration raised the level: when its next statement is no Get or Set, it is
    ''' auto-implemented, has no End Property, and the level is lowered again. Members declared inside an
    ''' Interface raise no level.
    ''' </summary>
    Private m_PropertyOpened As Boolean
    ''' <summary>
    ''' True from a line matching an Interface declaration until a line starting with End Interface;
    ''' while set, declarations return the current level without raising it.
    ''' </summary>
    Private m_InInterface As Boolean


    ''' <summary>
    ''' Returns the level at which SourceLine is printed and leaves m_Indentation at the level for
    ''' the following line. Tokens should hold the line's tokens with at least one non-blank; on an
    ''' exception the error goes to ShowError and, if that returns, the result is 0.
    ''' </summary>
    Public Function getIndentation(ByVal SourceLine As String, ByVal Tokens() As String) As Double
        Dim strProcName As String
        Dim bIndentBefore As Boolean
        Dim nPos As Integer
        Dim strStatement As String
        Dim matchX As Match
        Dim matchesX As Text.RegularExpressions.MatchCollection
        Dim reg As String
        Dim nTokenIndex As Long
        Dim strToken As String
        Dim GroupX As Group
        Dim CaptureX As String
        Dim bIndentLevel As Boolean
        Dim nFrom As Integer
        Dim vLine As Object

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "IndentVBStatement")

            ' Runs on the line after a Property declaration: a Get or Set there, optionally after
            ' access modifiers, keeps the raised level, and anything else undoes it.
            If m_PropertyOpened Then
                m_PropertyOpened = False
                If Not Regex.IsMatch(SourceLine, "^\s*((Private|Protected|Friend|Public)\s+)*(Get|Set)\b", RegexOptions.IgnoreCase) Then m_Indentation = m_Indentation - 1
            End If
            ' The Interface line itself is not matched by the declaration pattern below, so it
            ' reaches the keyword lookup like any other line.
            If Regex.IsMatch(SourceLine, "^\s*([A-Z0-9<>(). ])*Interface [A-Z]", RegexOptions.IgnoreCase) Then m_InInterface = True
            If Main.StartsWith(LTrim(SourceLine), "End Interface") Then m_InInterface = False

            ' Group 2 holds the declaration keyword; under Option Compare Text the later InStr and
            ' = checks on these captures also ignore case.
            reg = "(?im)^\s*([A-Z0-9<>(). ])*(Sub|Function|Class|Module|Enum|Property|Declare|Structure) [A-Z]\w*"
            matchesX = Regex.Matches(SourceLine, reg, RegexOptions.IgnoreCase)

            For Each matchX In matchesX
                If matchX.Groups.Count > 1 Then
                    GroupX = matchX.Groups(0)
                    CaptureX = GroupX.Value
                    ' Declarations with no body of their own, such as 'Public Declare Function F
                    ' Lib ...' or 'MustOverride Sub S()', and any member inside an Interface, are
                    ' printed at the current level without raising it.
                    If (InStr(CaptureX, "Declare ") > 0) Or (InStr(CaptureX, "Delegate Sub") > 0) _
                            Or (InStr(CaptureX, "Delegate Function") > 0) Or (InStr(CaptureX, "MustOverride ") > 0) Or m_InInterface Then
                        Return m_Indentation
                    Else
                        ' Example: 'Public Sub Run()' at level 1 returns 1 and leaves 2 for the
                        ' body.
                        getIndentation = m_Indentation
                        m_Indentation = m_Indentation + 1
                        m_PropertyOpened = (matchX.Groups(2).Value = "Property")
                        bIndentLevel = True
                        Exit Function
                    End If
                End If
            Next

            ' nTokenIndex starts at its default 0, so this stops at the first non-blank token.
            For nTokenIndex = nTokenIndex To Tokens.Length - 1
                If Trim(Tokens(CInt(nTokenIndex))) <> "" Then
                    Exit For
                End If
            Next
            strToken = Tokens(CInt(nTokenIndex))
            bIndentBefore = True

            'Special case:  Single line IF... For the moment just reject any statement with quotation marks or 
            'brackets nested within parantheses in the rest of the line after "Then". Also reject multiple line
            'comments ('''..') as these may have single line IFs within them, even if not actual code.

            If strToken = "If" Then
                vLine = SourceLine
                ' Only a line whose raw text begins with 'If ' or '#If ' is examined.
                If Left(vLine, 3) = "If " Or Left(vLine, 4) = "#If " Then
                    'Remove anything within a sreing
                    Do
                        ' Each pass deletes one quoted run with its quotes, and an unclosed quote
                        ' deletes to the end. Example: 'If s = "a Then b" Then' becomes 'If s =
                        ' Then', so a Then inside a string is not seen.
                        nPos = InStr(1, vLine, Chr(34))
                        If nPos = 0 Then
                            Exit Do
                        End If
                        nFrom = InStr(nPos + 1, vLine, Chr(34))
                        If nFrom = 0 Then nFrom = Len(vLine)
                        vLine = Left(vLine, nPos - 1) & Mid(vLine, nFrom + 1)
                    Loop
                    ' Comments are cut only after strings are removed, so an apostrophe inside a
                    ' string does not shorten the line.
                    nPos = InStr(1, vLine, "'")
                    If nPos > 0 Then vLine = Left(vLine, nPos - 1)
                    ' Padding lets ' Then ' match when Then ends the line. Example: 'If x Then y =
                    ' 1' leaves 'y = 1' after Then, a single-line If, so the level is unchanged;
                    ' 'If x Then' leaves only a blank and is indented as a block.
                    vLine = " " & vLine & " "
                    nPos = InStr(1, vLine, " Then ")
                    If nPos > 0 Then
                        If Trim(Mid(vLine, nPos + 5)) <> "" Then
                            bIndentBefore = False
                        End If
                    End If
                End If
            End If

            If bIndentBefore Then
                ' isKeyword also makes this token the current keyword, which the two offset reads
                ' then use. Example: offsets -1 and 1 at level 2 return 1 and leave 2.
                If g_objKeywords.isKeyword(strToken) Then
                    m_Indentation = m_Indentation + g_objKeywords.GetIndentBefore()
                    getIndentation = m_Indentation
                    m_Indentation = m_Indentation + g_objKeywords.GetIndentAfter()
                    Exit Function
                End If
            End If
            getIndentation = m_Indentation
        Catch e As Exception
            ShowError(e, strProcName)
        End Try
    End Function

    ''' <summary>
    ''' Sets the level for the next line and clears both carried flags, so a new pass does not
    ''' inherit Property or Interface state from an earlier one.
    ''' </summary>
    Public WriteOnly Property ResetIndentation() As Double
        Set(ByVal Value As Double)
            m_Indentation = Value
            m_PropertyOpened = False
            m_InInterface = False
        End Set
    End Property
End Class
