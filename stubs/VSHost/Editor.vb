' Stand-in for Visual Studio's text editor objects (EnvDTE): the open document, its selection (the host's editor
' box) and the points in its text. Members the add-in never calls throw NotImplementedException or are plain
' properties left empty.
Imports EnvDTE

''' <summary>
''' The document, its selection and its points read the lines of a clsFileCodeModel buffer and the
''' host window's selection rather than a live editor, so they give only a read-only view. Actions
''' Visual Studio would carry out here throw NotImplementedException instead, and properties never
''' assigned give Nothing, 0 or False where Visual Studio reports real values.
''' </summary>
Public Class clsDocument
    Implements Document

    Friend Sub New(ByVal oDTE As DTE, ByVal oHost As frmHost, ByVal oProjectItem As ProjectItem, ByVal oBuffer As clsFileCodeModel)
        DTE = oDTE : ProjectItem = oProjectItem : Selection = New clsTextSelection(oDTE, oHost, oBuffer)
        FullName = WinPath(oBuffer.m_sPath) : Name = IO.Path.GetFileName(oBuffer.m_sPath) : Path = WinPath(IO.Path.GetDirectoryName(oBuffer.m_sPath)) & "\"
    End Sub

    ReadOnly Property DTE As DTE Implements Document.DTE : ReadOnly Property ProjectItem As ProjectItem Implements Document.ProjectItem : ReadOnly Property Selection As Object Implements Document.Selection
    ReadOnly Property FullName As String Implements Document.FullName : ReadOnly Property Name As String Implements Document.Name : ReadOnly Property Path As String Implements Document.Path
    Sub Unused1() Implements Document.Activate, Document.PrintOut, Document.ClearBookmarks
        Throw NotImplemented() : End Sub
    Sub Close(Optional Save As vsSaveChanges = vsSaveChanges.vsSaveChangesPrompt) Implements Document.Close
        Throw NotImplemented() : End Sub
    Function NewWindow() As Window Implements Document.NewWindow
        Throw NotImplemented() : End Function
    Function Unused2() As Boolean Implements Document.Redo, Document.Undo
        Throw NotImplemented() : End Function
    Function Save(Optional FileName As String = "") As vsSaveStatus Implements Document.Save
        Throw NotImplemented() : End Function
    Function [Object](Optional ModelKind As String = "") As Object Implements Document.[Object]
        Throw NotImplemented() : End Function
    Function MarkText(Pattern As String, Optional Flags As Integer = 0) As Boolean Implements Document.MarkText
        Throw NotImplemented() : End Function
    Function ReplaceText(FindText As String, sReplaceText As String, Optional Flags As Integer = 0) As Boolean Implements Document.ReplaceText
        Throw NotImplemented() : End Function : ReadOnly Property Unused3 As String Implements Document.Kind, Document.ExtenderCATID, Document.[Type] : ReadOnly Property Collection As Documents Implements Document.Collection
    ''' <summary>
    ''' ReadOnly and Saved share one Boolean in this stub, so setting either changes both; in Visual
    ''' Studio they are separate states. ActiveWindow and Windows give Nothing.
    ''' </summary>
    ReadOnly Property ActiveWindow As Window Implements Document.ActiveWindow : Property Unused4 As Boolean Implements Document.[ReadOnly], Document.Saved : ReadOnly Property Windows As Windows Implements Document.Windows
    ReadOnly Property Extender(ExtenderName As String) As Object Implements Document.Extender
        Get
            Throw NotImplemented() : End Get : End Property : ReadOnly Property ExtenderNames As Object Implements Document.ExtenderNames : ReadOnly Property Unused5 As Integer Implements Document.IndentSize, Document.TabSize
    Property Language As String Implements Document.Language
End Class

''' <summary>The editor box's selection; the active point (caret) is its end.</summary>
Public Class clsTextSelection
    Implements TextSelection
    Private m_oHost As frmHost
    Private m_oBuffer As clsFileCodeModel

    Friend Sub New(ByVal oDTE As DTE, ByVal oHost As frmHost, ByVal oBuffer As clsFileCodeModel)
        DTE = oDTE : m_oHost = oHost : m_oBuffer = oBuffer
    End Sub

    ReadOnly Property DTE As DTE Implements TextSelection.DTE

    ReadOnly Property ActivePoint As VirtualPoint Implements TextSelection.ActivePoint
        Get
            Dim aSelection() As Integer = m_oHost.GetSelection()
            ' The active point in this stub is always the later end, because GetSelection returns
            ' its points in text order. In Visual Studio it is the caret's end, which is the
            ' earlier point after a backward selection.
            Return New clsEditPoint(m_oBuffer, aSelection(2), aSelection(3))
        End Get
    End Property

    ''' <summary>The selected text, its lines joined by CR LF.</summary>
    Property Text As String Implements TextSelection.Text
        Get
            Dim aSelection() As Integer = m_oHost.GetSelection()
            Dim sText As String = String.Join(vbCrLf, m_oBuffer.m_aLines, aSelection(0) - 1, aSelection(2) - aSelection(0) + 1)
            Dim lngEnd As Integer = sText.Length - m_oBuffer.m_aLines(aSelection(2) - 1).Length + aSelection(3) - 1
            Return sText.Substring(aSelection(1) - 1, lngEnd - aSelection(1) + 1)
        End Get
        Set(ByVal Value As String)
            ' Unlike Visual Studio, where assigning Text replaces the selected text, this stub
            ' throws.
            Throw NotImplemented() : End Set
    End Property
    Sub ChangeCase(How As vsCaseOptions) Implements TextSelection.ChangeCase
        Throw NotImplemented() : End Sub
    Sub Unused1(Optional Extend As Boolean = False, Optional Count As Integer = 1) Implements TextSelection.CharLeft, TextSelection.CharRight, TextSelection.LineDown, TextSelection.LineUp, TextSelection.WordLeft, TextSelection.WordRight, TextSelection.PageUp, TextSelection.PageDown
        Throw NotImplemented() : End Sub
    Sub Unused2() Implements TextSelection.ClearBookmark, TextSelection.Collapse, TextSelection.OutlineSection, TextSelection.Copy, TextSelection.Cut, TextSelection.Paste, TextSelection.SetBookmark, TextSelection.SmartFormat, TextSelection.SelectAll, TextSelection.SelectLine, TextSelection.SwapAnchor, TextSelection.Tabify, TextSelection.Untabify, TextSelection.Cancel
        Throw NotImplemented() : End Sub
    Sub Unused3(Optional Count As Integer = 1) Implements TextSelection.[Delete], TextSelection.DeleteLeft, TextSelection.Indent, TextSelection.Unindent, TextSelection.NewLine, TextSelection.Backspace
        Throw NotImplemented() : End Sub
    Sub DeleteWhitespace(Optional Direction As vsWhitespaceOptions = vsWhitespaceOptions.vsWhitespaceOptionsHorizontal) Implements TextSelection.DeleteWhitespace
        Throw NotImplemented() : End Sub
    Sub Unused4(Optional Extend As Boolean = False) Implements TextSelection.EndOfLine, TextSelection.EndOfDocument, TextSelection.StartOfDocument
        Throw NotImplemented() : End Sub
    Sub StartOfLine(Optional Where As vsStartOfLineOptions = vsStartOfLineOptions.vsStartOfLineOptionsFirstColumn, Optional Extend As Boolean = False) Implements TextSelection.StartOfLine
        Throw NotImplemented() : End Sub
    Function FindPattern(Pattern As String, vsFindOptionsValue As Integer, ByRef Tags As TextRanges) As Boolean Implements TextSelection.FindPattern
        Throw NotImplemented() : End Function
    Function ReplacePattern(Pattern As String, Replace As String, vsFindOptionsValue As Integer, ByRef Tags As TextRanges) As Boolean Implements TextSelection.ReplacePattern
        Throw NotImplemented() : End Function
    Function FindText(Pattern As String, Optional vsFindOptionsValue As Integer = 0) As Boolean Implements TextSelection.FindText
        Throw NotImplemented() : End Function
    Function ReplaceText(Pattern As String, Replace As String, Optional vsFindOptionsValue As Integer = 0) As Boolean Implements TextSelection.ReplaceText
        Throw NotImplemented() : End Function
    Sub GotoLine(Line As Integer, Optional [Select] As Boolean = False) Implements TextSelection.GotoLine
        Throw NotImplemented() : End Sub
    Sub Insert(Text As String, Optional vsInsertFlagsCollapseToEndValue As Integer = 1) Implements TextSelection.Insert
        Throw NotImplemented() : End Sub
    Sub InsertFromFile(File As String) Implements TextSelection.InsertFromFile
        Throw NotImplemented() : End Sub
    Sub MoveToPoint(Point As TextPoint, Optional Extend As Boolean = False) Implements TextSelection.MoveToPoint
        Throw NotImplemented() : End Sub
    Sub MoveToLineAndOffset(Line As Integer, Offset As Integer, Optional Extend As Boolean = False) Implements TextSelection.MoveToLineAndOffset
        Throw NotImplemented() : End Sub
    Sub MoveToAbsoluteOffset(Offset As Integer, Optional Extend As Boolean = False) Implements TextSelection.MoveToAbsoluteOffset
        Throw NotImplemented() : End Sub
    Function Unused5() As Boolean Implements TextSelection.NextBookmark, TextSelection.PreviousBookmark
        Throw NotImplemented() : End Function
    Sub PadToColumn(Column As Integer) Implements TextSelection.PadToColumn
        Throw NotImplemented() : End Sub
    Sub DestructiveInsert(Text As String) Implements TextSelection.DestructiveInsert
        Throw NotImplemented() : End Sub
    Sub Unused6(Line As Integer, Column As Integer, Optional Extend As Boolean = False) Implements TextSelection.MoveTo, TextSelection.MoveToDisplayColumn
        Throw NotImplemented() : End Sub : ReadOnly Property Parent As TextDocument Implements TextSelection.Parent
    ''' <summary>
    ''' AnchorPoint, BottomPoint and TopPoint give Nothing here; Visual Studio gives the selection's
    ''' points.
    ''' </summary>
    ReadOnly Property Unused7 As VirtualPoint Implements TextSelection.AnchorPoint, TextSelection.BottomPoint, TextSelection.TopPoint
    ''' <summary>
    ''' The line and column numbers all stay 0 instead of following the selection.
    ''' </summary>
    ReadOnly Property Unused8 As Integer Implements TextSelection.AnchorColumn, TextSelection.BottomLine, TextSelection.CurrentColumn, TextSelection.CurrentLine, TextSelection.TopLine
    ''' <summary>
    ''' IsEmpty is always False in this stub, even with nothing selected.
    ''' </summary>
    ReadOnly Property Unused9 As Boolean Implements TextSelection.IsEmpty, TextSelection.IsActiveEndGreater : ReadOnly Property TextPane As TextPane Implements TextSelection.TextPane
    Property Mode As vsSelectionMode Implements TextSelection.Mode : ReadOnly Property TextRanges As TextRanges Implements TextSelection.TextRanges
End Class

''' <summary>A point in a file's text (line and column from 1): a code element's start or end, or the caret.</summary>
Public Class clsEditPoint
    Implements EditPoint, VirtualPoint
    Private m_oBuffer As clsFileCodeModel

    Friend Sub New(ByVal oBuffer As clsFileCodeModel, ByVal lngLine As Integer, ByVal lngOffset As Integer)
        m_oBuffer = oBuffer : Line = lngLine : LineCharOffset = lngOffset
    End Sub

    Property Line As Integer Implements EditPoint.Line, TextPoint.Line, VirtualPoint.Line : Property LineCharOffset As Integer Implements EditPoint.LineCharOffset, TextPoint.LineCharOffset, VirtualPoint.LineCharOffset

    ReadOnly Property AtEndOfDocument As Boolean Implements EditPoint.AtEndOfDocument, TextPoint.AtEndOfDocument, VirtualPoint.AtEndOfDocument
        Get
            Return Line >= m_oBuffer.m_aLines.Length AndAlso LineCharOffset > m_oBuffer.m_aLines(m_oBuffer.m_aLines.Length - 1).Length
        End Get
    End Property

    ''' <summary>The innermost code element of the kind holding this point's line, or Nothing.</summary>
    ReadOnly Property CodeElement(ByVal Scope As vsCMElement) As CodeElement Implements EditPoint.CodeElement, TextPoint.CodeElement, VirtualPoint.CodeElement
        Get
            ' Only the line is passed, so every column of a line finds the same element; Visual
            ' Studio locates the element by line and column.
            Return m_oBuffer.FindElement(Line, Scope)
        End Get
    End Property

    Function CreateEditPoint() As EditPoint Implements EditPoint.CreateEditPoint, TextPoint.CreateEditPoint, VirtualPoint.CreateEditPoint
        Return New clsEditPoint(m_oBuffer, Line, LineCharOffset)
    End Function

    ''' <summary>Lines Start to ExclusiveEnd - 1, each with its line break.</summary>
    Function GetLines(ByVal Start As Integer, ByVal ExclusiveEnd As Integer) As String Implements EditPoint.GetLines
        Dim sLines As String = ""
        For lngLine As Integer = Start To Math.Min(ExclusiveEnd - 1, m_oBuffer.m_aLines.Length)
            sLines &= m_oBuffer.m_aLines(lngLine - 1) & If(lngLine < m_oBuffer.m_aLines.Length, vbCrLf, "")
        Next
        Return sLines
    End Function

    ''' <summary>Moves to a line and column; past the last line, to the end of the document.</summary>
    Sub MoveToLineAndOffset(ByVal lngLine As Integer, ByVal lngOffset As Integer) Implements EditPoint.MoveToLineAndOffset
        Line = Math.Min(lngLine, m_oBuffer.m_aLines.Length)
        LineCharOffset = If(lngLine > Line, m_oBuffer.m_aLines(Line - 1).Length + 1, lngOffset)
    End Sub
    Function Unused1(Point As TextPoint) As Boolean Implements EditPoint.EqualTo, TextPoint.EqualTo, VirtualPoint.EqualTo, EditPoint.LessThan, TextPoint.LessThan, VirtualPoint.LessThan, EditPoint.GreaterThan, TextPoint.GreaterThan, VirtualPoint.GreaterThan
        Throw NotImplemented() : End Function
    Function TryToShow(Optional How As vsPaneShowHow = vsPaneShowHow.vsPaneShowCentered, Optional PointOrCount As Object = Nothing) As Boolean Implements EditPoint.TryToShow, TextPoint.TryToShow, VirtualPoint.TryToShow
        Throw NotImplemented() : End Function
    Sub Unused2(Optional Count As Integer = 1) Implements EditPoint.CharLeft, EditPoint.CharRight, EditPoint.WordLeft, EditPoint.WordRight, EditPoint.LineUp, EditPoint.LineDown
        Throw NotImplemented() : End Sub
    Sub Unused3() Implements EditPoint.EndOfLine, EditPoint.StartOfLine, EditPoint.EndOfDocument, EditPoint.StartOfDocument, EditPoint.SetBookmark, EditPoint.ClearBookmark, EditPoint.Paste
        Throw NotImplemented() : End Sub
    Sub Unused4(Point As TextPoint) Implements EditPoint.MoveToPoint, EditPoint.SmartFormat
        Throw NotImplemented() : End Sub
    Sub MoveToAbsoluteOffset(Offset As Integer) Implements EditPoint.MoveToAbsoluteOffset
        Throw NotImplemented() : End Sub
    Function Unused5() As Boolean Implements EditPoint.NextBookmark, EditPoint.PreviousBookmark
        Throw NotImplemented() : End Function
    Sub PadToColumn(Column As Integer) Implements EditPoint.PadToColumn
        Throw NotImplemented() : End Sub
    Sub Insert(Text As String) Implements EditPoint.Insert
        Throw NotImplemented() : End Sub
    Sub InsertFromFile(File As String) Implements EditPoint.InsertFromFile
        Throw NotImplemented() : End Sub
    Function GetText(PointOrCount As Object) As String Implements EditPoint.GetText
        Throw NotImplemented() : End Function
    Sub Unused6(PointOrCount As Object, Optional Append As Boolean = False) Implements EditPoint.Copy, EditPoint.Cut
        Throw NotImplemented() : End Sub
    Sub Unused7(PointOrCount As Object) Implements EditPoint.[Delete], EditPoint.OutlineSection
        Throw NotImplemented() : End Sub
    Function [ReadOnly](PointOrCount As Object) As Boolean Implements EditPoint.[ReadOnly]
        Throw NotImplemented() : End Function
    Function FindPattern(Pattern As String, Optional vsFindOptionsValue As Integer = 0, Optional ByRef EndPoint As EditPoint = Nothing, Optional ByRef Tags As TextRanges = Nothing) As Boolean Implements EditPoint.FindPattern
        Throw NotImplemented() : End Function
    Function ReplacePattern(Point As TextPoint, Pattern As String, Replace As String, Optional vsFindOptionsValue As Integer = 0, Optional ByRef Tags As TextRanges = Nothing) As Boolean Implements EditPoint.ReplacePattern
        Throw NotImplemented() : End Function
    Sub Unused8(Optional Point As TextPoint = Nothing, Optional Count As Integer = 1) Implements EditPoint.Indent, EditPoint.Unindent
        Throw NotImplemented() : End Sub
    Sub ReplaceText(PointOrCount As Object, Text As String, Flags As Integer) Implements EditPoint.ReplaceText
        Throw NotImplemented() : End Sub
    Sub ChangeCase(PointOrCount As Object, How As vsCaseOptions) Implements EditPoint.ChangeCase
        Throw NotImplemented() : End Sub
    Sub DeleteWhitespace(Optional Direction As vsWhitespaceOptions = vsWhitespaceOptions.vsWhitespaceOptionsHorizontal) Implements EditPoint.DeleteWhitespace
        ' DTE and Parent are never assigned on an edit point, so they give Nothing.
        Throw NotImplemented() : End Sub : ReadOnly Property DTE As DTE Implements EditPoint.DTE, TextPoint.DTE, VirtualPoint.DTE : ReadOnly Property Parent As TextDocument Implements EditPoint.Parent, TextPoint.Parent, VirtualPoint.Parent
    ''' <summary>
    ''' AbsoluteCharOffset, DisplayColumn and LineLength give 0 in this stub, and the position
    ''' checks below give False.
    ''' </summary>
    ReadOnly Property Unused9 As Integer Implements EditPoint.AbsoluteCharOffset, TextPoint.AbsoluteCharOffset, VirtualPoint.AbsoluteCharOffset, EditPoint.DisplayColumn, TextPoint.DisplayColumn, VirtualPoint.DisplayColumn, EditPoint.LineLength, TextPoint.LineLength, VirtualPoint.LineLength, VirtualPoint.VirtualCharOffset, VirtualPoint.VirtualDisplayColumn
    ReadOnly Property Unused10 As Boolean Implements EditPoint.AtStartOfDocument, TextPoint.AtStartOfDocument, VirtualPoint.AtStartOfDocument, EditPoint.AtEndOfLine, TextPoint.AtEndOfLine, VirtualPoint.AtEndOfLine, EditPoint.AtStartOfLine, TextPoint.AtStartOfLine, VirtualPoint.AtStartOfLine
End Class
