' Stand-in for UIAutomationClient's AutomationElement: Mono has no such assembly, and the form's
' Shared field of this type fails to load without it. Nothing calls a member, so it has none.
Namespace System.Windows.Automation
    Public Class AutomationElement
    End Class
End Namespace
