Imports System.IO
Imports Eto.Forms
Imports App.Controls

Namespace SeldeBex
Module Program
    ''' <summary>
    ''' Starts the formula writer. Files named on the command line are read and handed to it as
    ''' its OpenFiles message.
    ''' </summary>
    <STAThread>
    Sub Main(args As String())
        Dim app As New Application(Eto.Platform.Detect)
        MvvcBindings.Initialize()
        If app.Platform.IsGtk Then GtkNativeBridge.Attach()
        Dim form As New FormFormulaWriter()
        Dim lines As New List(Of String)
        For Each path In args
            lines.AddRange(File.ReadAllLines(path))
        Next
        If args.Length > 0 Then EventRaiser.Post(Of EventArgsType)({EventArgsType.StatusKind.OpenFiles, lines.ToArray()})
        app.Run(form)
    End Sub
End Module
End Namespace
