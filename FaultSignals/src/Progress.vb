''' <summary>
''' Window that Signals.Save shows, filling ProgressBar1 as each signal's settings are written.
''' </summary>
Friend Class Progress

End Class
