''' <summary>What ctrlDecimal does, through the control on a shown form, as a user would type.</summary>
Public Class ctrlDecimalTests
    Implements IDisposable

    ''' <summary>
    ''' Each test sets this in ShowForm and Dispose releases it, so every test must call ShowForm
    ''' before it ends.
    ''' </summary>
    Private m_Form As Form
    ''' <summary>
    ''' WithEvents lets m_Ctrl_ValueChanged handle ValueChanged on whichever control ShowForm
    ''' assigns.
    ''' </summary>
    Private WithEvents m_Ctrl As ctrlDecimal.ctrlDecimal
    Private m_Other As TextBox
    ''' <summary>
    ''' Collects every value reported through ValueChanged, in order, so tests can check both
    ''' whether a value was reported and which came last.
    ''' </summary>
    Private m_Changed As New List(Of Decimal)

    ''' <summary>Shows the form; called inside each test, on the test's own thread.</summary>
    Private Sub ShowForm()
        m_Form = New Form
        m_Ctrl = New ctrlDecimal.ctrlDecimal
        m_Other = New TextBox
        m_Other.Location = New Point(100, 0)
        ' The second box gives focus somewhere to go, so leaving the control runs its validation.
        m_Form.Controls.AddRange(New Control() {m_Ctrl, m_Other})
        m_Form.Show()
        ' DoEvents lets the show and focus messages be processed before the test goes on, since no
        ' message loop runs on the test thread.
        Application.DoEvents()
        ' Focus must start in the inner box so that moving it away later validates the entry.
        m_Ctrl.NumericUpDown.Focus()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Form.Dispose()
    End Sub

    Private Sub m_Ctrl_ValueChanged(ByVal Value As Decimal) Handles m_Ctrl.ValueChanged
        m_Changed.Add(Value)
    End Sub

    ''' <summary>Types the text into the box and tries to move focus to the other field.</summary>
    Private Function TypeAndLeave(ByVal sText As String) As Boolean
        TypeText(sText)
        m_Other.Focus()
        Application.DoEvents()
        ' Focused stays False when validation cancels the move, so the result tells whether the
        ' entry was accepted.
        Return m_Other.Focused
    End Function

    Private Sub TypeText(ByVal sText As String)
        ' Text is set on the TextBox nested inside the NumericUpDown rather than on the
        ' NumericUpDown itself.
        For Each oInner As Control In m_Ctrl.NumericUpDown.Controls
            If TypeOf oInner Is TextBox Then oInner.Text = sText
        Next
    End Sub

    Private Function ErrorText() As String
        ' Reads the message the control's ErrorProvider shows against the inner box; the tests
        ' expect an empty string after an accepted entry.
        Return m_Ctrl.ErrorProvider.GetError(m_Ctrl.NumericUpDown)
    End Function

    <Fact>
    Public Sub ValueInRangeIsAcceptedAndReported()
        ShowForm()
        Assert.True(TypeAndLeave("7.25"))
        Assert.Equal("", ErrorText())
        Assert.Equal(7.25D, m_Ctrl.Value)
        Assert.Contains(7.25D, m_Changed)
    End Sub

    <Fact>
    Public Sub OneKeyEntryAfterAnAcceptedEntryIsTheNewValue()
        ShowForm()
        Assert.True(TypeAndLeave("7.25"))
        ' Focus must return to the inner box before a second entry, so leaving it again validates
        ' that entry.
        m_Ctrl.NumericUpDown.Focus()
        Application.DoEvents()
        Assert.True(TypeAndLeave("9"))
        Assert.Equal(9D, m_Ctrl.Value)
        Assert.Equal(9D, m_Changed.Last())
    End Sub

    <Fact>
    Public Sub AcceptedEntryWithWholeMaximumAndFourDecimalPlacesDoesNotThrow()
        ShowForm()
        ' A whole maximum with four decimal places; the accepted 7.25 must still read back
        ' exactly.
        m_Ctrl.Maximum = 20D
        m_Ctrl.DecimalPlaces = 4
        Assert.True(TypeAndLeave("7.25"))
        Assert.Equal(7.25D, m_Ctrl.Value)
    End Sub

    <Theory>
    <InlineData("", "Field cannot be empty")>
    <InlineData("abc", "Non numeric value")>
    <InlineData("0.25", "Value < Expected minimum")>
    <InlineData("11", "Value > Expected maximum")>
    Public Sub InvalidEntryIsRefusedAndKeepsFocus(ByVal sText As String, ByVal sMessage As String)
        ShowForm()
        ' False means focus stayed in the control, that is, the entry was refused.
        Assert.False(TypeAndLeave(sText))
        Assert.Equal(sMessage, ErrorText())
        Assert.True(m_Ctrl.NumericUpDown.ContainsFocus)
    End Sub

    <Fact>
    Public Sub MinusGroupAndSecondDecimalSeparatorAreDiscarded()
        ShowForm()
        ' The keys come from the current culture, so the test holds whatever the separator
        ' characters are.
        Dim oInfo = Globalization.NumberFormatInfo.CurrentInfo
        Dim sDecimal As Char = oInfo.NumberDecimalSeparator(0)
        For Each cKey As Char In {oInfo.NegativeSign(0), oInfo.NumberGroupSeparator(0)}
            Assert.True(PressKey(cKey))
        Next
        TypeText("12")
        ' With "12" in the box, a first decimal separator is kept (Handled False); after "1.5" is
        ' typed, a second one is discarded.
        Assert.False(PressKey(sDecimal))
        TypeText("1" & sDecimal & "5")
        Assert.True(PressKey(sDecimal))
    End Sub

    ''' <summary>Raises KeyPress on the inner box; True when the key was discarded.</summary>
    Private Function PressKey(ByVal cKey As Char) As Boolean
        Dim oArgs As New KeyPressEventArgs(cKey)
        ' OnKeyPress is protected, so reflection calls it on the NumericUpDown to reach its
        ' KeyPress handlers without a real keystroke.
        GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(m_Ctrl.NumericUpDown, New Object() {oArgs})
        Return oArgs.Handled
    End Function

    <Fact>
    Public Sub PropertiesReachTheInnerBox()
        ShowForm()
        m_Ctrl.DecimalPlaces = 1
        m_Ctrl.Increment = 0.5D
        m_Ctrl.Minimum = 1D
        m_Ctrl.Maximum = 20D
        m_Ctrl.Value = 3.5D
        With m_Ctrl.NumericUpDown
            ' DecimalPlaces is an Integer, so it is compared with 1; the other four values are
            ' Decimal.
            Assert.Equal(New Object() {1, 0.5D, 1D, 20D, 3.5D}, New Object() {.DecimalPlaces, .Increment, .Minimum, .Maximum, .Value})
        End With
    End Sub
End Class
