Option Compare Text
Option Explicit On

''' <summary>
''' One instance carries the state of a run in its fields. OutputSourceCode and OutputProjectItem
''' reset most of it when they start, while m_indexEntries is emptied only when OutputIndex prints
''' it, so identifiers gathered in a run that prints no index are kept for the next run.
''' </summary>
Friend Class clsCodeProcessor
    Implements System.IDisposable

    ''' <summary>
    ''' Assigned only for the length of one CheckKey call in ChabiCheck. While it is set, its
    ''' RegisteredKey, RegisteredVersion and RegisteredUser events reach the three handlers near the
    ''' end of the class, which copy the values into the m_Registered fields.
    ''' </summary>
    Private WithEvents CheckRegistration As clsCheckKey

    ''' <summary>
    ''' Passed with each method's name to g_objTrace.SetContext at the start of that method, so a
    ''' trace shows which member of this class was running.
    ''' </summary>
    Private Const COMPONENT_NAME = "clsCodeProcessor"

    ''' <summary>
    ''' Data for one table-of-contents line, stored as the value in m_tocEntries under the element's
    ''' FullName. Because it is a structure, the copy held in the list changes only when it is
    ''' written back, as OutputCodeElement does after a divider moves output to a new page.
    ''' </summary>
    Private Structure tocEntry
        Dim Name As String
        Dim Kind As EnvDTE.vsCMElement
        ''' <summary>
        ''' Dotted FullName of the element; outputTOC splits it on dots to print one indented line
        ''' per level.
        ''' </summary>
        Dim Path As String
        Dim ProjectName As String
        Dim ProjectItemName As String
        ''' <summary>
        ''' Printer page that was current when the declaration line was reached, replaced by the
        ''' page after any divider page break.
        ''' </summary>
        Dim PageNumber As Integer
        ''' <summary>
        ''' Value of g_LineNumber when the entry was recorded, i.e. the number the declaration line
        ''' is printed with.
        ''' </summary>
        Dim LineNumber As Integer
        Dim Indexed As Boolean
    End Structure

    ''' <summary>
    ''' Describes one function, property, class or namespace together with its line span. getMembers
    ''' and getClass store these in m_Members keyed by StartLine, so a second member starting on the
    ''' same line is dropped when the duplicate-key exception from Add is swallowed.
    ''' </summary>
    Friend Structure CodeElementMember
        Dim Path As String
        Dim ProjectName As String
        Dim ProjectItemName As String
        Dim MemberName As String
        Dim Kind As EnvDTE.vsCMElement
        ''' <summary>
        ''' StartLine and EndLine hold the StartPoint.Line and EndPoint.Line of the element, both
        ''' inclusive.
        ''' </summary>
        Dim StartLine As Long
        Dim EndLine As Long
        Dim ReferencedOn As String
        Dim Page As Integer
        Dim Line As Integer
    End Structure

#Region "Module level declarations"
    ''' <summary>
    ''' Preview form created anew for each OutputSourceCode run. Its vsPrinter control becomes
    ''' g_vsPrinter, and the form also owns the progress panels and the PDF converter. The Finally
    ''' block of OutputSourceCode disposes it after a print or after a run with no output, and
    ''' leaves it open for a preview.
    ''' </summary>
    Private m_fPreview As frmPreview

    ''' <summary>
    ''' Cleared at the start of OutputSourceCode and set by DrawPara and OutputProjectDetails. When
    ''' it is still False at the end, the document is discarded with KillDoc instead of being
    ''' finished.
    ''' </summary>
    Private g_SomeOutputGenerated As Boolean

    ''' <summary>
    ''' Works out the indent level of each statement from its text and tokens, carrying state from
    ''' line to line; ResetIndentation = 0 starts it over at each run and each project item.
    ''' </summary>
    Private m_objIndent As New clsIndent

    Private m_Preview As Boolean
    ''' <summary>
    ''' Token just before the one GetNextToken last returned. It is reset to an empty string at the
    ''' start of each statement, so a dot at the end of one line does not affect the first word of
    ''' the next.
    ''' </summary>
    Private m_PreviousToken As String
    ''' <summary>
    ''' Width reserved for the line-number column: the width of nine digits in the LineNumber style
    ''' when numbers are printed, and 0 otherwise. DrawText subtracts it from the full line width
    ''' when deciding whether text must be split.
    ''' </summary>
    Private m_LineNumberMargin As Long
    ''' <summary>
    ''' True from the line number of a code line until its end-of-line token. While it is set,
    ''' DrawText starts each wrapped continuation with the blank number column, a marker character
    ''' and extra indent.
    ''' </summary>
    Private m_PrintingCodeLine As Boolean
    ''' <summary>
    ''' Indent level of the current statement as returned by m_objIndent; multiplied by the indent
    ''' size it gives the number of leading spaces, e.g. level 3 with size 4 gives 12 spaces.
    ''' </summary>
    Private m_CurrentIndent As Double
    ''' <summary>
    ''' Members collected by getMembers and getClass, kept in StartLine order by the SortedList;
    ''' OutputCodeElement empties it for each element.
    ''' </summary>
    Private m_Members As New SortedList
    Private m_RegisteredCode As String
    Private m_RegisteredVersion As String
    Private m_RegisteredUser As String
    Private m_ApplicationTampered As Boolean

    ' Table of Contents
    Private m_tocEntries As New SortedList

    ' Procedure Index
    Private m_indexEntries As New SortedList
    ''' <summary>
    ''' First page the next procedure index searches. It is 1 at the start of a run and then the
    ''' page after each printed index, so every index lists only pages printed since the previous
    ''' one.
    ''' </summary>
    Private m_LastPageIndexed As Integer
#End Region

    ''' <summary>
    ''' Prints the namespace that contains the caret in the active document as a single code
    ''' element, from its first line to its last, with the project-item progress bar sized to the
    ''' namespace's line span.
    ''' </summary>
    Friend Sub OutputCurrentNamespace(ByVal ProjectItem As EnvDTE.ProjectItem, ByVal objSelection As EnvDTE.TextSelection)
        Dim COMPONENT As String
        Dim sngStartTime As Single
        Dim objStart As EnvDTE.EditPoint

        Dim objPoint As EnvDTE.TextPoint
        Dim lngLine As Long
        Dim thisCodeElement As EnvDTE.CodeElement
        Dim vsPoint As EnvDTE.VirtualPoint
        Dim objEnd As EnvDTE.EditPoint

        Dim fClassFound As Boolean
        Dim strMsg As String
        Dim sBuff() As String

        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "OutputCurrentNamespace")
            vsPoint = objSelection.ActivePoint
            fClassFound = False
            If objSelection Is Nothing Then
                MsgBox("Unable to determine current Namespace", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            objPoint = objSelection.ActivePoint

            ' Project items without a code model, such as non-code files, end the command without
            ' a message.
            If ProjectItem.FileCodeModel Is Nothing Then
                Exit Sub
            End If


            ' CodeElementFromPoint asks the code model for the element of the requested kind that
            ' encloses the caret; a Nothing result is reported with the hint about comment lines.
            thisCodeElement = ProjectItem.FileCodeModel.CodeElementFromPoint(objPoint, EnvDTE.vsCMElement.vsCMElementNamespace)
            If thisCodeElement Is Nothing Then
                MsgBox("Unable to determine current Namespace. " & vbNewLine & vbNewLine & "Please make sure that the cursor is not on a comment line and try again", MsgBoxStyle.Exclamation)
                Exit Sub
            End If


            Dim ProjectItemProgressCounter As Long
            Dim StartFromLine As Long = -1
            Dim ProjectItemLineCount As Long = 0
            ProjectItemProgressCounter = 0
            ProjectItemLineCount = CType(thisCodeElement.EndPoint.Line - thisCodeElement.StartPoint.Line, Long)
            m_fPreview.StartProgress(Main.enProgressMeter.pmPROJECT_ITEM, ProjectItemLineCount, ProjectItem.Name)
            ' Everything inside the namespace, nested classes and procedures included, is printed
            ' as lines of this one element.
            OutputCodeElement(thisCodeElement, StartFromLine, ProjectItemProgressCounter)
            m_fPreview.EndProgress(Main.enProgressMeter.pmPROJECT_ITEM)

        Catch ex As Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    ' 
    '  Process the current Class 
    ' 
    Friend Sub OutputCurrentClass(ByVal ProjectItem As EnvDTE.ProjectItem, ByVal objSelection As EnvDTE.TextSelection)
        Dim COMPONENT As String
        Dim sngStartTime As Single
        Dim objStart As EnvDTE.EditPoint

        Dim objPoint As EnvDTE.TextPoint
        Dim lngLine As Long
        Dim thisCodeElement As EnvDTE.CodeElement
        Dim vsPoint As EnvDTE.VirtualPoint
        Dim objEnd As EnvDTE.EditPoint

        Dim fClassFound As Boolean
        Dim strMsg As String
        Dim sBuff() As String

        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "OutputCurrentClass")
            vsPoint = objSelection.ActivePoint
            fClassFound = False
            If objSelection Is Nothing Then
                MsgBox("Unable to determine current Class", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            objPoint = objSelection.ActivePoint


            If ProjectItem.FileCodeModel Is Nothing Then
                Exit Sub
            End If


            ' Same path as OutputCurrentNamespace, but the code model is asked for the class
            ' enclosing the caret, so only the lines from that class's declaration to its end are
            ' printed.
            thisCodeElement = ProjectItem.FileCodeModel.CodeElementFromPoint(objPoint, EnvDTE.vsCMElement.vsCMElementClass)
            If thisCodeElement Is Nothing Then
                MsgBox("Unable to determine current Class. " & vbNewLine & vbNewLine & "Please make sure that the cursor is not on a comment line and try again", MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            Dim ProjectItemProgressCounter As Long
            Dim StartFromLine As Long = -1
            Dim ProjectItemLineCount As Long = 0
            ProjectItemProgressCounter = 0
            ProjectItemLineCount = CType(thisCodeElement.EndPoint.Line - thisCodeElement.StartPoint.Line, Long)
            m_fPreview.StartProgress(Main.enProgressMeter.pmPROJECT_ITEM, ProjectItemLineCount, ProjectItem.Name)
            OutputCodeElement(thisCodeElement, StartFromLine, ProjectItemProgressCounter)
            m_fPreview.EndProgress(Main.enProgressMeter.pmPROJECT_ITEM)

        Catch ex As Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    ' 
    '  Output current procedure
    ' 
    Friend Sub OutputCurrentProcedure(ByVal ProjectItem As EnvDTE.ProjectItem, ByVal objSelection As EnvDTE.TextSelection)
        Dim COMPONENT As String
        Dim sngStartTime As Single
        Dim objStart As EnvDTE.EditPoint

        Dim objPoint As EnvDTE.TextPoint
        Dim lngLine As Long
        Dim thisCodeElement As EnvDTE.CodeElement
        Dim vsPoint As EnvDTE.VirtualPoint
        Dim objEnd As EnvDTE.EditPoint

        Dim fClassFound As Boolean
        Dim strMsg As String
        Dim sBuff() As String

        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "OutputCurrentProcedure")
            vsPoint = objSelection.ActivePoint
            fClassFound = False
            If objSelection Is Nothing Then
                MsgBox("Unable to determine current procedure", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            objPoint = objSelection.ActivePoint


            If ProjectItem.FileCodeModel Is Nothing Then
                Exit Sub
            End If


            ' Asks for the function enclosing the caret; the procedure is printed on its own, with
            ' no project-item progress bar started.
            thisCodeElement = ProjectItem.FileCodeModel.CodeElementFromPoint(objPoint, EnvDTE.vsCMElement.vsCMElementFunction)
            If thisCodeElement Is Nothing Then
                MsgBox("Unable to determine current procedure. " & vbNewLine & vbNewLine & "Please make sure that the cursor is not on a comment line and try again", MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            Dim StartFromLine As Long = -1
            Dim ProjectItemProgressCounter As Long = 0
            ' A counter of -1 turns off the project-item progress updates in OutputCodeElement,
            ' which advances that bar only while the counter is 0 or more; the function's own
            ' member bar is still shown.
            ProjectItemProgressCounter = -1
            OutputCodeElement(thisCodeElement, StartFromLine, ProjectItemProgressCounter)

        Catch ex As Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the selected text with no code model: each line goes through the same normalising and
    ''' drawing as source lines, with the Other kind and no header style, so line numbers,
    ''' indentation and token styles still apply.
    ''' </summary>
    Friend Sub PrintSelection(ByVal objSelection As EnvDTE.TextSelection)
        Dim COMPONENT As String
        Dim objStart As EnvDTE.EditPoint
        Dim objPoint As EnvDTE.TextPoint
        Dim lngLine As Long
        Dim strBuffer As String
        Dim vsPoint As EnvDTE.VirtualPoint
        Dim strMsg As String
        Dim sBuff() As String
        Dim lNbr As Long
        Dim sLine As String
        Dim thisCodeElement As EnvDTE.CodeElement

        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "PrintSelection")

            ' Splitting on vbNewLine gives one string per line; a selection ending in a line break
            ' yields an empty last string, which OutputVBStatement prints as a blank numbered
            ' line.
            sBuff = Split(objSelection.Text, vbNewLine)
            ' Rebuilds the named styles before drawing so that every style SetFonts applies exists
            ' on the printer.
            UpdatePrinterStyles()
            For lNbr = 0 To UBound(sBuff)
                sLine = sBuff(CType(lNbr, Integer))

                sLine = NormaliseSourceCode(sLine)

                OutputVBStatement(sLine, EnvDTE.vsCMElement.vsCMElementOther, sLine, False)
            Next lNbr

        Catch ex As Exception
            ShowError(ex, COMPONENT)
        End Try

    End Sub

    ''' <summary>
    ''' Expands each tab into TabSize spaces regardless of its column and removes every CR and LF,
    ''' e.g. a tab, "x = 1" and a CRLF with TabSize 4 become four spaces followed by "x = 1". On an
    ''' exception the error is shown and Nothing is returned.
    ''' </summary>
    Private Function NormaliseSourceCode(ByVal szSource As String) As String
        Dim COMPONENT As String
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "NormaliseSourceCode")
            Dim szBuff As String

            szBuff = szSource
            szBuff = szBuff.Replace(vbTab, Space(Main.g_objOptions.TabSize))
            szBuff = szBuff.Replace(vbCr, "")
            szBuff = szBuff.Replace(vbLf, "")

            Return szBuff
        Catch ex As Exception
            ShowError(ex, COMPONENT)
        End Try
    End Function

    ''' <summary>
    ''' Splits one source line into display tokens: runs of spaces, words with two-word keywords
    ''' merged, REM and apostrophe comments, attribute text, numbers, &amp;H literals, strings, #
    ''' words and single punctuation characters, closed by a vbCr token. Each branch reads
    ''' characters with GetNextChar and leaves the first character it did not take in
    ''' strCurrentToken, which the outer Select dispatches on the next pass.
    ''' </summary>
    Friend Function ParseVBStatement(ByVal Text As String) As String()
        Dim COMPONENT As String

        Dim strBuffer As String
        Dim strCurrentToken As String
        Dim strLine As String
        Dim strName As String
        Dim lngTokenIndex As Long
        Dim vbTokens As String()
        Dim strNewToken As String

        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "ParseVBStatement")

            strLine = Text
            strLine = RTrim(strLine)
            ' A line that is empty once trailing blanks are trimmed returns Nothing; callers treat
            ' Nothing as a line holding only its end marker.
            If strLine = "" Then
                Exit Function
            End If

            ' Every token takes at least one character of the line, so Len + 1 slots, one of them
            ' for the closing vbCr, are enough; the extra 100 leave room and the final ReDim trims
            ' the array to the tokens found.
            ReDim vbTokens(Len(strLine) + 100)
            strCurrentToken = GetNextChar(strLine)
            ' -1 means no token is stored yet; each branch increments the index before storing.
            lngTokenIndex = -1

            Do While True
                Select Case strCurrentToken
                    ' GetNextChar returns vbCr when the line is used up, so this case ends a
                    ' normal parse by storing the vbCr marker that OutputVBStatement waits for to
                    ' close the line.
                    Case vbCr, vbLf
                        COMPONENT = "Processing 'End of Line'"
                        lngTokenIndex = lngTokenIndex + 1
                        vbTokens(CType(lngTokenIndex, Integer)) = vbCr
                        Exit Do

                    ' A run of spaces is kept as one token, so the source's own spacing is
                    ' reproduced when the tokens are drawn.
                    Case " "
                        COMPONENT = "Processing spaces"
                        strBuffer = strCurrentToken
                        Do While True
                            strCurrentToken = GetNextChar(strLine)
                            Select Case strCurrentToken
                                Case " "
                                    strBuffer = strBuffer & strCurrentToken
                                Case Else
                                    Exit Do
                            End Select
                        Loop

                        lngTokenIndex = lngTokenIndex + 1
                        vbTokens(CType(lngTokenIndex, Integer)) = strBuffer

                    Case "a" To "z", "A" To "Z", "_"
                        COMPONENT = "Processing a keyword or Comment"
                        strBuffer = strCurrentToken
                        ' strName is the word's first character plus the rest of the line, used
                        ' only to see whether the line continues with REM and a space; e.g. "Rem
                        ' note" matches, but "Remove x" does not because the test needs the space
                        ' after REM.
                        strName = strCurrentToken & strLine

                        ' A REM comment takes every remaining character into one token; the loop
                        ' stops at the vbCr from GetNextChar, which the next outer pass turns into
                        ' the end marker.
                        If Main.StartsWith(UCase$(LTrim(strName)), "REM ") Then
                            Do While True
                                strCurrentToken = GetNextChar(strLine)
                                Select Case strCurrentToken
                                    Case vbCr
                                        Exit Do
                                    Case Else
                                        strBuffer = strBuffer & strCurrentToken
                                End Select
                            Loop
                            lngTokenIndex = lngTokenIndex + 1
                            vbTokens(CType(lngTokenIndex, Integer)) = strBuffer
                        Else
                            COMPONENT = "Processing a keyword"
                            Do While True
                                strCurrentToken = GetNextChar(strLine)
                                Select Case strCurrentToken
                                    ' Word characters include digits and "$", so names such as
                                    ' Mid$ or Item2 stay whole.
                                    Case "a" To "z", "A" To "Z", "0" To "9", "_", "$"
                                        strBuffer = strBuffer & strCurrentToken
                                    Case Else
                                        Exit Do
                                End Select
                            Loop
                            ' See if we have a 2 word keyword
                            If lngTokenIndex > 0 And lngTokenIndex <= 2 Then
                                ' A word merges with the one before it only when the pair starts
                                ' the line, with or without a leading space token. E.g. for "End
                                ' If", tokens "End" and " " leave the index at 1, the joined text
                                ' "End If" is a keyword, and slot 0 becomes "End If" while the
                                ' space token in slot 1 stays and the next token goes into slot 2.
                                ' With a leading space token, "End" sits in slot 1 and the index
                                ' is 2.
                                strNewToken = vbTokens(CType(lngTokenIndex - 1, Integer)) & vbTokens(CType(lngTokenIndex, Integer)) & strBuffer
                                If g_objKeywords.isKeyword(strNewToken) Then
                                    vbTokens(CType(lngTokenIndex - 1, Integer)) = strNewToken
                                Else
                                    lngTokenIndex = lngTokenIndex + 1
                                    vbTokens(CType(lngTokenIndex, Integer)) = strBuffer
                                End If
                            Else
                                lngTokenIndex = lngTokenIndex + 1
                                vbTokens(CType(lngTokenIndex, Integer)) = strBuffer
                            End If
                        End If

                    ' Collects from "<" up to, but not including, the next ">" or the end of the
                    ' line; the ">" is left as the current character and becomes a punctuation
                    ' token of its own.
                    Case "<"
                        COMPONENT = "Processing attributes"
                        strBuffer = strCurrentToken
                        Do While True
                            strCurrentToken = GetNextChar(strLine)
                            Select Case strCurrentToken
                                Case ">", vbCr
                                    Exit Do
                                Case Else
                                    strBuffer = strBuffer & strCurrentToken
                            End Select
                        Loop
                        lngTokenIndex = lngTokenIndex + 1
                        vbTokens(CType(lngTokenIndex, Integer)) = strBuffer

                    ' Digits and dots form one numeric token, e.g. "3.14"; a following letter such
                    ' as a type suffix starts a new word token.
                    Case "0" To "9"
                        COMPONENT = "Processing a Numeric"
                        strBuffer = strCurrentToken
                        Do While True
                            strCurrentToken = GetNextChar(strLine)
                            Select Case strCurrentToken
                                Case "0" To "9"
                                    strBuffer = strBuffer & strCurrentToken
                                Case "."
                                    strBuffer = strBuffer & strCurrentToken
                                Case Else
                                    Exit Do
                            End Select
                        Loop
                        lngTokenIndex = lngTokenIndex + 1
                        vbTokens(CType(lngTokenIndex, Integer)) = strBuffer

                    ' Under Option Compare Text the "H" test also accepts "h". The literal takes
                    ' hex digits and "&" characters, so "&HFF&" is one token; a lone "&" becomes a
                    ' token by itself and the character after it is dispatched next.
                    Case "&"
                        COMPONENT = "Processing a Hex value"
                        strBuffer = strCurrentToken
                        strCurrentToken = GetNextChar(strLine)
                        If strCurrentToken = "H" Then
                            strBuffer = strBuffer & strCurrentToken
                            Do While True
                                strCurrentToken = GetNextChar(strLine)
                                Select Case strCurrentToken
                                    Case "a" To "f", "A" To "F", "&"
                                        strBuffer = strBuffer & strCurrentToken
                                    Case "0" To "9"
                                        strBuffer = strBuffer & strCurrentToken
                                    Case Else
                                        Exit Do
                                End Select
                            Loop
                        Else
                            Debug.Assert(True)
                        End If
                        lngTokenIndex = lngTokenIndex + 1
                        vbTokens(CType(lngTokenIndex, Integer)) = strBuffer

                    ' A dot is stored alone; GetNextToken later records it as m_PreviousToken,
                    ' which keeps the word after it out of the keyword style.
                    Case "."
                        strBuffer = strCurrentToken
                        lngTokenIndex = lngTokenIndex + 1
                        vbTokens(CType(lngTokenIndex, Integer)) = strBuffer
                        strCurrentToken = GetNextChar(strLine)


                    ' An apostrophe comment takes the rest of the line as one token.
                    Case "'"
                        COMPONENT = "Processing a Comment"
                        strBuffer = strCurrentToken
                        Do While True
                            strCurrentToken = GetNextChar(strLine)
                            Select Case strCurrentToken
                                Case vbCr
                                    Exit Do
                                Case Else
                                    strBuffer = strBuffer & strCurrentToken
                            End Select
                        Loop
                        lngTokenIndex = lngTokenIndex + 1

                        vbTokens(CType(lngTokenIndex, Integer)) = strBuffer

                    ' The colon between statements is stored alone. If the text after it, ignoring
                    ' leading spaces, begins with REM and a space, the rest of the line becomes
                    ' one token starting with the character right after the colon, e.g. ": REM x"
                    ' gives ":" and " REM x"; otherwise that already-read character is dispatched
                    ' on the next pass.
                    Case ":"
                        COMPONENT = "Processing multiple lines statement"
                        strBuffer = strCurrentToken
                        lngTokenIndex = lngTokenIndex + 1
                        vbTokens(CType(lngTokenIndex, Integer)) = strBuffer

                        strName = strLine
                        strCurrentToken = GetNextChar(strLine)

                        If Main.StartsWith(UCase$(LTrim(strName)), "REM ") Then
                            strBuffer = strCurrentToken
                            Do While True
                                strCurrentToken = GetNextChar(strLine)
                                Select Case strCurrentToken
                                    Case vbCr
                                        Exit Do
                                    Case Else
                                        strBuffer = strBuffer & strCurrentToken
                                End Select
                            Loop
                            lngTokenIndex = lngTokenIndex + 1
                            vbTokens(CType(lngTokenIndex, Integer)) = strBuffer
                        End If


                    ' A string token runs from the opening quote to the next quote inclusive, or
                    ' to the end of the line if unclosed; a doubled quote inside the literal
                    ' closes this token and starts another, so "a""b" comes out as the two tokens
                    ' "a" and "b".
                    Case Chr(&H22) ' "
                        COMPONENT = "Processing a String"
                        strBuffer = strCurrentToken
                        Do While True
                            strCurrentToken = GetNextChar(strLine)
                            Select Case strCurrentToken
                                Case Chr(&H22)
                                    strBuffer = strBuffer & strCurrentToken
                                    strCurrentToken = GetNextChar(strLine)
                                    Exit Do
                                Case vbCr
                                    Exit Do
                                Case Else
                                    strBuffer = strBuffer & strCurrentToken
                            End Select
                        Loop
                        lngTokenIndex = lngTokenIndex + 1
                        vbTokens(CType(lngTokenIndex, Integer)) = strBuffer

                    ' A "#" followed by word characters, e.g. "#Region" or "#If", forms one token
                    ' that is later drawn like a word.
                    Case "#"
                        strBuffer = strCurrentToken

                        Do While True
                            strCurrentToken = GetNextChar(strLine)
                            Select Case strCurrentToken
                                Case "a" To "z", "A" To "Z", "0" To "9", "_", "$"
                                    strBuffer = strBuffer & strCurrentToken
                                Case Else
                                    Exit Do
                            End Select
                        Loop
                        lngTokenIndex = lngTokenIndex + 1
                        vbTokens(CType(lngTokenIndex, Integer)) = strBuffer

                    ' Any other character is stored as a one-character token. If the array is
                    ' nearly full, the error is shown and the parse stops, returning the tokens
                    ' found so far without the closing vbCr.
                    Case Else 'punctuation
                        COMPONENT = "Processing whatever falls through case else"
                        lngTokenIndex = lngTokenIndex + 1
                        If lngTokenIndex < UBound(vbTokens) Then
                            vbTokens(CType(lngTokenIndex, Integer)) = strCurrentToken
                            strCurrentToken = GetNextChar(strLine)
                        Else

                            COMPONENT = "Tokens overflow for string = " & Text
                            ShowError(New System.Exception(COMPONENT), "")
                            Err.Clear()
                            Exit Do
                        End If

                End Select
            Loop
            ' Trims the array to the tokens actually stored; a non-empty line yields at least one
            ' token, so the upper bound is not -1 here.
            ReDim Preserve vbTokens(CType(lngTokenIndex, Integer))
            ParseVBStatement = vbTokens

        Catch ex As Exception
            ShowError(ex, COMPONENT)
        End Try

    End Function

    ''' <summary>
    ''' Removes and returns the first character of Buffer, which is passed by reference and shrinks
    ''' with each call. An empty buffer yields vbCr, so vbCr serves as the end-of-line sentinel for
    ''' every loop in ParseVBStatement.
    ''' </summary>
    Friend Function GetNextChar(ByRef Buffer As String) As String
        If Len(Buffer) = 0 Then
            GetNextChar = vbCr
        ElseIf Len(Buffer) > 0 Then
            GetNextChar = Mid$(Buffer, 1, 1)
            Buffer = Mid$(Buffer, 2)
        Else
            GetNextChar = vbCr
        End If
    End Function

    ''' <summary>
    ''' Draws the line-number column for the next code line when PrintLineNumbers is on, first
    ''' moving to a new column or page if a text line no longer fits above the bottom margin.
    ''' g_LineNumber advances on every call, printed or not, so the count keeps running even when
    ''' numbers are hidden.
    ''' </summary>
    Private Sub OutputLineNumber()
        Dim strProcedure As String
        Dim strNumber As String
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "OutputLineNumber")
            m_LineNumberMargin = 0
            If g_objOptions.PrintLineNumbers Then

                strProcedure = "Set Style - LineNumber"
                With g_vsPrinter
                    .Styles.Apply("LineNumber")
                    strProcedure = "Styles set ok"
                    ' CalcText on "Tg" measures a line with both an ascender and a descender,
                    ' setting TextHei for the fit test below.
                    .CalcText = "Tg"
                    ' E.g. CurrentY 14700 plus TextHei 240 gives 14940, more than PageHeight 15840
                    ' less MarginBottom 1000, i.e. 14840, so output moves on before the number is
                    ' drawn.
                    If .CurrentY + .TextHei > .PageHeight - .MarginBottom Then
                        If .Columns > 1 Then
                            .NewColumn()
                        Else
                            .NewPage()
                        End If
                        .GetMargins()
                        .CurrentX = .X1
                    End If
                    ' Reserves the width of nine digits in the LineNumber style for the line-width
                    ' sum in DrawText.
                    m_LineNumberMargin = CType(.TextWidth("999999999"), Long)
                    ' A step of 0 is replaced by 1 and written back into the options, since Mod by
                    ' an integer zero raises an exception.
                    If g_objOptions.LineNumberStep = 0 Then
                        g_objOptions.LineNumberStep = 1
                    End If
                    If g_LineNumber Mod g_objOptions.LineNumberStep = 0 Then
                        strNumber = g_LineNumber.ToString("00000")
                    Else
                        strNumber = "     "
                    End If
                    ' Three spaces follow the number when PrintConnections is on, one space
                    ' otherwise.
                    .CtlText = strNumber & CType(IIf(g_objOptions.PrintConnections, "   ", " "), String)


                End With
            End If

            g_LineNumber = g_LineNumber + 1
        Catch ex As System.Exception
            ShowError(ex, strProcedure)
        End Try
    End Sub

    ' 
    '  Process the VB statement and output it
    ' 
    Friend Function OutputVBStatement(ByVal Line As String, ByVal MemberKind As EnvDTE.vsCMElement, ByVal statement As String, ByVal fHeader As Boolean) As Long

        ' Draws one source line. It computes the indent level, prints the line number, draws a
        ' leading label such as "Retry:" in the Identifier style, then walks the tokens and picks
        ' a style from each token's first character: spaces and punctuation as identifiers, quotes
        ' as strings, digits and "&" as constants, words as keywords or identifiers, and comments,
        ' whose page-break, column-break and <Img> tags are acted on. The vbCr token closes the
        ' line with an empty paragraph after any connection lines are drawn, and fHeader selects
        ' the header styles in SetFonts for declaration lines.
        Dim COMPONENT As String

        Dim sngStartTime As Single
        Dim fPrompted As Boolean = True
        Dim vbTokens As String()
        Dim iTokenIndex As Long
        Dim Text As String
        Dim pgWidth As Double
        Dim fAttributes As Boolean
        Dim CurrentIndent As Integer
        Dim Buffer As String
        Dim fProcessed As Boolean
        Dim fParagraph As Boolean
        Dim LeadSpaces As Long
        Dim NewLine() As String
        Dim LineIndex As Long
        Dim FontData As clsFont
        Dim xData As clsFont
        Dim iFont As VSPrinter7Lib.TextAlignSettings
        Dim strBuffer As String
        Dim strIndent As String
        Dim lngPos As Long
        Dim lngIndentSize As Integer
        Dim strCurrentToken As String
        Dim strPreviousToken As String
        Dim strWords() As String
        Dim lngIndex As Long
        Dim strPath As String
        Dim X1 As Long

        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "OutputVBStatement")
            ' Main.DoEvents runs before the cancel test, and a set g_fCancelPrinting stops the
            ' line before anything, even its number, is drawn.
            Main.DoEvents()

            Debug.WriteLine(fHeader & " " & MemberKind.ToString & " : " & Line)

            Dim fSkipProcessing As Boolean = False

            If g_fCancelPrinting Then
                Exit Function
            End If


            ' With indenting on, the line is trimmed on both sides, so the source's leading spaces
            ' are dropped and replaced by m_CurrentIndent levels; with it off, only trailing
            ' blanks go and the original leading spaces are printed as a space token.
            If g_objOptions.IndentSourceCode Then
                Text = Trim$(Line)
                vbTokens = ParseVBStatement(Text)
                If g_objOptions.IndentSourceCode Then
                    ' A blank line gives Nothing, which leaves m_CurrentIndent at the previous
                    ' line's level.
                    If Not vbTokens Is Nothing Then
                        m_CurrentIndent = m_objIndent.getIndentation(Text, vbTokens)
                    End If
                End If
            Else
                Text = RTrim$(Line)
                vbTokens = ParseVBStatement(Text)
            End If

            fAttributes = False
            fParagraph = False
            ' Cleared before OutputLineNumber, which sets it again only when numbers are printed.
            m_LineNumberMargin = 0

            ' An empty line becomes vbCr for the label test below; its tokens are already Nothing,
            ' so the token walk gets vbCr at once and prints an empty numbered line.
            If Len(Text) = 0 Then
                Text = vbCr
            End If


            ' Set before the line number is drawn so that any wrap while drawing this line gets
            ' the continuation marker.
            m_PrintingCodeLine = True
            OutputLineNumber()

            ' The text before the first colon is tested as a label: "Retry: x = 1" gives "Retry:",
            ' which IsLabel accepts, while "x = 1: y = 2" gives "x = 1:", which it rejects.
            If Main.Includes(Text, ":") Then
                strBuffer = Main.Before(Text, ":") & ":"

                If IsLabel(strBuffer) Then
                    fParagraph = True
                    strBuffer = LTrim(strBuffer)
                    ' X position before the label is drawn, used below to see whether the label
                    ' still ends on this printed line.
                    lngPos = CType(g_vsPrinter.CurrentX, Long)

                    SetFonts("Identifier", False, MemberKind)
                    DrawText(strBuffer)
                    ' Replace takes the label text out of the line; the remainder becomes both the
                    ' text to draw and the statement handed to connection analysis.
                    Text = LTrim(Replace(Text, strBuffer, ""))
                    statement = Text


                    ' After a label the indent is drawn right away, so the statement starts the
                    ' indent's width after the label rather than at the plain indent position.
                    If g_objOptions.UseVBIndentSize Then
                        lngIndentSize = g_objOptions.GetVBIndentSize
                    Else
                        lngIndentSize = g_objOptions.IndentSize
                    End If

                    If g_objOptions.IndentSourceCode Then
                        If ((m_CurrentIndent > 0) And (lngIndentSize > 0)) Then
                            strIndent = Space(CType(m_CurrentIndent * lngIndentSize, Integer))
                            DrawText(strIndent)
                        End If
                    End If


                    ' Indent if required and Keep the label on the same line
                    If (lngPos + getTextWidth(strBuffer)) > g_vsPrinter.CurrentX Then
                        ' True only when CurrentX ended left of where the label's right edge
                        ' should be, e.g. after DrawText moved to a new line; spaces one longer
                        ' than the label then push the statement across.
                        strBuffer = Space(strBuffer.Length + 1)
                        DrawText(strBuffer)
                    Else
                        Text = LTrim(Text)
                    End If

                    ' A label alone on its line ends the line here: the code-line flag is cleared,
                    ' connections are drawn, the paragraph is closed and the token walk is
                    ' skipped. Otherwise the remainder is parsed again so the tokens no longer
                    ' contain the label.
                    If Text = "" Then
                        m_PrintingCodeLine = False
                        If g_objOptions.PrintConnections Then
                            If Not g_objDrawConnections Is Nothing Then
                                COMPONENT = "Draw connections"
                                g_objDrawConnections.DrawConnections()
                            End If
                        End If

                        DrawPara(" ")

                        fSkipProcessing = True
                    Else
                        vbTokens = ParseVBStatement(Text)
                    End If

                End If
            End If

            ' Lines without a label get their indent here; a labelled line had its indent drawn
            ' right after the label.
            If Not fSkipProcessing Then
                If g_objOptions.IndentSourceCode Then
                    If g_objOptions.UseVBIndentSize Then
                        lngIndentSize = g_objOptions.GetVBIndentSize
                    Else
                        lngIndentSize = g_objOptions.IndentSize
                    End If
                    If fParagraph Then
                    Else
                        ' Both the level and the size must be positive; e.g. level 2 with size 4
                        ' draws eight spaces in whatever font is current.
                        If ((m_CurrentIndent > 0) And (lngIndentSize > 0)) Then
                            strIndent = Space(CType(m_CurrentIndent * lngIndentSize, Integer))
                            DrawText(strIndent)
                        End If
                    End If
                End If
                ' -1 so that the first GetNextToken call returns token 0.
                iTokenIndex = -1

                m_PreviousToken = ""

                COMPONENT = "Get next token"
                strCurrentToken = GetNextToken(vbTokens, iTokenIndex)
                Do While True
                    strPreviousToken = strCurrentToken
                    ' A REM token is drawn word by word so DrawText can wrap between words, then
                    ' the paragraph is closed and the loop left. The vbCr token after it is not
                    ' reached, so the end-of-line connection drawing below does not run for this
                    ' line and m_PrintingCodeLine stays set.
                    If Main.StartsWith(LTrim(UCase$(strPreviousToken)), "REM ") Then
                        COMPONENT = "Set fonts - Comment"
                        SetFonts("Comment", fHeader, MemberKind)
                        strWords = Split(strCurrentToken, " ")
                        For lngIndex = CType(LBound(strWords), Long) To UBound(strWords) - 1
                            DrawText(strWords(CType(lngIndex, Integer)) & " ")
                        Next lngIndex

                        DrawText(strWords(UBound(strWords)))
                        DrawPara(" ")
                        Exit Do
                    End If
                    ' The style is chosen from the token's first character; under Option Compare
                    ' Text the letter ranges match either case.
                    Select Case Mid$(strCurrentToken, 1, 1)
                        ' DrawPara(" ") trims to an empty paragraph, which ends the printed line
                        ' without adding text.
                        Case vbCr
                            ' Mark the codeline has been ended - We don't want to print connections
                            ' Outside of this line
                            m_PrintingCodeLine = False
                            If g_objOptions.PrintConnections Then
                                If Not g_objDrawConnections Is Nothing Then
                                    COMPONENT = "Draw connections"
                                    g_objDrawConnections.DrawConnections()
                                End If
                            End If

                            DrawPara(" ")
                            Exit Do
                        Case " "
                            COMPONENT = "Set fonts - Comment"
                            SetFonts("Identifier", fHeader, MemberKind)
                            DrawText(strCurrentToken)
                        ' Connection analysis runs at most once per statement, on the first
                        ' attribute or word token, as fAttributes records, and it receives the
                        ' whole statement with its tokens.
                        Case "<"
                            If g_objOptions.PrintConnections Then
                                If Not g_objDrawConnections Is Nothing Then
                                    COMPONENT = "Filter pairing keywords - " & strCurrentToken
                                    If Not fAttributes Then
                                        fAttributes = True
                                        g_objDrawConnections.AnalyseVBStatementForConnections(statement, vbTokens)
                                    End If
                                End If
                            End If

                            SetFonts("Attributes", fHeader, MemberKind)
                            DrawText(strCurrentToken)

                        Case "'"
                            Buffer = strCurrentToken
                            ' Spaces are removed before the page-break test, so a tag written with
                            ' spaces inside the brackets still matches; the column-break test uses
                            ' the token as written and applies only with more than one column.
                            Buffer = Replace(Buffer, " ", "")

                            If Main.Includes(Buffer, "<PageBreak>") Or Main.Includes(Buffer, "<NextPage>") Or Main.Includes(Buffer, "<NewPage>") Then
                                ' NewPage(False) breaks only when the current page already has
                                ' lines. The number column is drawn again at the top of the new
                                ' page, which advances g_LineNumber a second time for this source
                                ' line.
                                NewPage(False)
                                OutputLineNumber()
                                g_CurrentPageIsBlank = False
                            ElseIf (Main.Includes(strCurrentToken, "<ColumnBreak>") Or Main.Includes(strCurrentToken, "<NewColumn>") Or Main.Includes(strCurrentToken, "<NextColumn>")) And (g_objOptions.Columns > 1) Then
                                NewColumn()
                                OutputLineNumber()
                                g_CurrentPageIsBlank = False
                            End If
                            COMPONENT = "Set fonts - Comment"
                            SetFonts("Comment", fHeader, MemberKind)

                            If strCurrentToken <> "" Then
                                strWords = Split(strCurrentToken, " ")
                                ' Each word is drawn with a trailing space, so wrapping falls
                                ' between words.
                                For lngIndex = CType(LBound(strWords), Long) To UBound(strWords)
                                    DrawText(strWords(CType(lngIndex, Integer)) & " ")
                                Next lngIndex
                            End If

                            If Main.Includes(strCurrentToken, "<Img") Then
                                ' The image path is the text after "SRC=" up to ">", with
                                ' surrounding double quotes removed. A path that does not exist as
                                ' given is tried relative to the folder of the printed project's
                                ' file.
                                strBuffer = Main.After(strCurrentToken, "<Img ")
                                strPath = Main.After(strBuffer, "SRC=")
                                Buffer = Main.Before(strPath, ">")
                                If Main.StartsWith(Buffer, Chr(&H22)) Then
                                    Buffer = Main.After(Buffer, Chr(&H22))
                                End If
                                If Main.EndsWith(Buffer, Chr(&H22)) Then
                                    Buffer = Main.Before(Buffer, Chr(&H22))
                                End If

                                ' A path not found as written is joined to the folder part of
                                ' g_CurrentProject.FullName; if that file is missing too, the tag
                                ' appears only as comment text.
                                If Not (System.IO.File.Exists(Buffer)) Then
                                    Buffer = Main.ParsePath(g_CurrentProject.FullName, Main.ParseParts.DrvDir) & "\" & Buffer
                                End If
                                If System.IO.File.Exists(Buffer) Then
                                    DrawPara("")
                                    With g_vsPrinter
                                        .Styles.Apply("LineNumber")
                                        ' The picture starts at the left margin, or past a
                                        ' seven-digit-wide number column when line numbers are
                                        ' printed, measured in the LineNumber style applied just
                                        ' above.
                                        X1 = CType(.MarginLeft, Long)
                                        If g_objOptions.PrintLineNumbers Then
                                            X1 = CType(.MarginLeft + getTextWidth("9999999"), Long)
                                        End If
                                        ' Empty paragraphs before and after place the picture on
                                        ' lines of its own below the comment.
                                        ExportPicture(X1, Buffer, True)
                                    End With

                                    DrawPara("")
                                End If
                            End If

                        Case Chr(&H22) ' Close "
                            COMPONENT = "Set fonts - Comment"
                            SetFonts("String", fHeader, MemberKind)


                            If strCurrentToken <> "" Then
                                strWords = Split(strCurrentToken, " ")
                                For lngIndex = CType(LBound(strWords), Long) To UBound(strWords)
                                    DrawText(strWords(CType(lngIndex, Integer)) & " ")
                                Next lngIndex
                            End If

                        ' Digits and "&" start numeric and hex tokens, which are drawn in the
                        ' Constant style.
                        Case 0 To 9, "&"
                            COMPONENT = "Set fonts - Comment"
                            SetFonts("Constant", fHeader, MemberKind)
                            COMPONENT = "Draw Numeric text - " & strCurrentToken
                            DrawText(strCurrentToken)

                        ' Words and # tokens: a keyword gets the Keyword style unless the token
                        ' before it is "." or "!", so a member whose name is also a keyword stays
                        ' in the identifier style.
                        Case "a" To "z", "A" To "Z", "_", "#"
                            fProcessed = False

                            If g_objKeywords.isKeyword(strCurrentToken) And (m_PreviousToken <> ".") And (m_PreviousToken <> "!") Then
                                SetFonts("Keyword", fHeader, MemberKind)
                                If g_objOptions.PrintConnections Then
                                    fProcessed = g_objKeywords.ConnectionStart Or g_objKeywords.ConnectionMiddle = True Or g_objKeywords.ConnectionEnd = True
                                End If
                            Else
                                SetFonts("Identifier", fHeader, MemberKind)
                                ' Every identifier that starts with a letter is added to
                                ' m_indexEntries with itself as both key and value, so the
                                ' procedure index also lists variables and types. ContainsKey uses
                                ' the SortedList's comparer, which Option Compare Text does not
                                ' affect.
                                If Not (m_indexEntries.ContainsKey(strCurrentToken)) Then
                                    Select Case Char.IsLetter(strCurrentToken.Chars(0))
                                        Case True
                                            m_indexEntries.Add(strCurrentToken, strCurrentToken)
                                    End Select
                                End If

                            End If

                            If g_objOptions.PrintConnections Then
                                If Not g_objDrawConnections Is Nothing Then
                                    COMPONENT = "Filter pairing keywords - " & strCurrentToken
                                    If Not fAttributes Then
                                        fAttributes = True
                                        g_objDrawConnections.AnalyseVBStatementForConnections(statement, vbTokens)
                                    End If
                                End If
                            End If


                            DrawText(strCurrentToken)

                        ' Punctuation and any other token, drawn in the Identifier style; empty
                        ' strings are skipped.
                        Case Else
                            COMPONENT = "Set fonts - Comment"
                            SetFonts("Identifier", fHeader, MemberKind)
                            If strCurrentToken <> "" Then
                                DrawText(strCurrentToken)
                            End If

                    End Select
                    COMPONENT = "Get next token"
                    strCurrentToken = GetNextToken(vbTokens, iTokenIndex)
                Loop
            End If


        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Function

    'GetNextToken
    Private Function GetNextToken(ByVal Tokens() As String, ByRef TokenIndex As Long) As String
        Dim strBuffer As String
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "GetNextToken")
            ' Nothing, as for a blank line, and reading past the last token both give vbCr, so the
            ' drawing loop in OutputVBStatement meets an end marker.
            If Tokens Is Nothing Then
                GetNextToken = vbCr
                Exit Function
            End If
            TokenIndex = TokenIndex + 1
            If TokenIndex > UBound(Tokens) Then
                GetNextToken = vbCr
                Exit Function
            End If
            ' Before token n is returned, token n − 1 is stored in m_PreviousToken; e.g. for
            ' "obj", ".", "Name" the call returning "Name" sets it to ".".
            If TokenIndex > 0 Then
                m_PreviousToken = Tokens(CType(TokenIndex - 1, Integer))
            End If
            GetNextToken = Tokens(CType(TokenIndex, Integer))
        Catch ex As System.Exception
            GetNextToken = vbCr
        End Try
    End Function

    ' call with "" to close the coutr and a string of text to add to the page
    Friend Sub DrawPara(ByVal Text As String)
        ' Ends the current paragraph with Text, trimmed, as its content. CalcParagraph measures it
        ' first and a new page starts if it would cross the bottom margin; nothing is drawn once
        ' printing is cancelled, and each call that draws marks the run as having produced output.
        Dim COMPONENT As String

        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "DrawPara")

            If Not g_fCancelPrinting Then
                g_SomeOutputGenerated = True
                With Main.g_vsPrinter
                    ' Figure out how much space we need
                    .CalcParagraph = Text
                    ' E.g. CurrentY 14900 + TextHei 300 = 15200 is more than PageHeight 15840 −
                    ' MarginBottom 720 = 15120, so the paragraph goes to a new page.
                    If .CurrentY + .TextHei > .PageHeight - .MarginBottom Then
                        NewPage(False)
                        ' GetMargins refreshes X1 and X2 for the new page before CurrentX is put
                        ' back at the left margin.
                        .GetMargins()
                        .CurrentX = .X1
                    End If
                    ' Callers pass " " to end a line with no text; Trim turns it into an empty
                    ' paragraph.
                    .Paragraph = Trim$(Text)
                End With
                g_CurrentPageIsBlank = False
            End If
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    'DrawText
    Friend Sub DrawText(ByVal Text As String)
        ' Writes Text at the current position in the current font without ending the paragraph.
        ' Text that fits in the space left is written as it is; text wider than a whole line is
        ' split into single characters, each drawn through this method again; anything else starts
        ' a new line, begun with the continuation marker while a code line is printing, and is
        ' written there.
        Dim COMPONENT As String

        Dim lngLineWidth As Long
        Dim lngSpaceLeft As Long
        Dim iLoop As Long
        Dim fBold As Boolean
        Dim fItalic As Boolean
        Dim strName As String
        Dim lngSize As Long
        Dim ObjColor As System.Drawing.Color
        Dim lngLen As Long
        Dim intIndex As Integer
        Dim strBuffer As String
        Dim lngIndentSize As Integer

        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "DrawText")
            If Text = "" Then Exit Sub
            If g_fCancelPrinting Then Exit Sub


            With g_vsPrinter
                .GetMargins()
                ' lngLineWidth is the width of a full line less the line-number column.
                ' lngSpaceLeft is the space left on the current line.
                lngLineWidth = CType(.X2 - .X1 - m_LineNumberMargin, Long)
                lngSpaceLeft = CType(.X2 - .CurrentX, Long)
                ' E.g. margins X1 1440 and X2 10800 with no number column give a line width of
                ' 9360; at CurrentX 10000 only 800 is left, so a word 1200 wide moves to the next
                ' line, while a string 9500 wide is split character by character.
                If getTextWidth(Text) > lngSpaceLeft Then
                    ' Save off Current Font information
                    fBold = .FontBold
                    fItalic = .FontItalic
                    strName = .FontName
                    lngSize = CType(.FontSize, Long)
                    ObjColor = .TextColor

                    If getTextWidth(Text) >= lngLineWidth Then
                        For iLoop = 1 To Len(Text)
                            DrawText(Mid$(Text, CType(iLoop, Integer), 1))
                        Next iLoop
                    Else

                        ' Setting Paragraph to an empty string ends the current printed line.
                        .Paragraph = ""                    ' Start a new paragraph

                        ' A continuation line gets five blanks in the LineNumber style where the
                        ' number would be (none without numbers), a marker character in 8-point
                        ' Times New Roman, then the indent.
                        If m_PrintingCodeLine Then
                            If g_objOptions.PrintLineNumbers Then
                                strBuffer = "     "
                            Else
                                strBuffer = ""
                            End If
                            .Styles.Apply("LineNumber")
                            .CtlText = strBuffer
                            .FontName = "Times New Roman"
                            .FontSize = 8
                            .TextColor = Color.Black  ' Reset color from line number style 
                            .CtlText = Chr(&HBB)
                            .Styles.Apply("LineNumber")
                            If g_objOptions.UseVBIndentSize Then
                                lngIndentSize = g_objOptions.GetVBIndentSize
                            Else
                                lngIndentSize = g_objOptions.IndentSize
                            End If
                            ' The continuation indent is one and a half indent sizes deeper than
                            ' the statement: level 0 with size 4 gives 4 + 4 + 2 = 10 spaces and
                            ' level 2 gives 8 + 4 + 2 = 14. CInt rounds halves to even, so size 3
                            ' at level 0 gives 7.5, rounded to 8.
                            If m_CurrentIndent <= 0 Then
                                strBuffer = Space(CInt(lngIndentSize + lngIndentSize + (lngIndentSize / 2)))
                            Else
                                strBuffer = Space(CType((m_CurrentIndent * lngIndentSize + lngIndentSize + (lngIndentSize / 2)), Integer))
                            End If
                            .CtlText = strBuffer
                        End If
                        ' Restore Font information
                        .FontName = strName
                        .FontSize = CType(lngSize, Single)
                        .FontBold = fBold
                        .FontItalic = fItalic
                        .TextColor = ObjColor
                        .CtlText = Text
                    End If
                Else
                    .CtlText = Text
                End If
            End With
            ' Marks the page as used so the next NewColumn call breaks away from it.
            g_CurrentPageIsBlank = False
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub


    'GetNextCharHeight
    Private Function GetNextCharHeight() As Long
        ' Measures one line of the current font with CalcText, which sets TextHei.
        g_vsPrinter.CalcText = "A"
        GetNextCharHeight = CType(g_vsPrinter.TextHei, Long)
    End Function

    'IsLabel
    Public Function IsLabel(ByVal Label As String) As Boolean
        ' Accepts text that, once trimmed, has at least two characters, starts with a letter, ends
        ' with a colon, holds only letters, digits 1 to 9 and underscores before the colon, and is
        ' not a keyword without the colon. E.g. "Retry1:" passes, "Else:" fails as a keyword, "x =
        ' 1:" fails at the space and "Step0:" fails because 0 lies outside the digit range. An
        ' exception gives False.
        Dim COMPONENT As String
        Dim fReturnValue As Boolean
        Dim strChar As String
        Dim strBuffer As String
        Dim intPosX As Integer
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "IsLabel")

            fReturnValue = True

            strBuffer = Trim(Label)
            With g_objKeywords
                If .isKeyword(Before(strBuffer, ":")) Then
                    fReturnValue = False
                ElseIf Len(strBuffer) < 2 Then
                    fReturnValue = False
                Else
                    strChar = Mid$(strBuffer, 1, 1)
                    Select Case strChar
                        Case "a" To "z", "A" To "Z"
                            If EndsWith(strBuffer, ":") Then
                                fReturnValue = True
                                strChar = ""
                                Do While True
                                    strChar = Mid$(strBuffer, 1, 1)
                                    Select Case strChar
                                        Case "a" To "z", "A" To "Z", "1" To "9", "_"
                                            strBuffer = Mid$(strBuffer, 2)
                                        Case ":"
                                            Exit Do
                                        Case Else
                                            fReturnValue = False
                                            Exit Do
                                    End Select
                                Loop
                            Else
                                fReturnValue = False
                            End If
                        Case Else
                            fReturnValue = False
                    End Select
                End If

                IsLabel = fReturnValue
            End With

        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Function

    'SetFonts
    Friend Sub SetFonts(ByVal FontFor As String, ByVal Header As Boolean, ByVal Kind As EnvDTE.vsCMElement)
        ' Applies the printer style named FontFor or, for declaration lines (Header True), the
        ' ProcedureHeader, NamespaceHeader or ClassModuleHeader style by element kind. Every
        ' branch takes the text colour from the FontFor entry of the Fonts options when colour
        ' printing is on and uses black otherwise, so a header keeps the colour of its token type.
        Dim COMPONENT As String

        Dim iLoop As Long
        Dim fBold As Boolean
        Dim fItalic As Boolean
        Dim strName As String
        Dim lngSize As Long
        Dim ObjColor As System.Drawing.Color
        Dim lngLen As Long
        Dim intIndex As Integer
        Dim FontData As clsFont
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "SetFonts")

            If (0 <> 0) Then
                Exit Sub
            Else

                ' The font entry is read on every call; it supplies only the colour, while the
                ' rest of the look comes from the style built by UpdatePrinterStyles.
                FontData = CType(g_objOptions.Fonts.Item(FontFor), clsFont)

                If Header Then
                    Select Case Kind
                        ' Structures share the procedure header style with functions and
                        ' properties; any other kind falls back to the token's own style.
                        Case EnvDTE.vsCMElement.vsCMElementProperty, EnvDTE.vsCMElement.vsCMElementFunction, EnvDTE.vsCMElement.vsCMElementStruct
                            g_vsPrinter.Styles.Apply("ProcedureHeader")
                            If g_objOptions.ColorPrinting Then
                                g_vsPrinter.TextColor = FontData.Color
                            Else
                                g_vsPrinter.TextColor = Color.Black
                            End If
                        Case EnvDTE.vsCMElement.vsCMElementNamespace
                            g_vsPrinter.Styles.Apply("NamespaceHeader")
                            If g_objOptions.ColorPrinting Then
                                g_vsPrinter.TextColor = FontData.Color
                            Else
                                g_vsPrinter.TextColor = Color.Black
                            End If
                        Case EnvDTE.vsCMElement.vsCMElementModule, EnvDTE.vsCMElement.vsCMElementClass
                            g_vsPrinter.Styles.Apply("ClassModuleHeader")
                            If g_objOptions.ColorPrinting Then
                                g_vsPrinter.TextColor = FontData.Color
                            Else
                                g_vsPrinter.TextColor = Color.Black
                            End If

                        Case Else
                            g_vsPrinter.Styles.Apply(FontFor)
                            If g_objOptions.ColorPrinting Then
                                g_vsPrinter.TextColor = FontData.Color
                            Else
                                g_vsPrinter.TextColor = Color.Black
                            End If
                    End Select

                Else
                    g_vsPrinter.Styles.Apply(FontFor)
                    If g_objOptions.ColorPrinting Then
                        g_vsPrinter.TextColor = FontData.Color
                    Else
                        g_vsPrinter.TextColor = Color.Black
                    End If
                End If
            End If
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    'InitialisePrinter
    Friend Sub InitialisePrinter(ByVal Vp As AxVSPrinter7Lib.AxVSPrinter, Optional ByVal OptionsPreview As Boolean = False)
        ' Binds g_vsPrinter to the given control and copies page setup from the options. It clears
        ' every printer style, so UpdatePrinterStyles must run before SetFonts can apply one. With
        ' OptionsPreview the zoom stays limited to 100 and the zoom settings from the options are
        ' not applied.
        Dim COMPONENT As String
        Dim fDeviceSet As Boolean
        Dim iIndex As Long
        Dim strUnits As String
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "InitialisePrinter")

            g_vsPrinter = Vp
            With g_vsPrinter
                Try
                    ' A device name the control rejects is replaced by an empty name instead of
                    ' stopping setup.
                    .Device = Trim$(g_objOptions.Device)
                Catch ex As System.Exception
                    .Device = ""
                End Try

                .PaperSize = g_objOptions.PaperSize
                .Columns = CType(g_objOptions.Columns, Short)
                .AutoRTF = False
                strUnits = g_objOptions.MeasuringSystem
                ' Margins are set as text: the option's number followed by the MeasuringSystem
                ' unit string.
                .MarginTop = CType(g_objOptions.MarginTop, String) & strUnits
                .MarginBottom = CType(g_objOptions.MarginBottom, String) & strUnits
                .MarginLeft = CType(g_objOptions.MarginLeft, String) & strUnits
                .MarginRight = CType(g_objOptions.MarginRight, String) & strUnits
                ' Output starts at the top margin.
                .CurrentY = .MarginTop
                .Orientation = g_objOptions.PageOrientation
                .LineSpacing = g_objOptions.LineSpacing
                .Duplex = g_objOptions.Duplex
                .PrintQuality = g_objOptions.PrintQuality

                ' Settings to speed up preview printing
                .ZoomMax = 100
                .ZoomMin = 25

                If Not OptionsPreview Then
                    .ZoomMax = 400
                    .ZoomMin = 25
                    .Zoom = g_objOptions.Zoom
                    .ZoomMode = g_objOptions.ZoomMode
                End If
                .PageBorder = g_objOptions.PageBorder
                .PenWidth = 1
                .PenColor = Color.Black

                ' Make everything owned by the style engine
                .IndentLeft = 0
                .SpaceAfter = 0
                .ScaleOutput = CType(g_objOptions.ScaleOutput, Short)
                .Styles.Clear()
                .Navigation = CType(7, VSPrinter7Lib.NavigationSettings)
            End With
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    ' Update the Printers Styles 
    ' New styles in Version 1.6
    Friend Sub UpdatePrinterStyles()
        ' Clears all printer styles and rebuilds the fourteen named ones from the Fonts options;
        ' the names must match those passed to SetFonts and Styles.Apply elsewhere. Because each
        ' style is taken from the current font, the printer is left in the last one,
        ' ProjectInformation. It is called again after the cover sheet and the index change
        ' columns and fonts.
        Dim COMPONENT As String
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "UpdatePrinterStyles")
            g_vsPrinter.Styles.Clear()
            Call UpdateStyle("Identifier")
            Call UpdateStyle("Comment")
            Call UpdateStyle("Attributes")
            Call UpdateStyle("LineNumber")
            Call UpdateStyle("PageHeaderFooter")
            Call UpdateStyle("Keyword")
            Call UpdateStyle("ProcedureHeader")
            Call UpdateStyle("String")
            Call UpdateStyle("NamespaceHeader")
            Call UpdateStyle("ClassModuleHeader")
            Call UpdateStyle("Constant")
            Call UpdateStyle("Default")
            Call UpdateStyle("TOC")
            Call UpdateStyle("ProjectInformation")
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    '   Sets custom font into the Style
    Friend Sub UpdateStyle(ByVal FontsFor As String)
        ' Makes the printer's current font the one stored under FontsFor and then adds a style of
        ' the same name; the style is added right after SetFont so that it is taken from that
        ' font.
        Dim COMPONENT As String
        Dim FontData As clsFont
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "UpdateStyle")
            FontData = CType(g_objOptions.Fonts.Item(FontsFor), clsFont)
            With FontData
                SetFont(.Name, .Size, .Color, .Bold, .Italic, .Underline)
            End With
            g_vsPrinter.Styles.Add(FontsFor, CType(1, VSPrinter7Lib.StyleFlagsSettings))
            FontData = Nothing
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    'SetFont
    Friend Sub SetFont(ByVal fntName As String, ByVal fntSize As Integer, ByVal fntColor As System.Drawing.Color, ByVal fntBold As Boolean, ByVal fntItalic As Boolean, ByVal fntUnderline As Boolean)
        ' Sets the printer's current font; the colour is applied only when colour printing is on,
        ' and text is black otherwise.
        Dim COMPONENT As String
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "SetFont")
            With g_vsPrinter
                .FontName = fntName
                .FontSize = fntSize
                If g_objOptions.ColorPrinting Then
                    .TextColor = fntColor
                Else
                    .TextColor = Color.Black
                End If
                .FontBold = fntBold
                .FontItalic = fntItalic
                .FontUnderline = fntUnderline
            End With
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    ' Main entry point
    ' All printing is kicked off here
    Friend Sub OutputSourceCode(ByVal OutputType As VSNetcodePrint.Main.enOutputType, Optional ByVal CodeElements As Microsoft.VisualBasic.Collection = Nothing)

        ' Runs one complete print, preview or export. It checks that no other operation is
        ' running, sets up the printer, prints what PrintWhat selects, adds the TOC and cover
        ' sheet, then prints, converts or leaves the preview open. Every exit inside the Try,
        ' including the cancelled dialogs, runs the Finally block, which resets the operation, the
        ' cancel flag and the export file, unless the call was refused for a run in progress.
        Dim COMPONENT As String
        ' Set only when the call is refused because another run is active; the Finally block then
        ' leaves that run's state alone.
        Dim fOtherRunInProgress As Boolean

        g_SomeOutputGenerated = False

        Dim intFirstPage As Integer
        Dim intLastPage As Integer
        Dim intTOCStartPage As Integer
        Dim intTOCEndPage As Integer
        Dim lngTotalStartTime As Single
        Dim lngProjStartTime As Single
        Dim lngLineCount As Long
        Dim sDrive As String
        Dim sFolder As String
        Dim sPath As String
        Dim fCancelPrint As Boolean  ' Work around for MsgBox bug in VB.NET
        Dim strMsg As String

        Dim count As Long
        Dim CodeElement As EnvDTE.CodeElement
        Dim StartFromLine As Long
        Dim ProjectItemProgressCounter As Long
        Dim EndLine As String

        Dim Project As EnvDTE.Project
        Dim ProjectItem As EnvDTE.ProjectItem

        Dim sMsg As String
        Dim rect As System.Drawing.Rectangle
        Dim Projects As EnvDTE.Projects
        Dim msgResult As MsgBoxResult
        Dim frmExportFile As VSNetcodePrint.frmExport
        Dim regdialog As VSNetcodePrint.frmRegisterNag
        Dim p As Array
        Dim objStart, objEnd As EnvDTE.EditPoint
        Dim CodeModel As EnvDTE.CodeModel
        Dim SP As EnvDTE.CodeElement
        Dim objPSP As EnvDTE.CodeElement
        Dim ps As EnvDTE.CodeElement
        Dim objDocument As EnvDTE.TextDocument
        Dim cSelection As EnvDTE.TextSelection
        Dim CurrentNamespace As EnvDTE.CodeNamespace
        Dim currentClass As EnvDTE.CodeClass
        Dim currentElement As EnvDTE.CodeElement
        Dim CurrentFunction As EnvDTE.CodeFunction
        Dim ProjItm As EnvDTE.ProjectItem
        Dim ProjLanguage As VSLangProj.prjProjectType
        Dim sExportFile As String
        Dim sFile As String
        Dim sPreviewFile As String
        Dim intTemp As Integer
        Dim lCtr As Long
        Dim SelItemCol As EnvDTE.SelectedItems
        Dim SelItm As EnvDTE.SelectedItem
        Dim objSelection As EnvDTE.TextSelection
        Dim objElement As EnvDTE.CodeElement
        Dim Indent As Boolean
        Dim fPrint As Boolean
        Dim X1 As Long
        Dim fPageHasBeenPrinted As Integer
        Dim s As String


        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "OutputSourceCode")

            ' -1 marks the TOC and cover-sheet pages as not produced; outputTOC and
            ' OutputCoverSheet fill these by reference, and pages are moved only when they are
            ' set.
            intFirstPage = -1
            intLastPage = -1
            intTOCStartPage = -1
            intTOCEndPage = -1


            ' A cancel flag still set from earlier ends the call at once; the Finally block clears
            ' it, so the next call runs.
            If Main.g_fCancelPrinting Then
                g_CurrentOperation = enOperations.NO_OPERATION
                Exit Sub
            End If

            If Main.g_CurrentOperation <> enOperations.NO_OPERATION Then

                Select Case Main.g_CurrentOperation
                    Case Main.enOperations.EXPORT_OPERATION
                        s = "Exporting "
                    Case Main.enOperations.PREVIEW_OPERATION
                        s = "Previewing "
                    Case Main.enOperations.PRINT_OPERATION
                        s = "Printing "
                End Select

                s = s & " is in progress progress"

                MsgBox(s, MsgBoxStyle.Exclamation)
                fOtherRunInProgress = True
                Exit Sub
            End If

            ' A fresh preview form for each run; InitialisePrinter makes its printer control the
            ' shared g_vsPrinter.
            m_fPreview = New frmPreview

            InitialisePrinter(m_fPreview.vsPrinter)

            ' The operation is recorded before any dialog, so a second call made meanwhile is
            ' refused by the check above.
            Select Case OutputType
                Case enOutputType.otExport
                    Main.g_CurrentOperation = enOperations.EXPORT_OPERATION
                Case enOutputType.otPrint
                    Main.g_CurrentOperation = enOperations.PRINT_OPERATION
                Case enOutputType.otPreview
                    Main.g_CurrentOperation = enOperations.PREVIEW_OPERATION
            End Select

            Dim PrintWhat As VSNetcodePrint.Main.enPrintWhat
            PrintWhat = g_objOptions.PrintWhat

            If OutputType = Main.enOutputType.otExport Then
                frmExportFile = New frmExport
                frmExportFile.ShowDialog()
                ' The export dialog leaves Main.g_ExportFile empty when cancelled; the run then
                ' ends and the Finally block resets the state.
                If Main.g_ExportFile = "" Then
                    Main.g_CurrentPrintingMode = enPrinting.PRINTING_NOTHING
                    Main.g_CurrentOperation = enOperations.NO_OPERATION

                    Exit Sub
                End If
            End If

            If OutputType = Main.enOutputType.otPrint Then
                With g_vsPrinter
                    ' PrintDialog returns False when the user cancels, which ends the run the same
                    ' way.
                    If Not .PrintDialog(0) Then
                        Exit Sub
                    End If
                End With
            End If


            ' ensure all access keys are entered
            If Not g_Registered Then
                ' Unregistered copies show the registration dialog before output continues.
                regdialog = New frmRegisterNag
                regdialog.ShowDialog()
            End If

            ' Per-run resets: TOC entries, indentation, the cancel flag, the line counter starting
            ' at 1, the prompt flag, the index start page and the connection stack.
            m_tocEntries.Clear()

            m_objIndent.ResetIndentation = 0

            g_fCancelPrinting = False
            g_LineNumber = 1
            g_Prompted = False

            ' Added for index
            ' Stays out of the lower CASE Statment due to scoping rules with Variables
            ' 
            m_LastPageIndexed = 1

            g_objDrawConnections.UnstackAll()

            g_CurrentPrintingMode = enPrinting.PRINTING_NOTHING


            Select Case OutputType
                Case Main.enOutputType.otExport
                    ' Text for the abort window during export. ExportFile is cleared first so that
                    ' PDF output, made after EndDoc from a saved copy, is not also written
                    ' directly.
                    g_vsPrinter.AbortTextPage = "Now Exporting Page %d to " & Main.g_ExportFile
                    g_vsPrinter.ExportFile = ""

                    ' NEW PDF export option
                    If g_objOptions.ExportFormat <> ExportFormatSettings.vpxPDF Then
                        ' Non-PDF formats are written by the control to g_ExportFile as pages are
                        ' produced, with the navigation bar off except for paged DHTML.
                        g_vsPrinter.ExportFormat = g_objOptions.ExportFormat
                        g_vsPrinter.ExportFile = Main.g_ExportFile
                        g_vsPrinter.NavBar = CType(0, VSPrinter7Lib.NavBarSettings)

                        If g_objOptions.ExportFormat = ExportFormatSettings.vpxPagedDHTML Then
                            ' Test Code for Adding Navigation bar to exported file
                            g_vsPrinter.NavBar = CType(1, VSPrinter7Lib.NavBarSettings)
                            ' Navigation bar HTML for paged DHTML export; the second entry is the
                            ' same bar preceded by two line breaks.
                            g_vsPrinter.ExportNavBar(0) = "<p style=""background-color:#000099"";>" & _
                                "<font face=Wingdings size=2 color=#99CCFF><b> " & _
                                "<a%s style=""color:#99CCFF"">çç</a> " & _
                                "<a%s style=""color:#99CCFF"">ç</a> </b></font>" & _
                                "<font face=Tahoma size=2 color=#99CCFF>|" & _
                                "<b>&nbsp;&nbsp;&nbsp;&nbsp;Page %d of %d&nbsp;&nbsp;&nbsp;&nbsp;</b>|</font>" & _
                                "<font face=Wingdings size=2 color=#99CCFF><b> " & _
                                "<a%s style=""color:#99CCFF"">è</a> " & _
                                "<a%s style=""color:#99CCFF"">èè</a> </b></font></p>"
                            g_vsPrinter.ExportNavBar(1) = "<br><br>" & g_vsPrinter.ExportNavBar(0)
                        End If

                    End If

                    ' Preview code as well for fast rendering
                    g_vsPrinter.AbortWindow = True
                    g_vsPrinter.Preview = True

                Case Main.enOutputType.otPrint
                    With g_vsPrinter
                        .AbortWindow = False
                        .AbortTextPage = "Now Printing Page %d"

                        ' Minimised Preview window positioning
                        With m_fPreview
                            ' The form is cut down to its progress panel and centred on the
                            ' primary screen, e.g. a screen 1080 high and a form 200 high give Top
                            ' = 440.
                            rect = Screen.PrimaryScreen.Bounds
                            .FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
                            .Width = .pnlProgress.Width
                            .Height = .pnlProgress.Height
                            .Top = CType((rect.Height - m_fPreview.Height) / 2, Integer)
                            .Left = CType((rect.Width - m_fPreview.Width) / 2, Integer)
                        End With
                    End With

                Case Main.enOutputType.otPreview
                    With g_vsPrinter
                        .Preview = True
                    End With
            End Select


            ' Runs the registration check; its result is not used here, but g_Registered decides
            ' later whether all pages or only the first three are printed.
            ChabiCheck()

            ' Project Detaild and Project Item Details are printed in Landscape mode
            If PrintWhat = Main.enPrintWhat.pwProjectDetails Or PrintWhat = Main.enPrintWhat.pwSolutionDetails Then
                ' Detail reports override the orientation that InitialisePrinter took from the
                ' options.
                g_vsPrinter.Orientation = VSPrinter7Lib.OrientationSettings.vpxOrientLandscape
            End If

            ' Styles are built after StartDoc and before any output, so SetFonts finds them.
            g_vsPrinter.StartDoc()
            UpdatePrinterStyles()

            Select Case PrintWhat

                ' Project details: without an active document the active solution projects are
                ' used, asking before processing more than one; with one, its containing project
                ' is used. CheckLanguage returning an empty string means the project is VB or C#
                ' and that language is licensed.
                Case Main.enPrintWhat.pwProjectDetails

                    If IsNothing(g_objDTE.ActiveDocument) Then
                        If IsNothing(g_objDTE.ActiveSolutionProjects) Then
                            MsgBox("Unable to determine current project", MsgBoxStyle.Exclamation)
                            ' Exit Select skips to the closing steps with nothing generated, so
                            ' the document is discarded.
                            Exit Select
                        End If
                        p = CType(g_objDTE.ActiveSolutionProjects, Array)
                        If p.Length = 0 Then
                            MsgBox("Unable to determine current project", MsgBoxStyle.Exclamation)
                            Exit Select
                        Else
                            m_fPreview.Show()
                            If p.Length > 1 Then
                                strMsg = "There are " & CType(p.Length, String) & " active projects." & " Do you want to process all the active projects?"
                                intTemp = CType(MsgBox(strMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo), Integer)
                                If intTemp = MsgBoxResult.Yes Then
                                    ' A No answer prints nothing for this choice.
                                    For Each Project In CType(g_objDTE.ActiveSolutionProjects, Array)
                                        If CheckLanguage(Project) = "" Then
                                            OutputProjectDetails(Project)
                                        End If
                                        If g_fCancelPrinting Then
                                            Exit For
                                        End If
                                    Next
                                End If
                                ' Fetch active project
                            Else
                                Project = CType(p.GetValue(0), EnvDTE.Project)
                                If CheckLanguage(Project) = "" Then
                                    OutputProjectDetails(Project)
                                End If
                            End If
                        End If
                    Else
                        ' TypeOf is False when the document has no project item, and then nothing
                        ' is printed.
                        If TypeOf g_objDTE.ActiveDocument.ProjectItem Is EnvDTE.ProjectItem Then
                            ' use active document
                            Project = g_objDTE.ActiveDocument.ProjectItem.ContainingProject
                            If CheckLanguage(Project) = "" Then
                                m_fPreview.Show()

                                OutputProjectDetails(g_objDTE.ActiveDocument.ProjectItem.ContainingProject)
                            End If
                        End If
                    End If


                Case Main.enPrintWhat.pwSolutionDetails

                    If g_objDTE Is Nothing Then
                        MsgBox("VS.NETcodePrint is not yet initialised", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If
                    If g_objDTE.Solution Is Nothing Then
                        MsgBox("There is no solution available for processing", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If

                    m_fPreview.Show()
                    OutputSolutionDetails()

                Case Main.enPrintWhat.pwCurrentSolution
                    If g_objDTE Is Nothing Then
                        MsgBox("VS.NETcodePrint is not yet initialised", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If
                    If g_objDTE.Solution Is Nothing Then
                        MsgBox("There is no solution available for processing", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If

                    m_fPreview.Show()
                    ' Prints every project of the solution; an index set to follow the solution is
                    ' printed once at the end.
                    OutputProjects(g_objDTE.Solution.Projects())
                    If g_objOptions.PrintProcedureIndex = Main.enPrintProcedureIndex.pxa_END_OF_SOLUTION Then
                        OutputIndex()
                    End If

                Case Main.enPrintWhat.pwCurrentSelection
                    If g_objDTE Is Nothing Then
                        MsgBox("VS.NETcodePrint is not yet initialised", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If
                    If g_objDTE.ActiveDocument Is Nothing Then
                        MsgBox("There is no active document in this solution to process", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If
                    objSelection = CType(g_objDTE.ActiveDocument.Selection, EnvDTE.TextSelection)
                    If objSelection Is Nothing Then
                        MsgBox("There is no selection in this document to process", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If
                    ' Check that the language is not C#
                    If CheckLanguage(g_objDTE.ActiveDocument.ProjectItem.ContainingProject) <> "" Then
                        Exit Select
                    End If

                    m_fPreview.Show()

                    ' The current project globals are set from the active document because the
                    ' cover sheet and image paths read them.
                    g_CurrentProjectItem = g_objDTE.ActiveDocument.ProjectItem
                    g_CurrentProject = g_CurrentProjectItem.ContainingProject
                    g_CurrentSolution = g_CurrentProject.DTE.Solution

                    ' PrepareNewPage draws the watermark and the header and footer before the
                    ' first line.
                    PrepareNewPage()
                    PrintSelection(objSelection)


                Case Main.enPrintWhat.pwCurrentNamespace

                    If g_objDTE Is Nothing Then
                        MsgBox("VS.NETcodePrint is not yet initialised", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If
                    If g_objDTE.ActiveDocument Is Nothing Then
                        MsgBox("There is no active document in this solution to process", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If
                    objSelection = CType(g_objDTE.ActiveDocument.Selection, EnvDTE.TextSelection)
                    If objSelection Is Nothing Then
                        MsgBox("There is no current Namespace at the current point to process", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If

                    ' Check that the language is not C#
                    If CheckLanguage(g_objDTE.ActiveDocument.ProjectItem.ContainingProject) <> "" Then
                        Exit Select
                    End If

                    g_CurrentProjectItem = g_objDTE.ActiveDocument.ProjectItem
                    g_CurrentProject = g_CurrentProjectItem.ContainingProject
                    g_CurrentSolution = g_CurrentProject.DTE.Solution

                    m_fPreview.Show()

                    PrepareNewPage()
                    ' The namespace is printed from the caret position through
                    ' OutputCurrentNamespace.
                    OutputCurrentNamespace(g_CurrentProjectItem, objSelection)

                Case Main.enPrintWhat.pwCurrentClass

                    If g_objDTE Is Nothing Then
                        MsgBox("VS.NETcodePrint is not yet initialised", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If
                    If g_objDTE.ActiveDocument Is Nothing Then
                        MsgBox("There is no active document in this solution to process", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If
                    objSelection = CType(g_objDTE.ActiveDocument.Selection, EnvDTE.TextSelection)
                    If objSelection Is Nothing Then
                        MsgBox("There is no current class in this document to process", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If

                    ' Check that the language is not C#
                    If CheckLanguage(g_objDTE.ActiveDocument.ProjectItem.ContainingProject) <> "" Then
                        Exit Select
                    End If

                    g_CurrentProjectItem = g_objDTE.ActiveDocument.ProjectItem
                    g_CurrentProject = g_CurrentProjectItem.ContainingProject
                    g_CurrentSolution = g_CurrentProject.DTE.Solution

                    m_fPreview.Show()

                    PrepareNewPage()
                    ' The class enclosing the caret is printed through OutputCurrentClass.
                    OutputCurrentClass(g_CurrentProjectItem, objSelection)


                Case Main.enPrintWhat.pwCurrentProcedure

                    If g_objDTE Is Nothing Then
                        MsgBox("VS.NETcodePrint is not yet initialised", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If
                    If g_objDTE.ActiveDocument Is Nothing Then
                        MsgBox("There is no active document in this solution to process", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If
                    objSelection = CType(g_objDTE.ActiveDocument.Selection, EnvDTE.TextSelection)
                    If objSelection Is Nothing Then
                        MsgBox("There is no current procedure at the current point in this document to process", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If

                    ' Check that the language is not C#
                    If CheckLanguage(g_objDTE.ActiveDocument.ProjectItem.ContainingProject) <> "" Then
                        Exit Select
                    End If

                    g_CurrentProjectItem = g_objDTE.ActiveDocument.ProjectItem
                    g_CurrentProject = g_CurrentProjectItem.ContainingProject
                    g_CurrentSolution = g_CurrentProject.DTE.Solution

                    m_fPreview.Show()

                    PrepareNewPage()
                    ' The procedure enclosing the caret is printed through OutputCurrentProcedure.
                    OutputCurrentProcedure(g_CurrentProjectItem, objSelection)

                Case Main.enPrintWhat.pwSelectedProjectItems

                    If g_objDTE Is Nothing Then
                        MsgBox("VS.NETcodePrint is not yet initialised", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If

                    SelItemCol = g_objDTE.SelectedItems
                    If SelItemCol Is Nothing Then
                        MsgBox("There are no selected Project Items to process", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If


                    SelItm = SelItemCol.Item(1)

                    m_fPreview.Show()

                    ' The first selected item's Collection holds the whole selection, so the loop
                    ' covers every selected item; entries whose ProjectItem is Nothing fail the
                    ' TypeOf test and are skipped.
                    For Each SelItm In SelItm.Collection
                        If TypeOf SelItm.ProjectItem Is EnvDTE.ProjectItem Then
                            ' Check that the language is not C#
                            If CheckLanguage(SelItm.ProjectItem.ContainingProject) = "" Then
                                OutputProjectItem(SelItm.ProjectItem)
                            End If
                            If g_fCancelPrinting Then
                                Exit For
                            End If
                        End If
                    Next

                Case Main.enPrintWhat.pwCurrentProjectItem

                    If g_objDTE Is Nothing Then
                        MsgBox("VS.NETcodePrint is not yet initialised", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If
                    If IsNothing(g_objDTE.ActiveDocument) Then
                        MsgBox("Unable to determine current project item", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If

                    ' Check that the language is not C#
                    If CheckLanguage(g_objDTE.ActiveDocument.ProjectItem.ContainingProject) = "" Then
                        m_fPreview.Show()
                        ' The active document's project item is printed through OutputProjectItem,
                        ' which also recurses into folders.
                        OutputProjectItem(g_objDTE.ActiveDocument.ProjectItem)
                    End If

                Case Main.enPrintWhat.pwSelectedProjects

                    If g_objDTE Is Nothing Then
                        MsgBox("VS.NETcodePrint is not yet initialised", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If
                    If g_objDTE.ActiveSolutionProjects Is Nothing Then
                        MsgBox("Unable to determine selected projects", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If
                    m_fPreview.Show()
                    ' Each selected project is printed in turn through OutputProject.
                    For Each Project In g_objDTE.ActiveSolutionProjects
                        If CheckLanguage(Project) = "" Then
                            OutputProject(Project)
                        End If
                    Next

                Case Main.enPrintWhat.pwCurrentProject
                    If IsNothing(g_objDTE.ActiveDocument) Then
                        If IsNothing(g_objDTE.ActiveSolutionProjects) Then
                            MsgBox("Unable to determine current project", MsgBoxStyle.Exclamation)
                            Exit Select
                        End If
                        p = CType(g_objDTE.ActiveSolutionProjects, Array)
                        If p.Length = 0 Then
                            MsgBox("Unable to determine current project", MsgBoxStyle.Exclamation)
                            Exit Select
                        Else
                            m_fPreview.Show()
                            If p.Length > 1 Then
                                strMsg = "There are " & CType(p.Length, String) & " active projects." & " Do you want to process all the active projects?"
                                intTemp = CType(MsgBox(strMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo), Integer)
                                If intTemp = MsgBoxResult.Yes Then
                                    For Each Project In CType(g_objDTE.ActiveSolutionProjects, Array)
                                        If CheckLanguage(Project) = "" Then
                                            OutputProject(Project)
                                        End If
                                        If g_fCancelPrinting Then
                                            Exit For
                                        End If
                                    Next
                                End If
                                ' Fetch active project
                            Else
                                Project = CType(p.GetValue(0), EnvDTE.Project)
                                If CheckLanguage(Project) = "" Then
                                    OutputProject(Project)
                                End If
                            End If
                        End If
                    Else

                        If TypeOf g_objDTE.ActiveDocument.ProjectItem Is EnvDTE.ProjectItem Then
                            ' use active document
                            Project = g_objDTE.ActiveDocument.ProjectItem.ContainingProject
                            If CheckLanguage(Project) = "" Then
                                m_fPreview.Show()
                                OutputProject(g_objDTE.ActiveDocument.ProjectItem.ContainingProject)
                            End If
                        End If
                    End If

                ' Prints the CodeElements passed in by the caller, which must not be Nothing for
                ' this choice. Each element restarts line numbering at 1, starts at its own first
                ' line, has no project-item progress and is followed by an empty paragraph.
                Case Main.enPrintWhat.pwCustomSelection  ' We are not using a property of the CodeElement
                    If g_objDTE Is Nothing Then
                        MsgBox("VS.NETcodePrint is not yet initialised", MsgBoxStyle.Exclamation)
                        Exit Select
                    End If

                    m_fPreview.Show()

                    For Each CodeElement In CodeElements
                        StartFromLine = -1
                        ProjectItemProgressCounter = -1
                        g_LineNumber = 1
                        OutputCodeElement(CodeElement, StartFromLine, ProjectItemProgressCounter)

                        DrawPara("")
                    Next

            End Select


            ' Only a run that drew something is finished; otherwise the document is discarded
            ' below.
            If g_SomeOutputGenerated Then
                Dim iView As Integer
                iView = -1


                'Don't increment Page Numbers of Cover Sheet, Index or TOC
                If Not g_fCancelPrinting Then
                    ' A TOC is added only for the project and project-item choices, and not after
                    ' a cancel.
                    If Main.g_objOptions.PrintWhat = enPrintWhat.pwCurrentSolution Or Main.g_objOptions.PrintWhat = enPrintWhat.pwSelectedProjects Or Main.g_objOptions.PrintWhat = enPrintWhat.pwCurrentProject Or Main.g_objOptions.PrintWhat = enPrintWhat.pwSelectedProjectItems Or Main.g_objOptions.PrintWhat = enPrintWhat.pwCurrentProjectItem Then

                        If g_objOptions.PrintToc Then
                            Call outputTOC(intTOCStartPage, intTOCEndPage)
                        End If
                    End If
                End If

                ' The cover sheet is printed after the TOC, at the end of the document, and moved
                ' to the front below.
                If g_objOptions.CoverSheetFileName <> "" Then
                    OutputCoverSheet(intFirstPage, intLastPage)
                End If

                g_vsPrinter.EndDoc()

                ' Move pages for Cover sheet TOC and Procedure Index
                If intTOCStartPage <> -1 Then
                    ' MovePages with True moves the TOC pages to the start, and the cover sheet is
                    ' moved afterwards, so it ends up first: body on pages 1 to 20, TOC on 21 and
                    ' 22 and cover on 23 become cover 1, TOC 2 and 3, body 4 to 23.
                    If intTOCEndPage >= 0 Then
                        g_vsPrinter.MovePages(intTOCStartPage, intTOCEndPage, True)
                    End If
                End If

                'move Cover Sheet to start of the document just after the Index (if that is Present)
                If intFirstPage <> -1 Then
                    If intLastPage >= 0 Then
                        g_vsPrinter.MovePages(intFirstPage, intLastPage, True)
                    End If
                End If


                ' The PDF code does not render the PDF file under preview due to a mismatch between 7,4 and 7,01 versions of VSPrintet7Lib
                If g_ExportFile <> "" And g_objOptions.ExportFormat = ExportFormatSettings.vpxPDF Then
                    ' PDF export: the finished document is saved to a temporary file and converted
                    ' into g_ExportFile by the preview form's PDF component; on failure the
                    ' message is shown and g_ExportFile is cleared so the file is not opened
                    ' below.
                    If g_vsPrinter.PageCount > 0 Then
                        Try
                            g_vsPrinter.EndDoc()

                            Dim tmpfile As String = System.IO.Path.GetTempFileName

                            g_vsPrinter.SaveDoc(tmpfile)
                            m_fPreview.vsPDF.ConvertFile(tmpfile, g_ExportFile)


                        Catch exPDF As System.Exception
                            MsgBox("Failure to convert output to PDF. " & vbCr & "Error = '" & exPDF.ToString & "'." & vbCr & vbCr & " File name = ' " & g_ExportFile & "'" & vbCr & vbCr & "Please make sure that the file is not currently open.", MsgBoxStyle.Critical)
                            g_ExportFile = ""
                        End Try
                    End If
                End If


                ' The exported file is opened only when a name remains and ViewExportedFile is
                ' set; the preview form is then closed.
                If Trim(g_ExportFile) <> "" And g_objOptions.ViewExportedFile Then
                    Call ViewExportedFile(g_ExportFile)
                    m_fPreview.Close()
                End If

                If Main.g_CurrentOperation = enOperations.PRINT_OPERATION Then
                    Dim copies As Long
                    copies = 1
                    Dim startPage As Long
                    startPage = 1
                    Dim Endpage As Long
                    Endpage = 1
                    Dim current As Boolean
                    current = False

                    ' Registered copies print the whole document, otherwise only pages 1 to 3; the
                    ' control is hidden while PrintDoc runs.
                    If Main.g_Registered Then
                        g_vsPrinter.Visible = False
                        g_vsPrinter.PrintDoc(False)
                        g_vsPrinter.Visible = True
                    Else
                        ' Demo Version - print the first three pages only
                        Endpage = 3
                        g_vsPrinter.Visible = False
                        g_vsPrinter.PrintDoc(False, 1, Endpage)
                        g_vsPrinter.Visible = True
                    End If

                End If
                ' Print and export close the form here; a preview leaves it open for the user.
                If Main.g_CurrentOperation <> enOperations.PREVIEW_OPERATION Then
                    m_fPreview.Close()
                End If
            Else

                ' KillDoc discards the pages before EndDoc closes the document.
                g_vsPrinter.KillDoc()
                g_vsPrinter.EndDoc()
            End If
            ' Jumps past the end; the Finally block still runs first.
            GoTo ExitSub

        Catch ex As System.Exception
            ShowError(ex, COMPONENT)

        Finally
            ' A call refused because another run is in progress leaves that run's form and state alone.
            If Not fOtherRunInProgress Then
                ' A run with no output closes and disposes the form.
                If g_SomeOutputGenerated = False Then
                    If Not m_fPreview Is Nothing Then
                        m_fPreview.cmdClose.Text = "&Close"
                        m_fPreview.Close()
                        m_fPreview.Dispose()
                        m_fPreview = Nothing
                    End If
                End If
                If Not m_fPreview Is Nothing Then
                    ' For a preview that stays open, the progress panels are hidden.
                    m_fPreview.pnlIndexProgress.Visible = False
                    m_fPreview.pnlProgress.Visible = False
                End If

                ' Memory Leak
                If OutputType = Main.enOutputType.otPrint Then
                    ' A print run disposes the form even after output, so m_fPreview is Nothing
                    ' afterwards.
                    If Not m_fPreview Is Nothing Then
                        m_fPreview.cmdClose.Text = "&Close"
                        m_fPreview.Close()
                        m_fPreview.Dispose()
                        m_fPreview = Nothing
                    End If
                End If
                ' Shared run state is reset so the next call is accepted.
                g_ExportFile = ""
                g_fCancelPrinting = False
                g_CurrentPrintingMode = enPrinting.PRINTING_NOTHING
                g_CurrentOperation = enOperations.NO_OPERATION
            End If
        End Try
ExitSub:
    End Sub

    ' Check that language is not C#
    '
    Friend Function CheckLanguage(ByVal Project As EnvDTE.Project, Optional ByVal DisplayMessage As Boolean = True) As String
        ' Returns an empty string when the project kind is the VB or C# kind and that language is
        ' licensed in g_SupportedLanguages; the refusal message when it is not licensed, shown in
        ' a message box unless DisplayMessage is False; and "999" for any other kind, with no
        ' message. Callers compare with an empty string, so other project kinds are skipped
        ' without a message.
        Dim strMsg As String
        CheckLanguage = ""
        Select Case Project.Kind
            Case "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}" ' VB Projects
                If Not g_SupportedLanguages.VB Then
                    strMsg = "Unable to process project ' " & Project.Name & "' because VS.NETcodePrint is not licensed to process projects written in 'VB'. " & vbCrLf & vbCrLf & "You need to purchase product 'VS.NETcodePrint - VB'." & vbCrLf & vbCrLf & "You need to purchase product 'VS.NETcodePrint - C#'" & vbCrLf & vbCrLf & " Please see the help file for details."
                    If DisplayMessage Then
                        MsgBox(strMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.MsgBoxSetForeground)
                    End If
                    CheckLanguage = strMsg
                End If
            Case "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}" ' C# Projects
                If Not g_SupportedLanguages.CSharp Then
                    strMsg = "Unable to process project ' " & Project.Name & "' because VS.NETcodePrint is not licensed to process projects written in 'C#'." & vbCrLf & vbCrLf & "You need to purchase product 'VS.NETcodePrint - C#'" & vbCrLf & vbCrLf & "Please see the help file for details."
                    If DisplayMessage Then
                        MsgBox(strMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.MsgBoxSetForeground)
                    End If
                    CheckLanguage = strMsg
                End If
            Case Else ' Other Projects
                CheckLanguage = "999"
        End Select
    End Function

    ' Output Divider line from current page position
    ' to the right margin
    ' currentY += pageThickness
    Friend Sub OutputDividerLine()
        ' Draws a horizontal rule 100 units below CurrentY, from 100 past a seven-digit number
        ' column to the right margin, then moves CurrentY down by Thickness / 20 + 100; e.g.
        ' thickness 2 gives a pen width of 30 and a move of 100.1. Nothing is drawn after a
        ' cancel.
        Dim COMPONENT As String
        Dim dY As Double
        Dim strBuffer As String
        Dim deltaX As Double
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "OutputDividerLine")
            If g_fCancelPrinting Then
                Exit Sub
            End If

            strBuffer = "M"
            With g_vsPrinter
                ' The offset is measured in the current font, so it varies with the style in use.
                deltaX = .TextWidth("9999999")
                .PenWidth = CInt(g_objOptions.Lines.Thickness) * 15
                If g_objOptions.ColorPrinting Then
                    .PenColor = g_objOptions.Lines.color
                Else
                    .PenColor = Color.Gray
                End If
                dY = .CurrentY + 100
                .GetMargins()
                .DrawLine((.X1 + deltaX) + 100, dY, .X2, dY)
                .CurrentY = .CurrentY + (CType(g_objOptions.Lines.Thickness, Double) / 20) + 100
            End With
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    ' Create a New coloumn
    Friend Sub NewColumn()
        ' Breaks to a new column only when something has been drawn since the last break, so two
        ' breaks in a row give one; g_CurrentPageIsBlank stays set until DrawText or DrawPara
        ' writes again.
        If Not g_CurrentPageIsBlank Then
            g_vsPrinter.NewColumn()
            g_CurrentPageIsBlank = True
        End If
    End Sub

    ' Start a New page for  project, namespace, Class, Procedure
    Private m_PreparingNewPage As Boolean
    ''' <summary>
    ''' Starts a fresh page for a project item or selection, then draws the watermark and the header
    ''' and footer and returns X to the left margin. While m_PreparingNewPage is True, a nested call
    ''' returns at once.
    ''' </summary>
    Friend Sub PrepareNewPage()
        Dim COMPONENT As String
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "PrepareNewPage")
            If m_PreparingNewPage Then Exit Sub
            m_PreparingNewPage = True
            ' NewPage(False) breaks only if the current page has lines, so a page with nothing on
            ' it is used as it is.
            NewPage()
            m_fPreview.PrintWatermark()
            PrintPageHeaderFooter()
            With Main.g_vsPrinter
                .GetMargins()
                .CurrentX = .X1
            End With
            m_PreparingNewPage = False
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    'NewPage
    Friend Overloads Sub NewPage(Optional ByVal Force As Boolean = False)
        ' Force always starts a page. Otherwise a break happens only when CurrentLine is above 1,
        ' i.e. something is on the current page or column, and it goes to the next column while
        ' any remain, e.g. from column 1 of 2 to column 2, and to a new page from the last column.
        Dim COMPONENT As String

        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "NewPage")
            With g_vsPrinter
                If Force Then
                    g_CurrentPageIsBlank = True
                    .NewPage()
                Else
                    If g_vsPrinter.CurrentLine > 1 Then
                        g_CurrentPageIsBlank = True
                        If (.Columns > 1) And (.CurrentColumn < .Columns) Then
                            .NewColumn()
                        Else
                            .NewPage()
                        End If
                    End If
                End If
            End With
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    'getTextWidth
    Friend Function getTextWidth(ByVal text As String) As Double
        ' Width of the text in the printer's current font.
        getTextWidth = g_vsPrinter.TextWidth(text)
    End Function

    'getTextHeight
    Friend Function getTextHeight(ByVal text As String) As Double
        getTextHeight = g_vsPrinter.TextHeight(text)
    End Function

    'OutputCoverSheet
    ' 
    Private Sub OutputCoverSheet(ByRef StartPage As Integer, ByRef EndPage As Integer)

        ' Prints the cover sheet file named in the options on a new page and returns its first and
        ' last page by reference, with StartPage -1 when none was made. The file is loaded into a
        ' RichTextBox whose placeholders, date and time tags and environment variables are
        ' replaced; an .rtf file is printed from that RTF, a .txt file paragraph by paragraph.
        ' Names starting with http: are skipped.
        Dim COMPONENT As String

        Dim iCols As Long
        Dim FontData As clsFont
        Dim strMsg As String
        Dim lngLine As Long
        Dim lngChar As Long
        Dim rtb As System.Windows.Forms.RichTextBox
        Dim strLine As String

        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "OutputCoverSheet")
            rtb = New System.Windows.Forms.RichTextBox

            ' Stays -1 unless the page is produced, so OutputSourceCode moves no pages for a
            ' missing file.
            StartPage = -1

            Main.g_CurrentPrintingMode = enPrinting.PRINTING_COVERSHEET

            If Trim(g_objOptions.CoverSheetFileName) <> "" Then
                With g_vsPrinter
                    If Not (Main.StartsWith(g_objOptions.CoverSheetFileName, "http:")) Then
                        If System.IO.File.Exists(g_objOptions.CoverSheetFileName) Then

                            ' Read as plain text for the .txt case. The same file is also loaded
                            ' into the RichTextBox, as plain text when it is a .txt file.
                            strLine = System.IO.File.ReadAllText(g_objOptions.CoverSheetFileName, System.Text.Encoding.Default)

                            ' Test for RTF
                            rtb.LoadFile(g_objOptions.CoverSheetFileName, If(Main.EndsWith(g_objOptions.CoverSheetFileName, ".txt"), RichTextBoxStreamType.PlainText, RichTextBoxStreamType.RichText))

                            ' Each placeholder is replaced wherever it occurs; the solution entry
                            ' uses the base name of the solution file.
                            rtfReplace(rtb, "<Solution Name>", Main.ParsePath(g_CurrentSolution.FullName, Main.ParseParts.FileNameBase))
                            rtfReplace(rtb, "<Project Name>", g_CurrentProject.Name)
                            rtfReplace(rtb, "<Project Long Filename>", g_CurrentProject.FullName)
                            rtfReplace(rtb, "<Project Short FileName>", Main.ParsePath(g_CurrentProject.FullName, Main.ParseParts.FileNameBaseExt))
                            rtfReplace(rtb, "<General Date>", FormatDateTime(Now, DateFormat.GeneralDate))
                            rtfReplace(rtb, "<Long Date>", FormatDateTime(Now, DateFormat.LongDate))
                            rtfReplace(rtb, "<Short Date>", FormatDateTime(Now, DateFormat.ShortDate))
                            rtfReplace(rtb, "<Long Time>", FormatDateTime(Now, DateFormat.LongTime))
                            rtfReplace(rtb, "<Short Time>", FormatDateTime(Now, DateFormat.ShortTime))
                            rtfReplace(rtb, "<Today>", CStr(Now))
                            ' Runs after the named placeholders, so those are already replaced;
                            ' any other <NAME> left is read as an environment variable.
                            rtfReplaceEnvironmentVariables(rtb)


                            ' The printer's own NewPage always starts a page, even after a blank
                            ' one; the border is turned off for the cover.
                            .NewPage()
                            .PageBorder = VSPrinter7Lib.PageBorderSettings.vpxPageBorderNone
                            StartPage = .CurrentPage

                            iCols = .Columns
                            ' One column for the cover; the column count and the styles are
                            ' restored after it.
                            .Columns = 1
                            UpdatePrinterStyles()
                            Main.g_CurrentPrintingMode = enPrinting.PRINTING_COVERSHEET

                            .Header = ""
                            .Footer = ""

                            ' Font for the .txt lines: Courier New 11 bold, blue only with colour
                            ' printing.
                            Main.g_objCodeProcessor.SetFont("Courier New", 11, Color.Blue, True, False, False)
                            If Main.EndsWith(g_objOptions.CoverSheetFileName, ".rtf") Then
                                .TextRTF = rtb.Rtf
                            ElseIf Main.EndsWith(g_objOptions.CoverSheetFileName, ".txt") Then

                                Dim lines() As String

                                ' The .txt branch prints strLine, the text read before the
                                ' placeholder replacements, split on CRLF into one paragraph per
                                ' line. A file ending in neither .rtf nor .txt gets a blank cover
                                ' page.
                                lines = Split(strLine, vbCrLf)

                                For lngLine = 0 To UBound(lines)
                                    .Paragraph = lines(CType(lngLine, Integer))
                                Next
                            End If

                            .Columns = CType(iCols, Short)
                            UpdatePrinterStyles()
                            Main.g_CurrentPrintingMode = enPrinting.PRINTING_SOURCE_CODE

                            EndPage = .CurrentPage

                        Else
                            MsgBox("Failure to render the Coversheet. " & vbCrLf & vbCrLf & "File '" & g_objOptions.CoverSheetFileName & "' does not exist.", MsgBoxStyle.Exclamation Or MsgBoxStyle.MsgBoxSetForeground)
                            StartPage = -1
                        End If
                    End If
                End With
            End If



        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
            ' Any failure leaves StartPage at -1, so no pages are moved.
            StartPage = -1
        End Try
    End Sub

    ''' <summary>
    ''' Replaces each &lt;NAME&gt; in the RichTextBox with Environ(NAME). Empty &lt;&gt; pairs are
    ''' skipped by moving on one character.
    ''' </summary>
    Friend Sub rtfReplaceEnvironmentVariables(ByRef ctrl As System.Windows.Forms.RichTextBox)
        Dim fFound As Boolean = True
        Dim iStart As Integer
        Dim iEnd As Integer
        iStart = 0
        Dim strBuffer As String
        Do While fFound
            ' Find returns -1 when no "<" is left, which ends the loop; the search for ">" starts
            ' after the "<".
            iStart = ctrl.Find("<", iStart, System.Windows.Forms.RichTextBoxFinds.None)
            If iStart >= 0 Then
                iEnd = ctrl.Find(">", iStart + 1, System.Windows.Forms.RichTextBoxFinds.None)
                If iEnd <= 0 Then
                    fFound = False
                Else
                    ' E.g. for "<TEMP>" the name between the brackets is read, then the selection
                    ' is widened to take in both brackets so the whole tag is replaced. Environ
                    ' returns an empty string for an undefined name, so such a tag is removed.
                    If iEnd > iStart + 1 Then
                        ctrl.SelectionStart = iStart + 1
                        ctrl.SelectionLength = iEnd - iStart - 1
                        strBuffer = ctrl.SelectedText
                        ctrl.SelectionStart = iStart
                        ctrl.SelectionLength = iEnd - iStart + 1
                        strBuffer = Environ(strBuffer)

                        If Not strBuffer Is Nothing Then
                            ctrl.SelectedText = strBuffer
                        Else
                            iStart = iStart + 1
                        End If
                    Else
                        iStart = iStart + 1
                    End If
                End If
            Else
                fFound = False
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Replaces every occurrence. Each match is selected (Mono's Find selects none), so setting SelectedText overwrites it.
    ''' The loop ends only when Find returns -1, so ReplaceString must not contain FindString.
    ''' </summary>
    Private Sub rtfReplace(ByRef ctrl As System.Windows.Forms.RichTextBox, ByVal FindString As String, ByVal ReplaceString As String)
        ' Starts at 1 only so the loop is entered; each Find searches the whole text again from
        ' the start.
        Dim lngLocation As Long = 1
        Do While lngLocation >= 0
            lngLocation = ctrl.Find(FindString, System.Windows.Forms.RichTextBoxFinds.None)
            If lngLocation >= 0 Then
                ctrl.Select(CType(lngLocation, Integer), Len(FindString))
                ctrl.SelectedText = ReplaceString
            End If
        Loop
    End Sub

    'PrintPageHeaderFooter
    Friend Sub PrintPageHeaderFooter()
        ' Sets the header font from the PageHeaderFooter entry and the header and footer text for
        ' the pages that follow, then writes the header into an RTF export; PrepareNewPage calls
        ' it after starting each new page.
        Dim COMPONENT As String
        Dim FontData As clsFont
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "PrintPageHeaderFooter")
            With g_vsPrinter
                FontData = CType(g_objOptions.Fonts.Item("PageHeaderFooter"), clsFont)
                .HdrFontName = FontData.Name
                .HdrFontSize = FontData.Size
                If g_objOptions.ColorPrinting Then
                    .HdrColor = FontData.Color
                Else
                    .HdrColor = Color.Black
                End If
                .HdrFontBold = FontData.Bold
                .HdrFontItalic = FontData.Italic
                .HdrFontUnderline = FontData.Underline

                .Header = GetHeaderText()
                .Footer = GetFooterText()

                ExportHeader()
            End With
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    ' Output all the projects detail in the solution
    Private Sub OutputProjects(ByVal Projects As EnvDTE.Projects)
        Dim COMPONENT As String

        Dim Project As EnvDTE.Project
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "OutputProjects")
            ' Projects are printed in order until printing is cancelled.
            For Each Project In Projects
                OutputProject(Project)
                If Main.g_fCancelPrinting Then
                    Exit For
                End If
            Next
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    ' Output all the project items detail in the project
    Private Sub OutputProject(ByVal Project As EnvDTE.Project)
        ' Prints every item of one project after setting the current project globals, advancing
        ' the project progress bar once per item. The language check shows its message for an
        ' unlicensed project, and the index follows the project when the option asks for it.
        Dim COMPONENT As String
        Dim thisFileCodeModel As EnvDTE.FileCodeModel
        Dim ProjItem As EnvDTE.ProjectItem
        Dim count As Long
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "OutputProject")
            g_CurrentProject = Project
            g_CurrentSolution = g_CurrentProject.DTE.Solution
            If CheckLanguage(g_CurrentProject) = "" Then
                m_fPreview.StartProgress(Main.enProgressMeter.pmPROJECT, Project.ProjectItems.Count, Project.Name)
                count = 0
                For Each ProjItem In Project.ProjectItems
                    g_CurrentProjectItem = ProjItem
                    count = count + 1
                    m_fPreview.ShowProgress(Main.enProgressMeter.pmPROJECT, count, "")
                    OutputProjectItem(ProjItem)
                    If g_fCancelPrinting Then
                        Exit For
                    End If
                Next
                If g_objOptions.PrintProcedureIndex = Main.enPrintProcedureIndex.pxa_END_OF_PROJECT Then
                    OutputIndex()
                End If
            End If
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    ' Output complete details of a single project item
    Private Sub OutputProjectItem(ByVal ProjectItem As EnvDTE.ProjectItem)
        ' Prints one file: styles are rebuilt, line numbers restart at 1 and indentation is reset.
        ' A new page is prepared, the progress bar is sized to all top-level elements, and the
        ' elements are printed one after another.
        Dim COMPONENT As String
        Dim CodeElement As EnvDTE.CodeElement
        Dim CodeElements As EnvDTE.CodeElements
        Dim StartFromLine As Long
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "OutputProjectItem")
            g_CurrentPrintingMode = enPrinting.PRINTING_SOURCE_CODE
            UpdatePrinterStyles()
            g_LineNumber = 1
            m_objIndent.ResetIndentation = 0
            If ProjectItem Is Nothing Then
                Exit Sub
            End If
            ' Items without a code model produce nothing; a folder's own items are output instead.
            If ProjectItem.FileCodeModel Is Nothing Then
                For Each oItem As EnvDTE.ProjectItem In ProjectItem.ProjectItems
                    OutputProjectItem(oItem)
                Next
                Exit Sub
            Else
                CodeElements = ProjectItem.FileCodeModel.CodeElements

                Try
                    ' A file whose code model has no elements prints nothing, not even a page.
                    If CodeElements.Count > 0 Then
                        g_CurrentProjectItem = ProjectItem
                        g_CurrentProject = g_CurrentProjectItem.ContainingProject
                        g_CurrentSolution = g_CurrentProject.DTE.Solution

                        ' The preview form shows the containing project's name.
                        m_fPreview.setProjectName = CodeElements.Item(1).ProjectItem.ContainingProject.Name

                        PrepareNewPage()

                        Dim ProjectItemProgressCounter As Long
                        Dim lngTotalLineCount As Long

                        StartFromLine = 1
                        ProjectItemProgressCounter = 0
                        lngTotalLineCount = 0

                        For Each CodeElement In CodeElements
                            lngTotalLineCount = lngTotalLineCount + CodeElement.EndPoint.Line - CodeElement.StartPoint.Line
                        Next

                        m_fPreview.StartProgress(enProgressMeter.pmPROJECT_ITEM, lngTotalLineCount, ProjectItem.Name)

                        ' Start the process
                        For Each CodeElement In CodeElements
                            OutputCodeElement(CodeElement, StartFromLine, ProjectItemProgressCounter)
                        Next CodeElement

                        m_fPreview.EndProgress(enProgressMeter.pmPROJECT_ITEM)
                        ' After the file, the connection stack and indentation are cleared so
                        ' nothing carries into the next file.
                        g_objDrawConnections.UnstackAll()
                        m_objIndent.ResetIndentation = 0

                        If g_objOptions.PrintProcedureIndex = Main.enPrintProcedureIndex.pxa_END_OF_PROJECT_ITEM Then
                            OutputIndex()
                        End If
                    End If
                Catch e As Exception
                    ' Errors in the element loop are shown as a plain message and the item is
                    ' left; the outer handler is not reached.
                    MsgBox(e.Message)
                End Try

            End If
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    'OutputCodeElement
    Friend Sub OutputCodeElement(ByVal CodeElement As EnvDTE.CodeElement, ByRef StartFromLine As Long, ByRef ProjectItemProgressCounter As Long)
        ' Prints the lines of one code element and everything nested in it. Each line that
        ' Main.isMemberDeclaration marks as a declaration is matched to its code element, which
        ' adds index and TOC entries and may draw a divider or start a page first; then the line
        ' is drawn by OutputVBStatement, in a header style for declarations. StartFromLine is
        ' returned as the line after the element, so the caller's next element continues from
        ' there.
        Dim COMPONENT As String

        Dim lngLine As Long
        Dim objStart As EnvDTE.EditPoint
        Dim Text As String
        Dim vbTokens() As String
        Dim Member As CodeElementMember
        Dim iElementKind As EnvDTE.vsCMElement
        Dim MemberProgressCounter As Long
        Dim sBuff As String
        Dim FirstLine As Long
        Dim CodeElementLinesToPrint As Long
        Dim MemberName As EnvDTE.CodeElement
        Dim I As Boolean
        Dim objTemp As EnvDTE.CodeElement
        Dim lngNextLine As Long
        Dim fPrinted As Boolean
        Dim lngProjItemProgresMaxValue As Long
        Dim tocItem As tocEntry

        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "OutputCodeElement")

            m_Members.Clear()
            g_CurrentProjectItem = CodeElement.ProjectItem
            g_CurrentProject = g_CurrentProjectItem.ContainingProject
            g_CurrentSolution = g_CurrentProject.DTE.Solution

            objStart = CodeElement.StartPoint.CreateEditPoint

            g_CurrentCodeElement = CodeElement
            g_CurrentPrintingMode = enPrinting.PRINTING_SOURCE_CODE

            With g_vsPrinter
                ' Do we start from line 1 or from line Start

                If StartFromLine > 0 And CodeElement.StartPoint.Line > 1 Then
                    FirstLine = StartFromLine
                Else
                    FirstLine = CodeElement.StartPoint.Line
                End If

                iElementKind = CodeElement.Kind

                ' Testing for wrong language done in clsCodeProcessor before the
                ' code gets logged in MyFiles and presented in Preview and Export Options
                Text = CheckLanguage(CodeElement.ProjectItem.ContainingProject, False)

                ' An unlicensed project, or one that is neither VB nor C#, prints a one-line
                ' warning with the reason from CheckLanguage instead of the element, and
                ' StartFromLine stays unchanged.
                Select Case True
                    Case Text <> ""
                        DrawPara(" ***WARNING: " & CodeElement.FullName & " is ignored. " & Text)
                    Case Else
                        Select Case CodeElement.Kind
                            ' A top-level function is added to the index and may get keep-together
                            ' handling and a divider before its lines.
                            Case EnvDTE.vsCMElement.vsCMElementFunction
                                If m_indexEntries Is Nothing Then
                                    m_indexEntries.Add(CodeElement.Name, CodeElement.Name)
                                Else
                                    If Not m_indexEntries.Contains(CodeElement.Name) Then
                                        m_indexEntries.Add(CodeElement.Name, CodeElement.Name)
                                    End If
                                End If
                                If g_objOptions.KeepProcLinesTogether Then

                                    .GetMargins()
                                    ' Keep the procedure on one page
                                    If .CurrentY + (.TextHeight("Tg") * ((CodeElement.EndPoint.Line - CodeElement.StartPoint.Line) + 5)) > .Y2 Then
                                        ' Keep-together reserves the element's line span plus five
                                        ' lines of "Tg" height; e.g. a 20-line span with a line
                                        ' height of 240 needs 6000 below CurrentY, or output moves
                                        ' to the next column or page.
                                        If .Columns > 1 Then
                                            .NewColumn()
                                        Else
                                            .NewPage()
                                        End If
                                    End If

                                End If


                                ' The divider is a rule, or NewPage(False), which breaks only when
                                ' the page already has lines.
                                Select Case g_objOptions.ProcedureDivider
                                    Case enDivider.DIVIDER_LINE
                                        OutputDividerLine()
                                    Case enDivider.DIVIDER_NEW_PAGE
                                        NewPage(False)

                                End Select

                        End Select


                        StartFromLine = CodeElement.EndPoint.Line + 1
                        CodeElementLinesToPrint = CodeElement.EndPoint.Line - FirstLine
                        ' Functions and properties get their own member bar; other elements
                        ' advance the project-item bar once here.
                        If TypeOf CodeElement Is EnvDTE.CodeFunction Or TypeOf CodeElement Is EnvDTE.CodeProperty Then
                            m_fPreview.StartProgress(Main.enProgressMeter.pm_MEMBER, CodeElementLinesToPrint, CodeElement.Name)
                            MemberProgressCounter = 1
                        Else
                            m_fPreview.ShowProgress(Main.enProgressMeter.pmPROJECT_ITEM, ProjectItemProgressCounter, "")
                            ProjectItemProgressCounter = ProjectItemProgressCounter + 1
                        End If

                        For lngLine = FirstLine To CodeElement.EndPoint.Line
                            ' GetLines(n, n + 1) returns the text of line n alone; it is
                            ' normalised before the declaration test.
                            sBuff = objStart.GetLines(CType(lngLine, Integer), CType(lngLine + 1, Integer))

                            sBuff = NormaliseSourceCode(sBuff)

                            ' The edit point is put at the start of the line so the code element
                            ' lookup below is made there.
                            objStart.MoveToLineAndOffset(CType(lngLine, Integer), 1)

                            If Main.isMemberDeclaration(sBuff, iElementKind) Then

                                objTemp = Nothing
                                lngNextLine = lngLine + 1
                                ' When no element of the kind is found at the line, the edit point
                                ' moves down one line at a time until one is found or the end of
                                ' the document is reached; it is then put back on the current
                                ' line.
                                Do While True
                                    objTemp = objStart.CodeElement(iElementKind)
                                    If objTemp Is Nothing Then
                                        objStart.MoveToLineAndOffset(CType(lngNextLine, Integer), 1)
                                        If objStart.AtEndOfDocument Then
                                            Exit Do
                                        Else
                                            lngNextLine = lngNextLine + 1
                                        End If
                                    Else
                                        Exit Do
                                    End If
                                Loop

                                objStart.MoveToLineAndOffset(CType(lngLine, Integer), 1)
                                If Not (objTemp Is Nothing) Then

                                    ' Declared members go into the index under their FullName with
                                    ' the short name as value, so two members with the same short
                                    ' name in different types are both listed under that name.
                                    If Not (m_indexEntries.Contains(objTemp.FullName)) Then
                                        m_indexEntries.Add(objTemp.FullName, objTemp.Name)
                                    End If

                                    ' The first recording of a FullName is kept; a later line with
                                    ' the same FullName does not replace it.
                                    If g_objOptions.PrintToc Then
                                        tocItem.Kind = iElementKind
                                        tocItem.Name = (objTemp.Name)
                                        tocItem.Path = objTemp.FullName
                                        tocItem.ProjectName = g_CurrentProject.Name
                                        tocItem.ProjectItemName = g_CurrentProjectItem.Name
                                        tocItem.PageNumber = g_vsPrinter.CurrentPage
                                        tocItem.LineNumber = g_LineNumber
                                        tocItem.Indexed = False
                                        If Not (m_tocEntries.ContainsKey(objTemp.FullName)) Then
                                            m_tocEntries.Add(objTemp.FullName, tocItem)
                                        End If
                                    End If

                                    ' Namespaces and classes or modules get the divider chosen for
                                    ' them; functions also get their member bar and the
                                    ' keep-together check.
                                    Select Case iElementKind
                                        Case EnvDTE.vsCMElement.vsCMElementNamespace
                                            Select Case g_objOptions.NamespaceDivider
                                                Case enDivider.DIVIDER_LINE
                                                    OutputDividerLine()
                                                Case enDivider.DIVIDER_NEW_PAGE
                                                    NewPage(False)

                                            End Select
                                        Case EnvDTE.vsCMElement.vsCMElementClass, EnvDTE.vsCMElement.vsCMElementModule
                                            Select Case g_objOptions.ClassModuleDivider
                                                Case enDivider.DIVIDER_LINE
                                                    OutputDividerLine()
                                                Case enDivider.DIVIDER_NEW_PAGE
                                                    NewPage(False)

                                            End Select
                                        Case EnvDTE.vsCMElement.vsCMElementFunction
                                            m_fPreview.StartProgress(Main.enProgressMeter.pm_MEMBER, objTemp.EndPoint.Line - objTemp.StartPoint.Line + 1, objTemp.Name)
                                            MemberProgressCounter = 1

                                            If g_objOptions.KeepProcLinesTogether Then

                                                .GetMargins()
                                                ' Keep the procedure on one page
                                                If .CurrentY + (.TextHeight("Tg") * ((CodeElement.EndPoint.Line - CodeElement.StartPoint.Line) + 5)) > .Y2 Then
                                                    If .Columns > 1 Then
                                                        .NewColumn()
                                                    Else
                                                        .NewPage()
                                                    End If
                                                End If

                                            End If

                                            Select Case g_objOptions.ProcedureDivider
                                                Case enDivider.DIVIDER_LINE
                                                    OutputDividerLine()
                                                Case enDivider.DIVIDER_NEW_PAGE
                                                    NewPage(False)

                                                    ' When new page, reset the tags 
                                                    If iElementKind = EnvDTE.vsCMElement.vsCMElementFunction Or iElementKind = EnvDTE.vsCMElement.vsCMElementProperty Then
                                                        ' After a page break, a tag made of "Index|" and the
                                                        ' function name is placed at this point on the
                                                        ' printer.
                                                        g_vsPrinter.StartTag("Index|" & objTemp.Name)

                                                    End If
                                            End Select
                                    End Select
                                    ' A divider may have started a new page: the TOC entry recorded above gets that page.
                                    If g_objOptions.PrintToc AndAlso m_tocEntries(objTemp.FullName).Equals(tocItem) Then
                                        ' Equals compares every field, so only an entry recorded
                                        ' on this same line is updated; an earlier entry with the
                                        ' same FullName keeps its page.
                                        tocItem.PageNumber = g_vsPrinter.CurrentPage
                                        m_tocEntries(objTemp.FullName) = tocItem
                                    End If
                                End If
                            End If
                            ' The line is read and normalised again and then drawn; the
                            ' declaration test is repeated to choose the header styles.
                            sBuff = objStart.GetLines(CType(lngLine, Integer), CType(lngLine + 1, Integer))
                            sBuff = NormaliseSourceCode(sBuff)

                            OutputVBStatement(sBuff, iElementKind, sBuff, Main.isMemberDeclaration(sBuff, iElementKind))
                            m_fPreview.ShowProgress(Main.enProgressMeter.pm_MEMBER, MemberProgressCounter, "")
                            MemberProgressCounter = MemberProgressCounter + 1

                            ' A counter of -1 leaves the project-item bar untouched.
                            If ProjectItemProgressCounter >= 0 Then
                                m_fPreview.ShowProgress(Main.enProgressMeter.pmPROJECT_ITEM, ProjectItemProgressCounter, "")
                                ProjectItemProgressCounter = ProjectItemProgressCounter + 1
                            End If
                            ' Cancelling stops after the current line; the member bar is still
                            ' closed below.
                            If g_fCancelPrinting Then
                                Exit For
                            End If
                        Next lngLine

                        If TypeOf CodeElement Is EnvDTE.CodeFunction Or TypeOf CodeElement Is EnvDTE.CodeProperty Then
                            m_fPreview.EndProgress(Main.enProgressMeter.pm_MEMBER)
                        End If

                End Select

            End With ' g_vsPrinter
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    ''' <summary>
    ''' For a code type, copies each function and property member into a CodeElementMember and adds
    ''' it to m_Members keyed by its start line. The structure is boxed when added, so reusing the
    ''' Member variable for the next one does not alter stored entries; a second member with the
    ''' same start line is dropped when Add's duplicate-key exception is swallowed.
    ''' </summary>
    Private Sub getMembers(ByVal CodeElement As EnvDTE.CodeElement)
        Dim COMPONENT As String
        Dim Member As CodeElementMember
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "getMembers")
            If CodeElement.IsCodeType Then
                Dim thisClass As EnvDTE.CodeType = CType(CodeElement, EnvDTE.CodeType)
                For Each CodeElement In thisClass.Members
                    Select Case CodeElement.Kind
                        Case EnvDTE.vsCMElement.vsCMElementFunction
                            Dim thisFunction As EnvDTE.CodeFunction = CType(CodeElement, EnvDTE.CodeFunction)
                            Member = New CodeElementMember
                            With Member
                                .MemberName = thisFunction.Name
                                .StartLine = thisFunction.StartPoint.Line
                                .EndLine = thisFunction.EndPoint.Line
                                .Kind = thisFunction.Kind
                                .Path = thisFunction.FullName
                                .ProjectItemName = thisFunction.ProjectItem.Name
                                .ProjectName = thisFunction.ProjectItem.ContainingProject.Name
                                Try
                                    m_Members.Add(.StartLine, Member)
                                Catch ex As System.Exception
                                End Try
                            End With
                        Case EnvDTE.vsCMElement.vsCMElementProperty
                            Dim thisProperty As EnvDTE.CodeProperty = CType(CodeElement, EnvDTE.CodeProperty)
                            With Member
                                .MemberName = thisProperty.Name
                                .StartLine = thisProperty.StartPoint.Line
                                .EndLine = thisProperty.EndPoint.Line
                                .Kind = thisProperty.Kind
                                .Path = thisProperty.FullName
                                .ProjectItemName = thisProperty.ProjectItem.Name
                                .ProjectName = thisProperty.ProjectItem.ContainingProject.Name
                                Try
                                    m_Members.Add(.StartLine, Member)
                                Catch ex As System.Exception
                                End Try
                            End With
                    End Select
                Next
            End If

        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    ''' <summary>
    ''' Walks a tree of namespaces and classes: a class's functions and properties are added through
    ''' getMembers, then the class or namespace itself is added, and nested namespaces and classes
    ''' are visited the same way through the late-bound members collection.
    ''' </summary>
    Private Sub getClass(ByVal thisCodeElement As EnvDTE.CodeElement)
        Dim CodeElement As EnvDTE.CodeElement
        Dim COMPONENT As String
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "getClass")
            If TypeOf thisCodeElement Is EnvDTE.CodeClass Then
                getMembers(thisCodeElement)
            End If
            If TypeOf thisCodeElement Is EnvDTE.CodeClass Or TypeOf thisCodeElement Is EnvDTE.CodeNamespace Then
                Dim member As Object = New CodeElementMember
                With member
                    .MemberName = thisCodeElement.Name
                    .StartLine = thisCodeElement.StartPoint.Line
                    .EndLine = thisCodeElement.EndPoint.Line
                    .Kind = thisCodeElement.Kind
                    .Path = thisCodeElement.FullName
                    .ProjectItemName = thisCodeElement.ProjectItem.Name
                    .ProjectName = thisCodeElement.ProjectItem.ContainingProject.Name
                End With
                Try
                    m_Members.Add(member.StartLine, member)
                Catch ex As System.Exception
                End Try
                For Each CodeElement In CType(thisCodeElement, Object).members
                    If TypeOf CodeElement Is EnvDTE.CodeNamespace Or TypeOf CodeElement Is EnvDTE.CodeClass Then
                        getClass(CodeElement)
                    End If
                Next
            End If
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    'ViewExportedFile
    Friend Sub ViewExportedFile(ByVal DocName As String)
        ' Opens the exported file with ShellExecute. For DHTML the full path of g_ExportFile is
        ' used; for paged DHTML the first page file, with "1" before the extension, is opened when
        ' it exists, e.g. "report.htm" gives "report1.htm". ShellExecute returns 32 or less on
        ' failure; 31 offers the Open With dialog and other codes show a matching message.
        Dim COMPONENT As String
        Dim strBuffer As String
        Dim iHwnd As Long
        Dim sExportFile As String
        Dim lngReturn As Long
        Dim iFilter As Long
        Dim fileName As String
        Dim fAddFileName As Boolean
        Dim Files() As String
        Dim FileExtension As String
        Dim fn As String
        Dim sFile As String
        Dim iError As Long
        Dim strError As String
        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "ViewExportedFile")
            If g_objOptions.ExportFormat = ExportFormatSettings.vpxDHTML Or g_objOptions.ExportFormat = ExportFormatSettings.vpxPagedDHTML Then
                Dim filePath As String
                filePath = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(g_ExportFile))
                fn = System.IO.Path.GetFileNameWithoutExtension(g_ExportFile)
                FileExtension = System.IO.Path.GetExtension(g_ExportFile)
                If g_objOptions.ExportFormat = ExportFormatSettings.vpxDHTML Then
                    lngReturn = ShellExecute(0, "Open", filePath & "\" & fn & FileExtension, 0, 0, Main.enShowWindowFlags.SW_SHOWNORMAL)
                Else
                    If System.IO.File.Exists(filePath & "\" & fn & "1" & FileExtension) Then
                        lngReturn = ShellExecute(iHwnd, "Open", filePath & "\" & fn & "1" & FileExtension, 0, 0, Main.enShowWindowFlags.SW_SHOWNORMAL)
                    Else
                        lngReturn = ShellExecute(0, "Open", filePath & "\" & fn & FileExtension, 0, 0, Main.enShowWindowFlags.SW_SHOWNORMAL)
                    End If

                End If
            Else
                lngReturn = ShellExecute(0, "Open", DocName, 0, 0, Main.enShowWindowFlags.SW_SHOWNORMAL)

            End If
            ' 31 is handled before the table: answering Yes runs the Open With dialog for DocName.
            If lngReturn = 31 Then
                lngReturn = CType(MsgBox("The exported file cannot be viewed as there is no application associated with this file type. " & vbCr & vbCr & "Do you want to locate an application for viewing this file?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question), Integer)
                If lngReturn = MsgBoxResult.Yes Then
                    Shell("rundll32.exe shell32.dll,OpenAs_RunDLL " & DocName, AppWinStyle.NormalFocus)
                End If
                Exit Sub
            End If
            ' Codes without their own text in the table get the general message.
            If lngReturn >= 0 And lngReturn <= 32 Then
                Select Case lngReturn
                    Case 0
                        iError = 7
                        strError = "Out of memory"
                    Case 2
                        iError = 53
                        strError = "File not found"
                    Case 3
                        iError = 76
                        strError = "Path not found"
                    Case 11
                        strError = "The executable file is invalid or corrupt"
                    Case 5
                        iError = 75
                        strError = "Path/file access error"
                    Case 27
                        strError = "This file type does not have a valid file association."
                    Case 30
                        iError = 285
                        strError = "The file could not be opened because the target application is busy. Please try again in a moment."
                    Case 29
                        iError = 285
                        strError = "The file could not be opened because the DDE transaction failed. Please try again in a moment."
                    Case 28
                        iError = 286
                        strError = "The file could not be opened due to time out. Please try again in a moment."
                    Case 32
                        iError = 48
                        strError = "The specified dynamic-link library was not found."
                    Case 31
                        strError = "No application is associated with this file type."
                    Case 8
                        iError = 7
                        strError = "Out of memory"
                    Case 26
                        iError = 75
                        strError = "A sharing violation occurred."
                    Case Else
                        'must be less than 32
                        If lngReturn <> 33 Then
                            strError = "An error occurred occurred whilst trying to open or print the selected file."
                        End If
                End Select
                If Trim(strError) <> "" Then
                    MsgBox("Failure to open the exported file. " & strError, MsgBoxStyle.Critical)
                End If
            End If
        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
        End Try
    End Sub

    Private Function isVBProject(ByVal p As EnvDTE.Project) As Boolean
        ' Compares the project kind with the VB project kind that CheckLanguage also uses.
        isVBProject = p.Kind = "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}" ' VB Projects
    End Function


    ' Output the Table of Contentd 
    Private Function outputTOC(ByRef StartPage As Integer, ByRef EndPage As Integer) As Object

        ' Prints the table of contents on a new single-column page after the body and returns its
        ' first and last page by reference. Entries come in FullName order from the SortedList;
        ' each path is split on dots and compared with the previous path, and only the levels that
        ' changed are printed, indented three spaces per level, each followed by a dotted leader
        ' to its page number.
        Dim COMPONENT As String

        Dim thisCodeElement As EnvDTE.CodeElement
        Dim thisCodeNamespace As EnvDTE.CodeNamespace
        Dim strBuffer As String
        Dim SEP As Char = "."
        Dim lngPictureWidth As Integer
        Dim lngIndex As Integer
        Dim strPath As String
        Dim tocEntryData As tocEntry
        Dim tocArray() As String
        Dim thisTOCEntryArray() As String
        Dim thisTOCEntry As System.Collections.DictionaryEntry
        Dim digits As Integer
        Dim MaxDigits As Integer
        Dim x As Integer
        Dim y As Integer
        Dim n As Integer


        Dim PageNumber As String
        Dim idx As Integer
        Dim lngLen As Integer

        ' While testing with the mod of two and it was always off we know that 
        ' This is a text font with a variable with

        Try
            Main.g_objTrace.SetContext(COMPONENT_NAME, "getClass")

            SEP = "."

            ' Set up optional outlining data
            MaxDigits = -1

            If g_objOptions.PrintToc Then
                g_CurrentPrintingMode = enPrinting.PRINTING_TOC
                With g_vsPrinter
                    .Columns = 1
                    .NewPage()
                    ' PageCount right after NewPage is the number of the TOC's first page.
                    StartPage = .PageCount
                    .Header = ""
                    .Footer = ""
                    Call SetFont("Times New Roman", 14, Color.DarkBlue, True, False, False)
                    .Paragraph = "Table of Contents"
                    Call SetFonts("TOC", False, EnvDTE.vsCMElement.vsCMElementOther)
                    For Each thisTOCEntry In m_tocEntries

                        ' Process the Header
                        tocEntryData = CType(thisTOCEntry.Value, tocEntry)
                        thisTOCEntryArray = Split(tocEntryData.Path, ".")
                        ' For the first entry the comparison array is all blanks, so every level
                        ' of the first path is printed.
                        If tocArray Is Nothing Then
                            tocArray = Split(tocEntryData.Path, ".")
                            For n = 0 To UBound(tocArray)
                                tocArray(n) = ""
                            Next n
                        End If
                        ' Only the levels both paths have are compared. E.g. after "App.Form1",
                        ' the entry "App.Form1.Load" prints nothing in this loop and its "Load" in
                        ' the loop below, six spaces in; then "App.Module2" differs at level 1 and
                        ' prints "Module2" three spaces in.
                        x = UBound(tocArray)
                        If UBound(tocArray) > UBound(thisTOCEntryArray) Then
                            x = UBound(thisTOCEntryArray)
                        End If
                        For n = 0 To x
                            If thisTOCEntryArray(n) <> tocArray(n) Then
                                .TextAlign() = CType(6, VSPrinter7Lib.TextAlignSettings)
                                DrawText(Space(n * 3) & thisTOCEntryArray(n))

                                PageNumber = CStr(tocEntryData.PageNumber)
                                .GetMargins()
                                ' The leader length is the space left after the page number
                                ' divided by the width of a dot, and PadLeft pads the number to
                                ' that many characters; e.g. 3000 left, a number 200 wide and dots
                                ' 50 wide give 56, so "12" gets 54 dots in front. A negative
                                ' result becomes 1.
                                digits = CType((.X2 - .CurrentX - .TextWidth(PageNumber)) / .TextWidth("."), Integer)
                                If digits < 0 Then
                                    digits = 1
                                End If
                                .TextAlign() = CType(8, VSPrinter7Lib.TextAlignSettings)
                                DrawPara(PageNumber.PadLeft(digits, SEP))

                                tocArray(n) = thisTOCEntryArray(n)

                            End If
                        Next n

                        ' Process the TOC Entry
                        y = n
                        ' Levels deeper than the previous path are all printed at the indent of
                        ' the first new level, y times three spaces.
                        For n = y To UBound(thisTOCEntryArray)
                            .TextAlign() = CType(6, VSPrinter7Lib.TextAlignSettings)
                            DrawText(Space(y * 3) & thisTOCEntryArray(n))
                            .TextAlign() = CType(8, VSPrinter7Lib.TextAlignSettings)
                            PageNumber = CStr(tocEntryData.PageNumber)
                            .GetMargins()
                            digits = CType((.X2 - .CurrentX - .TextWidth(PageNumber)) / .TextWidth("."), Integer)
                            If digits < 0 Then
                                digits = 1
                            End If

                            DrawPara(PageNumber.PadLeft(digits, SEP))

                        Next n

                        ' This path becomes the one the next entry is compared with.
                        tocArray = Split(tocEntryData.Path, ".")

                    Next

                    EndPage = .CurrentPage
                End With
            End If


        Catch ex As System.Exception
            ShowError(ex, COMPONENT)
            ' A failure leaves StartPage at -1, so the TOC pages are not moved.
            StartPage = -1
        End Try
    End Function

    ' Registration code
    Private Sub CheckRegistration_RegisteredKey(ByRef Key As String) Handles CheckRegistration.RegisteredKey
        ' Copies the key reported by the registration checker into m_RegisteredCode.
        m_RegisteredCode = Key
    End Sub

    Private Sub CheckRegistration_RegisteredVersion(ByRef Version As Short) Handles CheckRegistration.RegisteredVersion
        ' Stores the reported version as text.
        m_RegisteredVersion = CType(Version, String)
    End Sub

    Private Sub CheckRegistration_RegisteredUser(ByRef User As String) Handles CheckRegistration.RegisteredUser
        ' Stores the reported user name.
        m_RegisteredUser = User
    End Sub

    ' ExportPicture
    Private Sub ExportPicture(ByVal xPos As Long, ByVal sPicFile As String, ByVal bEmbed As Boolean)
        ' Places an image file in the output. Without an export file, or for PDF export, it is
        ' drawn on the page across the width from xPos to the right margin, aligned by the
        ' bmAlignment option, and CurrentY moves down by its height. For RTF export it goes into
        ' the RTF stream, as a linked INCLUDEPICTURE field when bEmbed is False and as embedded
        ' picture RTF otherwise; other export formats get nothing.
        Dim bpPicture As System.Windows.Forms.PictureBox
        Dim X1 As Long
        Dim Y1 As Long

        With g_vsPrinter
            If Len(g_ExportFile) = 0 Or g_objOptions.ExportFormat = ExportFormatSettings.vpxPDF Then
                g_CurrentPageIsBlank = False
                .GetMargins()
                bpPicture = New System.Windows.Forms.PictureBox
                bpPicture.Image = System.Drawing.Image.FromFile(sPicFile)
                Select Case g_objOptions.bmAlignment
                    Case enFormBitmapsAlignments.ALIGN_LEFT
                        .DrawPicture(bpPicture, xPos, .CurrentY, .X2 - xPos, bpPicture.Height, CType(0, VSPrinter7Lib.PictureAlignSettings))
                    Case enFormBitmapsAlignments.ALIGN_CENTER
                        .DrawPicture(bpPicture, xPos, .CurrentY, .X2 - xPos, bpPicture.Height, CType(1, VSPrinter7Lib.PictureAlignSettings))
                        xPos = CType(xPos + ((((.X2 - xPos) - bpPicture.Width) / 2)), Long)
                    Case enFormBitmapsAlignments.ALIGN_RIGHT
                        .DrawPicture(bpPicture, xPos, .CurrentY, .X2 - xPos, bpPicture.Height, CType(2, VSPrinter7Lib.PictureAlignSettings))
                        xPos = CType(.X2 - bpPicture.Width, Long)
                    Case Else
                End Select
                .CurrentY = .CurrentY + bpPicture.Height
                ' The page holds its own copy, so the file is released here.
                bpPicture.Image.Dispose()
                bpPicture.Dispose()
                ' CurrentLine is set to 2 so that NewPage(False), which tests CurrentLine > 1,
                ' treats the page as used.
                .CurrentLine = 2
            ElseIf g_objOptions.ExportFormat = ExportFormatSettings.vpxRTF Then
                g_CurrentPageIsBlank = False
                Dim tmp As String
                If bEmbed = False Then
                    ' Each backslash in the path becomes four, e.g. "img\a.png" becomes
                    ' "img\\\\a.png", before going into the field instruction.
                    tmp = Replace(sPicFile, "\", "\\\\")
                    .ExportRaw = "{\field{\*\fldinst { INCLUDEPICTURE " + tmp + " \\* MERGEFORMAT \\d }}}"
                Else
                    Dim rtb As System.Windows.Forms.RichTextBox
                    Dim pb As System.Windows.Forms.PictureBox
                    rtb = New System.Windows.Forms.RichTextBox
                    pb = New System.Windows.Forms.PictureBox
                    pb.Image = System.Drawing.Image.FromFile(sPicFile)
                    ' Embedding goes through the clipboard: the picture is placed on it and
                    ' pasted into a RichTextBox whose RTF is exported. The clipboard's previous
                    ' contents are replaced.
                    System.Windows.Forms.Clipboard.SetDataObject(pb.Image)
                    rtb.Paste()
                    rtb.SelectionIndent = CType(.IndentLeft, Integer)
                    Select Case g_objOptions.bmAlignment
                        Case enFormBitmapsAlignments.ALIGN_LEFT
                            rtb.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Left
                        Case enFormBitmapsAlignments.ALIGN_CENTER
                            rtb.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Center
                        Case enFormBitmapsAlignments.ALIGN_RIGHT
                            rtb.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Right
                        Case Else
                    End Select
                    ' The RichTextBox's RTF, holding the pasted picture and its alignment, is
                    ' written raw into the export.
                    .ExportRaw = rtb.Rtf
                End If
            End If
        End With
    End Sub

    'ChabiCheck
    Private Function ChabiCheck() As Boolean
        ' Creates the registration checker and runs its CheckKey, whose events fill the
        ' m_Registered fields through the handlers above, then drops it and returns g_Registered.
        Dim myKey As New clsLicenseKey

        CheckRegistration = New clsCheckKey
        CheckRegistration.CheckKey()
        CheckRegistration = Nothing
        ChabiCheck = g_Registered
    End Function

    '   IndexWord 
    '   ExcludePage   - If indexing the page that contains the Page to Exclude then don't exclude it
    Private Function AddToIndex(ByVal IndexWord As String, ByVal ExcludePage As Long, ByVal lastPageIndexed As Integer, ByVal LastPageToIndex As Integer) As String

        ' Returns the pages from lastPageIndexed to LastPageToIndex on which FindText finds
        ' IndexWord, as a comma list passed through CompressPageRange. After each hit the search
        ' resumes on the next page, so each page is listed once: a word found twice on page 3 and
        ' once on page 7 gives "3, 7" before compression. lastPageIndexed is passed by value, so
        ' the caller's start page is unchanged.
        Dim lngTemp As Long
        Dim dblPos As Double
        Dim strNbrs As String

        Do While True
            lngTemp = CType(g_vsPrinter.FindText(Trim(IndexWord), False, lastPageIndexed, LastPageToIndex, dblPos), Long)
            ' A page result of 0 or less means there is no further match.
            If lngTemp <= 0 Then
                Exit Do
            End If
            If strNbrs = "" Then
                strNbrs = CType(lngTemp, String)
            Else
                strNbrs = strNbrs & ", " & CType(lngTemp, String)
            End If

            lastPageIndexed = CType(lngTemp + 1, Integer)
            ' This ensures there is only a unique reference
            dblPos = g_vsPrinter.Y2

            ' A cancel ends the search with the pages found so far.
            If g_fCancelPrinting Then
                Exit Do
            End If
        Loop


        strNbrs = CompressPageRange(strNbrs)
        AddToIndex = strNbrs
    End Function

    ' Output the Procedure Index list
    Private Sub OutputIndex()
        ' Prints the index in two columns on a new page. Each word is searched only from
        ' m_LastPageIndexed up to the page before this index starts, so the index page itself and
        ' the pages of earlier indexes are not searched. Printer settings are saved first and
        ' restored afterwards.
        Dim SEP As Char = "."c

        g_CurrentPrintingMode = enPrinting.PRINTING_PROCEDURE_INDEX

        Dim strFromPage As String
        Dim strToPage As String
        Dim strPageBuild As String
        Dim strBuffer As String
        Dim key As String
        Dim lngCurrentPageID As Integer
        Dim n As Integer
        Dim htEntry As System.Collections.DictionaryEntry
        Dim dblColumnSpacing As Double
        Dim dblHdrFontSize As Double
        Dim ProcName As String
        Dim strProjectItemName As String
        Dim dblColumns As Double
        Dim dblIndentFirst As Double
        Dim dblPageBorder As Double
        Dim Because As String
        Dim Header As String
        Dim TextAlign As VSPrinter7Lib.TextAlignSettings
        Dim strPages As String

        ' Columns, first-line indent, border, alignment, column spacing, header font size and
        ' header text are saved before the index changes them.
        With g_vsPrinter
            ' Save off data for restoring state after processing Procedure Index group
            dblColumns = .Columns
            dblIndentFirst = .IndentFirst
            dblPageBorder = CType(.PageBorder, Integer)
            TextAlign = .TextAlign
            dblColumnSpacing = .ColumnSpacing
            dblHdrFontSize = .HdrFontSize
            Header = .Header
            ' 
            ' Print Procedure Index
            '
            .NewPage()
            ' Two columns 720 apart; the title is drawn in 16-point bold Times New Roman and the
            ' entries in 8-point Arial.
            .Columns = 2
            .ColumnSpacing = 720
            .FontName = "Times New Roman"
            .FontBold = True
            .FontSize = 16
            .IndentFirst = -.IndentLeft
            DrawPara("Index")
            .FontBold = False
            .FontName = "Arial"
            .FontSize = 8

            ' The last page searched is the one before the index, e.g. an index starting on page
            ' 13 searches up to page 12.
            lngCurrentPageID = g_vsPrinter.CurrentPage - 1

            m_fPreview.StartProgress(enProgressMeter.pm_INDEX, m_indexEntries.Count, "")
            n = 0
            For Each htEntry In m_indexEntries
                DoEvents()
                ' The entry's Value is both printed and searched, so declarations stored under
                ' their FullName appear with their short name.
                key = CType(htEntry.Value, String)
                m_fPreview.ShowProgress(enProgressMeter.pm_INDEX, n, "Indexing " & key)
                strBuffer = AddToIndex(key, -1, m_LastPageIndexed, lngCurrentPageID)

                g_vsPrinter.TextAlign() = CType(6, VSPrinter7Lib.TextAlignSettings)
                ' The word is drawn without ending the paragraph, and the page list then ends it;
                ' the alignment switches between the two.
                DrawText(key)
                g_vsPrinter.TextAlign() = CType(5, VSPrinter7Lib.TextAlignSettings)
                DrawPara(strBuffer)
                n = n + 1
            Next

            ' Restore the printer settings
            .Columns = CType(dblColumns, Short)
            .IndentFirst = dblIndentFirst
            .TextAlign() = TextAlign
            .ColumnSpacing = dblColumnSpacing
            .HdrFontSize = CType(dblHdrFontSize, Single)
            .Header = Header

            ' Save Last Procedure  Page Processed
            ' This saves off the index processing on multiple items
            m_LastPageIndexed = .CurrentPage + 1
            ' m_LastPageIndexed has just been set to the page after the index, so the next index
            ' skips these pages; styles are rebuilt because the fonts were changed directly.
            UpdatePrinterStyles()

            m_fPreview.EndProgress(enProgressMeter.pm_INDEX)
            ' The list is emptied so the next index holds only words met after this one.
            m_indexEntries.Clear()
        End With
    End Sub

    Private Sub OutputSolutionDetails()
        Dim Projects As EnvDTE.Projects
        Dim currentProject As EnvDTE.Project
        Dim objProp As EnvDTE.Property
        Dim rowText As String
        Dim Properties As EnvDTE.Properties

        ' Only the VB projects of the environment are listed, through the "VBProjects" object.
        Projects = CType(g_objDTE.GetObject("VBProjects"), EnvDTE.Projects)

        ' loop thru list of projects

        If Projects.Count > 0 Then

            For Each currentProject In Projects
                OutputProjectDetails(currentProject)
            Next
        End If

    End Sub

    Friend Sub OutputProjectDetails(ByVal Project As EnvDTE.Project)
        ' Marks the run as having output, then prints properties, references and items in that
        ' order.
        g_SomeOutputGenerated = True
        OutputProjectProperties(Project)
        OutputProjectReferences(Project)
        OutputProjectItemDetails(Project)
    End Sub

    Private Sub OutputProjectProperties(ByVal Project As EnvDTE.Project)
        Dim objProp As EnvDTE.Property
        Dim Properties As EnvDTE.Properties
        Dim rowText As String
        Dim objFontData As clsFont


        ' Three-column grid of name, value and type for the project's properties.
        Dim objGrid As New clsGrid

        With objGrid
            .Initialise(g_vsPrinter)


            objFontData = CType(g_objOptions.Fonts.Item("ProjectInformation"), clsFont)
            SetFont(objFontData.Name, 14, objFontData.Color, True, objFontData.Italic, objFontData.Underline)
            DrawPara("Project Details for '" & Project.Name & "'")

            SetFont(objFontData.Name, 12, objFontData.Color, True, True, False)
            DrawPara("")

            DrawPara("Properties")

            .SetColumns(25, "60", 15)
            .AddColumns("Name", "Value", "Type")
            Properties = Project.Properties
            rowText = Project.UniqueName & vbNewLine

            For Each objProp In Properties
                ' A property without a value is listed empty; one that cannot be read is left out.
                Try
                    ' The type column holds the full .NET type name of the value.
                    .AddColumns(objProp.Name, Convert.ToString(objProp.Value), If(objProp.Value Is Nothing, "", objProp.Value.GetType.ToString))
                Catch
                End Try
            Next

            .PrintGrid("ProjectInformation", 1)

        End With
    End Sub

    Private Sub OutputProjectReferences(ByVal Project As EnvDTE.Project)
        Dim objProp As EnvDTE.Property
        Dim Properties As EnvDTE.Properties
        Dim rowText As String
        Dim objFontData As clsFont
        Dim objReference As VSLangProj.Reference
        Dim ReferenceType As String
        Dim objProj As VSLangProj.VSProject

        Dim objGrid As New clsGrid

        With objGrid
            .Initialise(g_vsPrinter)
            objFontData = CType(g_objOptions.Fonts.Item("ProjectInformation"), clsFont)
            SetFont(objFontData.Name, 12, objFontData.Color, True, True, False)


            DrawPara("")

            DrawPara("References")

            .SetColumns(25, 12, 48, 15)
            .AddColumns("Name", "Version", "Path", "Type")
            .SetHeader()


            ' Project.Object is cast to VSLangProj.VSProject to reach the reference list.
            objProj = CType(Project.Object, VSLangProj.VSProject)

            For Each objReference In objProj.References
                ' COM references are labelled "COM" and assembly references "Assembly".
                Select Case objReference.Type
                    Case VSLangProj.prjReferenceType.prjReferenceTypeActiveX
                        ReferenceType = "COM"
                    Case VSLangProj.prjReferenceType.prjReferenceTypeAssembly
                        ReferenceType = "Assembly"
                End Select

                ' The version is shown as four dotted parts: major, minor, build and revision.
                .AddColumns(objReference.Name, String.Format("{0}.{1}.{2}.{3}", objReference.MajorVersion, objReference.MinorVersion, objReference.BuildNumber, objReference.RevisionNumber), objReference.Path, ReferenceType)


            Next

            .PrintGrid("ProjectInformation", 1)
        End With

    End Sub

    ''' <summary>
    ''' Total of the line counts from the last OutputProjectItemDetails call.
    ''' </summary>
    Dim m_TotalLineCount As Long
    ' Project Item details
    ' Name, Filename, #of lines
    ' Project Item - Lines of code
    Private Function OutputProjectItemDetails(ByVal Project As EnvDTE.Project) As Object
        Dim Elements As EnvDTE.CodeElements
        Dim Element As EnvDTE.CodeElement
        Dim objProp As EnvDTE.Property
        Dim Properties As EnvDTE.Properties
        Dim TotalCodeLinesInProjectItem As Long
        Dim objFontData As clsFont


        Dim objGrid As New clsGrid

        With objGrid
            .Initialise(g_vsPrinter)
            objFontData = CType(g_objOptions.Fonts.Item("ProjectInformation"), clsFont)
            SetFont(objFontData.Name, 12, objFontData.Color, True, True, False)

            DrawPara("")

            DrawPara("Project Items")

            .SetColumns(25, 65, "> 10")

            .AddColumns("Name", "Filename", "Lines")

            Dim projItm As EnvDTE.ProjectItem
            ' A folder's own items are added to the end of this list while it is walked.
            Dim colItems As New Collection

            m_TotalLineCount = 0

            For Each projItm In Project.ProjectItems
                colItems.Add(projItm)
            Next
            ' Items without a code model are treated as folders: their children are appended to
            ' colItems and reached later by the same loop.
            For Each projItm In colItems
                If Not projItm.FileCodeModel Is Nothing Then
                    Elements = projItm.FileCodeModel.CodeElements

                    TotalCodeLinesInProjectItem = 0
                    For Each Element In Elements
                        If Element.IsCodeType Then
                            TotalCodeLinesInProjectItem = TotalCodeLinesInProjectItem + CType(Element.EndPoint.Line - Element.StartPoint.Line + 1, Long)
                        End If
                    Next

                    .AddColumns(projItm.Name, projItm.FileNames(0), CType(TotalCodeLinesInProjectItem, String))

                    m_TotalLineCount = m_TotalLineCount + TotalCodeLinesInProjectItem
                Else
                    For Each oItem As EnvDTE.ProjectItem In projItm.ProjectItems
                        colItems.Add(oItem)
                    Next
                End If
            Next

            .AddColumns("", "", "")
            ' The total row follows an empty row.
            .AddColumns("", "Total Number of source code lines", "" & m_TotalLineCount.ToString)

            .PrintGrid("ProjectInformation", 1)
        End With


    End Function

    ' Export Header information
    Private Sub ExportHeader()


        ' Exit if no output file has been supplied
        If Len(g_vsPrinter.ExportFile) = 0 Then
            Exit Sub
        End If

        ' Header is only written for RTF export
        If g_vsPrinter.ExportFormat <> VSPrinter7Lib.ExportFormatSettings.vpxRTF Then
            Exit Sub
        End If

        ' The header text is split on "|" into left, centre and right parts and placed in a
        ' one-paragraph RTF block with tabs between them; a missing part is left empty.
        Dim strTemp As String
        ' Exit if no Header information
        strTemp = g_vsPrinter.Header
        If Len(strTemp) = 0 Then
            Exit Sub
        End If

        ' Backslashes are doubled first so RTF reads them as text; the PAGE field inserted next
        ' keeps its own single backslashes.
        strTemp = Replace(strTemp, "\", "\\")
        ' E.g. "MyApp|Page %d" gives the left part "MyApp" and the centre part "Page" followed by
        ' a page-number field, with an empty right part.
        strTemp = Replace(strTemp, "%d", "{\field{\*\fldinst PAGE}}")

        Dim buff As Object = Split(strTemp, "|")
        Dim s As String
        s = "{\rtf1\viewkind4\uc1\pard\lang2057\b\f0\fs17 {{left}} \tab " & _
        "{{center}} \tab {{right}}\par }"

        s = Replace(s, "{{left}}", buff(0))
        If UBound(buff) >= 1 Then
            s = Replace(s, "{{center}}", buff(1))
        End If
        If UBound(buff) >= 2 Then
            s = Replace(s, "{{right}}", buff(2))
        End If
        s = Replace(s, "{{center}}", "")
        s = Replace(s, "{{right}}", "")

        ' The block is written raw into the RTF export at the current position.
        g_vsPrinter.ExportRaw = s

    End Sub

    ''' <summary>
    ''' Resets the indentation state, the same reset done at the start of each run.
    ''' </summary>
    Friend Sub Initialise()
        m_objIndent.ResetIndentation = 0
    End Sub

    Friend Sub Dispose() Implements System.IDisposable.Dispose
        ' m_fPreview is Nothing after a run that printed or produced no output, and before any run.
        If Not Me.m_fPreview Is Nothing Then Me.m_fPreview.Dispose()
        ' Clearing the field after disposing means a second call does nothing.
        Me.m_fPreview = Nothing
    End Sub

End Class
