' Stand-in for the game Alpha & Omega.exe, which is not rebuilt: an empty window titled
' AlphaNOmega_C, the title the updater's Timer1 waits on, so that Launch has something to start.
Module Game
    Sub Main()
        System.Windows.Forms.Application.Run(New System.Windows.Forms.Form With {.Text = "AlphaNOmega_C"})
    End Sub
End Module
