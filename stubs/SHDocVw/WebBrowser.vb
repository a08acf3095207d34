' Stand-in for SHDocVw.WebBrowser, the COM interface of the Windows browser control (ieframe.dll).
' COM does not exist under Mono; HelpViewer's frmMain only stores WebBrowser1.ActiveXInstance in a
' variable of this type, so the type is plain and has no members.
Namespace SHDocVw
    Public Interface WebBrowser
    End Interface
End Namespace
