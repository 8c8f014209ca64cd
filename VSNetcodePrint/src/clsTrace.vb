' Writes timestamped entry and exit trace lines for a component and member, only when the
' TraceCalls switch is on. The constructor creates the shared switches, so it must run before any
' trace call. The context fields are shared, so SetContext on one instance changes what every
' instance prints.
Option Compare Text
Option Strict Off
Option Explicit On 

Friend Class clsTrace
    Private Shared m_TraceCalls As BooleanSwitch

    Private Shared m_TraceDetails As TraceSwitch
    Friend Sub New()
        m_TraceCalls = New BooleanSwitch("TraceCalls", "Used for tracing procedure calls and exits")
        m_TraceDetails = New TraceSwitch("TraceDetails", "Used for detailed tracing")
    End Sub
    Friend Sub SetContext(ByVal Component As String, ByVal Member As String)
        m_ComponentName = Component
        m_MemberName = Member
    End Sub
    Friend Sub TraceMemberEntry(ByVal msg As String)
        If m_TraceCalls.Enabled Then
            Trace.WriteLine(Now & " " & m_ComponentName & " Enter " & m_MemberName & " " & msg)
            ' Entry indents and exit unindents before writing, so exit lines align with their
            ' entries; each entry therefore needs a matching exit.
            Trace.Indent()
        End If
    End Sub
    Friend Sub TraceMemberExit(ByVal msg As String)
        If m_TraceCalls.Enabled Then
            Trace.Unindent()
            Trace.WriteLine(Now & " " & m_ComponentName & " Exit  " & m_MemberName & " " & msg)
        End If
    End Sub
    Private Shared m_ComponentName As String
    Private Shared m_MemberName As String
End Class
