Imports System.ComponentModel
Imports Eto.Forms

Namespace App.Controls
''' <summary>
''' What a controller holds of its view: the message sub and the command function.
''' </summary>
Public Interface IView
    Sub ProcessControllerMessage(args As Object())
    Function ExecuteCommand(command As [Enum], args As Object()) As Object
End Interface

Public Interface HxfMvvcForm
    ReadOnly Property IsVisible As Boolean
    Sub ShowForm()
    Sub HideForm()
End Interface

Public Interface ICaptionedControl
    Function GetCaption() As String
    Sub SetCaption(value As String)
End Interface

''' <summary>
''' Base of every controller. Messages reach the views bound to a controller type through
''' ControllerMessagePosted; requests to show them go through ShowViewRequested.
''' </summary>
Public MustInherit Class EventRaiser
    Public Shared Event ControllerMessagePosted As EventHandler(Of Object())
    Public Shared Event ShowViewRequested As EventHandler(Of EventArgs)

    Private Shared ReadOnly liveInstances As New Dictionary(Of Type, EventRaiser)

    Public ReadOnly Property View As IView

    Public ReadOnly Property ParentControl As HxfMvvcForm
        Get
            Return TryCast(View, HxfMvvcForm)
        End Get
    End Property

    Public Sub New(view As IView)
        Me.View = view
        liveInstances(Me.GetType()) = Me
    End Sub

    ''' <summary>
    ''' Asks for the views bound to T to be shown.
    ''' </summary>
    Public Shared Sub NotifyControllers(Of T As EventRaiser)()
        RaiseEvent ShowViewRequested(GetType(T), EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Delivers args to the views bound to T on the next turn of the UI loop.
    ''' </summary>
    Public Shared Sub Post(Of T As EventRaiser)(args As Object())
        Application.Instance.AsyncInvoke(Sub() Raise(Of T)(args))
    End Sub

    ''' <summary>
    ''' Delivers args to the views bound to T at once.
    ''' </summary>
    Public Shared Sub Raise(Of T As EventRaiser)(args As Object())
        RaiseEvent ControllerMessagePosted(GetType(T), args)
    End Sub

    Public Shared Function GetInstance(Of T As EventRaiser)() As T
        Dim found As EventRaiser = Nothing
        liveInstances.TryGetValue(GetType(T), found)
        Return DirectCast(found, T)
    End Function

    ''' <summary>
    ''' Runs the view's command function and returns its answer.
    ''' </summary>
    Public Function Raise(kind As [Enum], args As Object()) As Object
        Return View.ExecuteCommand(kind, args)
    End Function
End Class

' Controllers that ActionMenu posts to. None of their views is part of this program.
Public Class OptionsWindow : Inherits EventRaiser
    Public Sub New(view As IView)
        MyBase.New(view)
    End Sub
End Class
Public Class ShortcutsWindow : Inherits EventRaiser
    Public Sub New(view As IView)
        MyBase.New(view)
    End Sub
End Class
Public Class Hyphens : Inherits EventRaiser
    Public Sub New(view As IView)
        MyBase.New(view)
    End Sub
End Class
Public Class ExamplesWindow : Inherits EventRaiser
    Public Sub New(view As IView)
        MyBase.New(view)
    End Sub
End Class
Public Class ThemeBridge : Inherits EventRaiser
    Public Sub New(view As IView)
        MyBase.New(view)
    End Sub
End Class

''' <summary>
''' Closing a view other than the main form hides it and brings the main form forward.
''' </summary>
Public NotInheritable Class MainWindowGuard
    Friend Shared ClosingView As ViewForm

    Public Shared Sub NavigateBack()
        ClosingView?.HideForm()
        ClosingView = Nothing
        TryCast(Application.Instance.MainForm, HxfMvvcForm)?.ShowForm()
    End Sub
End Class

Partial Public MustInherit Class ViewForm
    Implements IView

    Public MustOverride Sub ProcessControllerMessage(args As Object()) Implements IView.ProcessControllerMessage
    Public MustOverride Function ExecuteCommand(command As [Enum], args As Object()) As Object Implements IView.ExecuteCommand

    Protected Overrides Sub OnClosing(e As CancelEventArgs)
        MainWindowGuard.ClosingView = Me
        MyBase.OnClosing(e)
    End Sub

    ''' <summary>
    ''' The container that hosts this view; Nothing for a top-level form.
    ''' </summary>
    Friend Function ___View_Get_Ancestor() As DialogParent
        Return TryCast(Parent, DialogParent)
    End Function
End Class
End Namespace
