''' <summary>
''' Example: a ctrlDecimal beside a second field to move focus to; each ValueChanged value is shown
''' in a label.
''' </summary>
Public Class Program
    Inherits Form

    Private WithEvents m_ctrlDecimal As New ctrlDecimal.ctrlDecimal
    Private m_txtOther As New TextBox
    Private m_lblValue As New Label

    Public Sub New()
        Text = "ctrlDecimal example"
        ClientSize = New Size(300, 110)
        m_ctrlDecimal.Location = New Point(12, 12)
        m_txtOther.Location = New Point(100, 12)
        m_lblValue.Location = New Point(12, 50)
        m_lblValue.AutoSize = True
        m_lblValue.Text = "ValueChanged: (none yet)"
        Controls.AddRange(New Control() {m_ctrlDecimal, m_txtOther, m_lblValue})
    End Sub

    Private Sub m_ctrlDecimal_ValueChanged(ByVal Value As Decimal) Handles m_ctrlDecimal.ValueChanged
        m_lblValue.Text = "ValueChanged: " & Value.ToString()
    End Sub

    Public Shared Sub Main()
        Application.Run(New Program)
    End Sub
End Class
