' Stand-in for TurboActivate.exe, the licence service's activation tool, which can't be had here.
' The add-in starts it from its own folder with the path of English_ALT.xml and checks the
' activation again when it ends. Like the licence service's stand-in, it always refuses: it
' activates nothing and exits.
Module TurboActivateExe

    Sub Main()
    End Sub

End Module
