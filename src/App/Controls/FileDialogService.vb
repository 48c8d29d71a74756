Namespace App.Controls
''' <summary>
''' A request for a message box. MessageDisplayBridge serves it and fills in MessageBoxResult.
''' </summary>
Public Class FileDialogService
    ''' <summary>
    ''' Chooses which buttons the box offers.
    ''' </summary>
    Public Enum FileDialogMode
        Ok
        OkCancel
        YesNo
        YesNoCancel
    End Enum

    ''' <summary>
    ''' Chooses the box's icon kind: error, information, question or warning.
    ''' </summary>
    Public Enum FileFilterKind
        [Error]
        Information
        Question
        Warning
    End Enum

    Public Enum DialogOutcome
        Abort
        Cancel
        Ignore
        No
        None
        Ok
        Retry
        Yes
    End Enum

    ''' <summary>
    ''' Shared event, so any subscribed handler serves every request; the request itself is passed
    ''' as the event argument.
    ''' </summary>
    Public Shared Event MessageDisplayRequested As EventHandler(Of FileDialogService)

    Public Property ParentControl As Object
    Public Property ParentWindowContainer As DialogParent
    Public Property MessageBoxText As String
    Public Property MessageBoxTitle As String
    Public Property Buttons As FileDialogMode
    Public Property MessageBoxType As FileFilterKind
    ''' <summary>
    ''' Starts at None, so if no handler is subscribed, or none sets a result, ShowMessage returns
    ''' None.
    ''' </summary>
    Public Property MessageBoxResult As DialogOutcome = DialogOutcome.None

    Public Shared Function ShowMessageAsync(parent As Object, text As String, title As String, buttons As FileDialogMode, type As FileFilterKind, container As DialogParent) As Task(Of DialogOutcome)
        ' Runs ShowMessage synchronously and wraps its outcome in an already completed task;
        ' awaiting it never yields.
        Return Task.FromResult(ShowMessage(parent, text, title, buttons, type, container))
    End Function

    ''' <summary>
    ''' Raises the request and returns the outcome the user chose.
    ''' </summary>
    Public Shared Function ShowMessage(parent As Object, text As String, title As String, buttons As FileDialogMode, type As FileFilterKind, container As DialogParent) As DialogOutcome
        Dim request As New FileDialogService With {
            .ParentControl = parent, .MessageBoxText = text, .MessageBoxTitle = title,
            .Buttons = buttons, .MessageBoxType = type, .ParentWindowContainer = container}
        ' RaiseEvent runs the handlers before returning, so the result read on the next line is
        ' whatever they set; the sender is Nothing.
        RaiseEvent MessageDisplayRequested(Nothing, request)
        Return request.MessageBoxResult
    End Function
End Class

''' <summary>
''' A request for a line of text. InputDialog serves it and fills in Response.
''' </summary>
Public Class InputRequest
    Public Enum ResponseKind
        Ok
        Cancel
        Closed
    End Enum

    Public Class InputResponse
        Public Property ResponseText As String
        ''' <summary>
        ''' Nullable: stays Nothing when no handler answers the request.
        ''' </summary>
        Public Property Response As ResponseKind?
    End Class

    Public Shared Event DialogDisplayRequested As EventHandler(Of InputRequest)

    Public Property Owner As Object
    Public Property Message As String = String.Empty
    Public Property Title As String = String.Empty
    Public Property DefaultText As String = String.Empty
    ''' <summary>
    ''' Nothing leaves the caret where the dialog puts it.
    ''' </summary>
    Public Property CaretIndex As Integer?
    ''' <summary>
    ''' Created with the request and read-only, so handlers fill in this one object rather than
    ''' replace it.
    ''' </summary>
    Public ReadOnly Property Response As New InputResponse

    ''' <summary>
    ''' Raises the request and returns the response.
    ''' </summary>
    Public Function Ask() As InputResponse
        ' Handlers run synchronously; without a subscriber, Response comes back with no text and
        ' no kind.
        RaiseEvent DialogDisplayRequested(Nothing, Me)
        Return Response
    End Function
End Class
End Namespace
