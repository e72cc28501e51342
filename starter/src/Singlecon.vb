' Runs the program as a single instance: the first launch initializes, configures extd, parses its
' own arguments and creates the propscope main form, while later launches hand their arguments to
' the running copy through the same parseCommandLine.
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Runtime.CompilerServices
Imports fentanor
Imports vplib

Public Class Singlecon
	Inherits WindowsFormsApplicationBase

	Protected Overrides Sub OnCreateMainForm()
		man.dbg("Starting!")
		Try
			init()
		Catch e As Exception
			System.Console.Out.WriteLine("An exception happend while creating form:")
			System.Console.Out.WriteLine(e.Message & e.StackTrace)
		End Try
		With extd
			.mode = 1
			.initfirm(Application.StartupPath, "propscope")
			.weburl = "http://vendor.example/propscope/{0}"
		End With

		fileio.parseCommandLine(System.Environment.GetCommandLineArgs)

		Me.MainForm = New propscope
	End Sub

    Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As StartupNextInstanceEventArgs) _
        Handles MyBase.StartupNextInstance
        e.BringToForeground = True
        ' parseCommandLine skips entry 0, where the first launch has the program's path.
        Dim args(e.CommandLine.Count) As String
        ' With two arguments, args has three slots, and slot 0 stays Nothing.
        e.CommandLine.CopyTo(args, 1)
        fileio.parseCommandLine(args)
    End Sub

    Public Sub New()
        MyBase.New()
        ' This is set in the constructor, before the application starts.
        Me.IsSingleInstance = True
    End Sub
End Class
