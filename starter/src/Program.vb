''' <summary>
''' Entry point: runs the single-instance application, which opens the main form.
''' </summary>
Module Program
    <STAThread>
    Sub Main(ByVal args() As String)
        Dim app As New Singlecon
        app.Run(args)
    End Sub
End Module

''' <summary>
''' Start-up trace, written to the console.
''' </summary>
Module man
    Sub dbg(ByVal t As String)
        Console.Out.WriteLine(t)
    End Sub
End Module
