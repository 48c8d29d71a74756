Imports System.IO
Imports Eto.Forms
Imports App.Controls

Namespace SeldeBex
Public Module Program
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
        PostFiles(args)
        app.Run(form)
    End Sub

    ''' <summary>
    ''' Reads the files and posts their lines to the formula writer as one OpenFiles message. A file
    ''' that cannot be read is skipped.
    ''' </summary>
    Public Sub PostFiles(paths As String())
        Dim lines As New List(Of String)
        For Each path In paths
            Try
                lines.AddRange(File.ReadAllLines(path))
            Catch
            End Try
        Next
        If paths.Length > 0 Then EventRaiser.Post(Of EventArgsType)({EventArgsType.StatusKind.OpenFiles, lines.ToArray()})
    End Sub
End Module
End Namespace
