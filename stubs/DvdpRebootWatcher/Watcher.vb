' Stand-in for DvdpRebootWatcher, another program that DvdpRebootGuard starts and ends: it does
' nothing but keep running until it is ended.
Module Watcher
    Sub Main()
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
