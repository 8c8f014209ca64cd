' Builds a tab-separated text table for the VSPrinter control and prints it with AddTable.
' Initialise comes first: it binds the printer, sets landscape and makes Tab separate cells and
' carriage return separate rows. SetColumns fixes widths and clears the row buffer, SetHeader
' stores the heading row and AddColumns appends cells. PrintGrid prints and empties the rows while
' keeping format and header. Every method clears any error and returns.
Option Compare Text
Option Strict Off
Option Explicit On

Friend Class clsGrid

	Private Const COMPONENT_NAME As String = "clsGrid"

	Private m_data As String
	Private m_fmt As String
	Private m_hdr As String
	''' <summary>
	''' Highest column index, one less than the column count.
	''' </summary>
	Private m_Columns As Integer
	Private m_vsprinter As AxVSPrinter7Lib.AxVSPrinter
	''' <summary>
	''' Zero-based position of the next cell within the row being built.
	''' </summary>
	Private m_CurrentColumn As Integer

	'=========================================================================

	Public Sub Initialise(ByVal vsPrinter As AxVSPrinter7Lib.AxVSPrinter)

		On Error GoTo ErrorHandler

		'Initialise the grid detail string
		m_data = ""
		m_vsprinter = vsPrinter
		m_vsprinter.TableSep = vbTab & vbCr   'Tab and carriage return

		m_CurrentColumn = 0
		m_vsprinter.Orientation = VSPrinter7Lib.OrientationSettings.orLandscape

		Exit Sub

ErrorHandler:
		Err.Clear()

	End Sub
	''' <summary>
	''' Prints at zero left indent in the named font at size 8, then restores the saved indent and
	''' moves CurrentX to it.
	''' </summary>
	Public Sub PrintGrid(ByVal FontStyle As String, Optional ByVal IndentLevel As Integer = 1)

		On Error GoTo ErrorHandler

		Dim l_fmt As String
		Dim l_hdr As String
		Dim l_data As String
		Dim l_font As clsFont
		Dim savedIndent As Long

		l_fmt = m_fmt
		l_hdr = m_hdr
		l_data = m_data
		l_font = g_objOptions.Fonts.Item(FontStyle)

		With m_vsprinter
			.TableBorder = VSPrinter7Lib.TableBorderSettings.tbNone
			.SpaceAfter = 20
			savedIndent = .IndentLeft
			.IndentLeft = 0

			g_objCodeProcessor.SetFont(l_font.Name, 8, l_font.Color, l_font.Bold, l_font.Italic, l_font.Underline)

			.AddTable(l_fmt, l_hdr, l_data, , , True)
			.SpaceAfter = 10
			.IndentLeft = savedIndent
			.CurrentX = .IndentLeft
		End With

		m_data = ""
		m_CurrentColumn = 0

		Exit Sub

ErrorHandler:
		Err.Clear()

	End Sub
	''' <summary>
	''' A numeric item is a left-aligned weight; otherwise Before and After around a space give the
	''' alignment prefix and weight. The usable width X2 - X1 - 360 is shared by weight: weights 1
	''' and 3 over 8000 give '&lt;2000' Tab '&lt;6000' CR.
	''' </summary>
	Public Sub SetColumns(ByVal ParamArray szFmts() As Object)

		'Take a parameter list of column formats and build an array for asscoiation with the grid and the Column titles

		On Error GoTo ErrorHandler

		Dim l_widths(UBound(szFmts)) As String
		Dim l_item As String
		Dim l_tabloc(UBound(szFmts)) As String
		Dim ctr As Long

		Dim width As Double
		Dim count As Double

		Dim fmts As String

		m_Columns = UBound(szFmts)

		For ctr = LBound(szFmts) To UBound(szFmts)
			l_item = CStr(szFmts(ctr))
			If IsNumeric(Trim(l_item)) Then
				l_tabloc(ctr) = "<"
				l_widths(ctr) = l_item
			Else
				l_tabloc(ctr) = Trim(Before(l_item, " "))
				l_widths(ctr) = Trim(After(l_item, " "))
			End If
		Next ctr

		With m_vsprinter
			For ctr = LBound(l_widths) To UBound(l_widths)
				count = count + CDbl(l_widths(ctr))
			Next ctr

			.GetMargins()
			width = .X2 - .X1 - 360
		End With

		For ctr = LBound(l_widths) To UBound(l_widths)
			fmts = fmts & l_tabloc(ctr) & CStr(width * CDbl(l_widths(ctr)) / count) & vbTab
		Next ctr

		' Replace the trailing tab with the row terminator.
		fmts = Mid(fmts, 1, Len(fmts) - 1) & vbCr

		m_fmt = fmts
		m_data = ""
		m_CurrentColumn = 0

		Exit Sub

ErrorHandler:
		Err.Clear()

	End Sub
	Public Function SetHeader(ByVal ParamArray colHeaders() As Object) As String
		'Take a parameter list of column headings

		On Error GoTo ErrorHandler

		Dim l_item As Object
		Dim l_hdr As String

		For Each l_item In colHeaders
			l_hdr = l_hdr & l_item & vbTab
		Next l_item

		m_hdr = FinaliseRow(l_hdr)
		m_CurrentColumn = 0

		Exit Function

ErrorHandler:
		Err.Clear()

	End Function
	Public Sub AddColumns(ByVal ParamArray Columns() As Object)

		On Error GoTo ErrorHandler

		Dim l_Value As Object
		Dim l_item As String

		For Each l_Value In Columns
			l_item = CStr(l_Value)

			' Rows continue across calls; a row ends with CR once m_Columns + 1 cells are in it,
			' so with three columns the third value closes it.
			If m_CurrentColumn = 0 Then
				m_data = m_data & l_item
			Else
				m_data = m_data & vbTab & l_item
			End If

			m_CurrentColumn = m_CurrentColumn + 1
			If m_CurrentColumn > m_Columns Then
				m_data = m_data & vbCr
				m_CurrentColumn = 0
			End If
		Next l_Value

		Exit Sub

ErrorHandler:
		Err.Clear()

	End Sub
	Private Function FinaliseRow(ByVal szBuffer) As String

		On Error GoTo ErrorHandler

		' Drops the trailing tab and ends the row; a buffer of one character or none becomes an
		' empty row.
		If Len(szBuffer) > 1 Then
			FinaliseRow = Mid(szBuffer, 1, Len(szBuffer) - 1) & vbCr
		Else
			FinaliseRow = vbCr
		End If

		Exit Function

ErrorHandler:
		Err.Clear()

	End Function
End Class
