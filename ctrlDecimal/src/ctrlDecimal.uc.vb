' Wraps a NumericUpDown in a user control that filters keystrokes, checks the typed number when
' focus leaves and reports the result through its own ValueChanged event. A failed check cancels
' the leave and shows the message through ErrorProvider. Passing text is reformatted to
' DecimalPlaces and written back into Value before the event is raised. The flag m_ControlEntered
' is shared by Enter, KeyPress and Validated, so the first decimal separator typed after entering
' can replace the selected text.
Imports System.ComponentModel

Public Class ctrlDecimal

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Reports failure only by throwing an Exception whose message HandleValidating shows;
    ''' returning normally means the text is acceptable.
    ''' </summary>
    Private Sub ValidateInput()

        Dim Value As Decimal
        Dim lValue As Long

        If NumericUpDown.Text.Length = 0 Then
            Throw New Exception("Field cannot be empty")
        End If

        Try

            ' With no decimal places the text is parsed as Long, so "1.5" fails as non-numeric
            ' instead of being rounded.
            If (NumericUpDown.DecimalPlaces > 0) Then

                Value = Decimal.Parse(NumericUpDown.Text)

                If Value < NumericUpDown.Minimum Then
                    Throw New Exception("Value < Expected minimum")
                End If
                If Value > NumericUpDown.Maximum Then
                    Throw New Exception("Value > Expected maximum")
                End If

            Else
                lValue = Long.Parse(NumericUpDown.Text)

                If lValue < NumericUpDown.Minimum Then
                    Throw New Exception("Value < Expected minimum")
                End If
                If lValue > NumericUpDown.Maximum Then
                    Throw New Exception("Value > Expected maximum")
                End If

            End If

        Catch ex As FormatException

            ' Both parse failures share one message, so text too large for Decimal or Long is
            ' reported as non-numeric rather than out of range.
            Throw New Exception("Non numeric value")

        Catch ex As OverflowException

            Throw New Exception("Non numeric value")

        End Try

    End Sub
    Private Sub HandleValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles NumericUpDown.Validating

        Try
            ValidateInput()
        Catch ex As Exception
            ' Cancelling keeps focus in the box, and selecting all the text lets the next
            ' keystroke replace the bad entry.
            e.Cancel = True
            Me.NumericUpDown.Select(0, Me.NumericUpDown.Text.Length)
            Me.ErrorProvider.SetError(Me.NumericUpDown, ex.Message)
        End Try

    End Sub
    Private Sub HandleValidated(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDown.Validated

        Me.ErrorProvider.SetError(Me.NumericUpDown, "")

        If NumericUpDown.DecimalPlaces > 0 Then

            Dim FormattedText As String

            ' Example: Maximum 10.5 has two whole digits, so with DecimalPlaces 2 the pattern is
            ' "#0.00".
            FormattedText = New String("#"c, Decimal.Truncate(Me.NumericUpDown.Maximum).ToString().Length - 1) & "0." & New String("0"c, Me.NumericUpDown.DecimalPlaces)

            ' CDec parses with the current culture, and the custom pattern rounds to
            ' DecimalPlaces, so 3.456 with "#0.00" gives 3.46.
            Me.NumericUpDown.Text = Format(CDec(Me.NumericUpDown.Text), FormattedText)

            ' Once the value is accepted, the next decimal separator is checked for duplicates
            ' unless Enter sets the flag again.
            m_ControlEntered = False

        End If

    End Sub

    ''' <summary>
    ''' Set by Enter and cleared by KeyPress or Validated, it lets one decimal separator through
    ''' while the whole text is selected.
    ''' </summary>
    Private m_ControlEntered As Boolean = False
    ''' <summary>
    ''' The String-to-Char conversion keeps only the first character of each culture string, and it
    ''' is read once when the control is built.
    ''' </summary>
    Private m_DecimalSeparator As Char = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
    Private m_NegativeSign As Char = System.Globalization.NumberFormatInfo.CurrentInfo.NegativeSign
    Private m_GroupSeparator As Char = System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator
    Private Sub NumericUpDown_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NumericUpDown.KeyPress

        Me.ErrorProvider.SetError(Me.NumericUpDown, "")

        Dim KeyPressChar As Char = e.KeyChar
        Dim Index As Integer

        Select Case KeyPressChar

            ' Swallowing these keys means typing cannot produce a minus sign or thousands
            ' grouping.
            Case m_NegativeSign, m_GroupSeparator
                e.Handled = True

            Case m_DecimalSeparator

                If NumericUpDown.DecimalPlaces > 0 Then

                    ' Discard multiple occurrences of the decimal separator
                    Index = Me.NumericUpDown.Text.IndexOf(m_DecimalSeparator)
                    ' A second decimal separator is rejected, but not the first key after entering
                    ' the box, which replaces the selected text.
                    If Index >= 0 And Not m_ControlEntered Then
                        e.Handled = True
                    End If
                    ' This is cleared after any decimal separator, so only the first one after
                    ' entering the box gets the pass.
                    m_ControlEntered = False

                End If

        End Select

    End Sub
    Private Sub NumericUpDown_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDown.Enter

        ' Selecting everything on entry makes the first keystroke replace the old value.
        NumericUpDown.Select(0, (NumericUpDown.Text.Length))
        m_ControlEntered = True

    End Sub

    ''' <summary>
    ''' Each property forwards to the inner NumericUpDown and keeps no copy of its own.
    ''' </summary>
    Public Property DecimalPlaces() As Integer
        Get
            Return NumericUpDown.DecimalPlaces()
        End Get
        Set(ByVal Value As Integer)
            NumericUpDown.DecimalPlaces = Value
        End Set
    End Property
    Public Property Increment() As Decimal
        Get
            Return NumericUpDown.Increment
        End Get
        Set(ByVal Value As Decimal)
            NumericUpDown.Increment = Value
        End Set
    End Property
    Public Property Maximum() As Decimal
        Get
            Return NumericUpDown.Maximum
        End Get
        Set(ByVal Value As Decimal)
            NumericUpDown.Maximum = Value
        End Set
    End Property
    Public Property Minimum() As Decimal
        Get
            Return NumericUpDown.Minimum
        End Get
        Set(ByVal Value As Decimal)
            NumericUpDown.Minimum = Value
        End Set
    End Property
    Public Property Value() As Decimal
        Get
            Return NumericUpDown.Value
        End Get
        Set(ByVal Value As Decimal)
            NumericUpDown.Value = Value
        End Set
    End Property

    ''' <summary>
    ''' Carries the inner control's Value and is raised from Validated and Click, never from the
    ''' inner ValueChanged.
    ''' </summary>
    Event ValueChanged(ByVal Value As Decimal)

    Private Sub NumericUpDown_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDown.Validated

        ' Raised on every leave that passed validation (reading Value before it would reset the text) or click, even when the value has not changed.
        ' The checked text is the value: Mono may not parse a one-key entry back into Value.
        NumericUpDown.Value = Decimal.Parse(NumericUpDown.Text)
        RaiseEvent ValueChanged(NumericUpDown.Value)

    End Sub
    Private Sub NumericUpDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDown.Click

        ' Unlike the Validated path, this reports Value as it stands without running ValidateInput
        ' first.
        RaiseEvent ValueChanged(NumericUpDown.Value)

    End Sub
    ''' <summary>
    ''' Left empty, so changes made by code or by the spin buttons without a click or leave do not
    ''' raise the public event.
    ''' </summary>
    Private Sub NumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDown.ValueChanged

    End Sub
End Class
