' A fixed-size palette window that owns a VoltageDisplayModel and moves its data in and out
' through the clipboard, XML files and drag-and-drop between figure tiles. The constructor builds
' the model before the widgets and raises an Initialize event once both exist. Toolbar and menu
' handlers call the same public methods, so both routes behave the same. The model calls back
' through ExecuteCommand to switch the hourglass cursor. The nested FigureView tiles share the
' model's selected figure and pass figures to one another by dragging.
Imports LogicPalet
Imports SeldeBex

Imports Eto.Drawing
Imports Eto.Forms

Namespace App.Controls

Partial Public Class PaletteWindow
    Inherits ViewForm

    #Region "UI Builder"
    '----------------------------------------------------------------------------------
    '  Construction of Form [must be called in the constructor]
    '----------------------------------------------------------------------------------
    Private Sub InitializeComponent()
        _viewModel = New VoltageDisplayModel(Me)
        _pvoltageDisplayModel = _viewModel
    End Sub
    #End Region
    
    #Region "Designer Section"
    
    ''' <summary>
    ''' The layout must exist before InitializeComponent and InitializeWidgets run, and the model is
    ''' created before the widgets, so widget setup can already reach _pvoltageDisplayModel.
    ''' </summary>
    Public Sub New()
        Me._Layout = New Eto.Forms.DynamicLayout
        InitializeComponent()
        InitializeWidgets()
        Title = EncodedStrings.DecodeString143()
        Style = EncodedStrings.DecodeText066()

        ' Configure the form size
        Maximizable = False
        ' With both flags off, the window keeps the size its layout produced.
        Resizable = False
        
        ' The null-conditional call skips the Initialize event when GetInstance returns Nothing.
        EventRaiser.GetInstance(Of EventArgsType)()?.Raise(EventArgsType.CommandKind.Initialize, Nothing)

    End Sub

    ''' <summary>
    ''' Copies the model's text to the clipboard rather than changing any selection;
    ''' FontSettings.IsCompact chooses between compact and full text.
    ''' </summary>
    Public Sub UpdateSelection()
        If FontSettings.IsCompact() Then
            Clipboard2.SetClipboardText(_pvoltageDisplayModel.GetCompactText())
        Else
            Clipboard2.SetClipboardText(_pvoltageDisplayModel.GetFullText())
        End If
    End Sub
    
    ''' <summary>
    ''' Reads the clipboard into the model, passing the current compact setting as the last
    ''' argument, whereas OpenFile always passes False.
    ''' </summary>
    Public Sub ExportPalette()
        _pvoltageDisplayModel.LoadFileXmlToModel(Clipboard2.GetClipboardText(), Nothing, EncodedStrings.DecodeText027(), False, FontSettings.IsCompact())
    End Sub

    Public Sub ShowPaletteOptions()
        EventRaiser.Post(Of EventArgsType)(New Object() {EventArgsType.StatusKind.ShowOptions, Me})
    End Sub
    
    ''' <summary>
    ''' Writes an XML snapshot of the model's PciDataContainer to the chosen path, replacing any
    ''' existing file.
    ''' </summary>
    Public Sub SaveFile()
        Dim dialog As New SaveFileDialog With {
        .Title = EncodedStrings.DecodeText026()
        }
        ' SaveFile and OpenFile build the same filter, and adding it before making it
        ' CurrentFilter makes it the dialog's active choice.
        Dim fileFilter As New FileFilter(EncodedStrings.DecodeString055(), EncodedStrings.DecodeString056())
        'Workaround for bug in Eto.Forms https://github.com/picoe/Eto/issues/1329
        If Platform.IsGtk Then
            fileFilter.Name = EncodedStrings.DecodeString057()
        End If
        dialog.Filters.Add(fileFilter)
        dialog.CurrentFilter = fileFilter
        ' Any result other than Ok leaves the model and the disk untouched.
        If dialog.ShowDialog(Me) = DialogResult.Ok Then
            Try
                ' A failed write is reported under the dialog's title; the model is unchanged.
                System.IO.File.WriteAllText(dialog.FileName, _pvoltageDisplayModel.PciDataContainer.GetSnapshot().SerializeToXmlDoc().OuterXml)
            Catch ex As Exception
                'not encapsulating this.
                FileDialogService.ShowMessage(Me, ex.Message, dialog.Title, FileDialogService.FileDialogMode.Ok, FileDialogService.FileFilterKind.Error, Nothing)
            End Try
        End If
    End Sub
    
    Public Sub OpenFile()
        Dim dialog As New OpenFileDialog With {
        .Title = EncodedStrings.DecodeText024()
        }
        Dim fileFilter As New FileFilter(EncodedStrings.DecodeString055(), EncodedStrings.DecodeString056())
        'Workaround for bug in Eto.Forms https://github.com/picoe/Eto/issues/1329
        If Platform.IsGtk Then
            fileFilter.Name = EncodedStrings.DecodeString057()
        End If
        dialog.Filters.Add(fileFilter)
        dialog.CurrentFilter = fileFilter
        ' The dialog accepts only a path that already exists.
        dialog.CheckFileExists = True
        If dialog.ShowDialog(Me) = DialogResult.Ok Then
            Dim loadXMl As String = Nothing
            Try
                ' If the read fails, the method returns without a message and without calling the
                ' model.
                loadXMl = System.IO.File.ReadAllText(dialog.FileName)
            Catch
                'not encapsulating this.
                Return
            End Try
            _pvoltageDisplayModel.LoadFileXmlToModel(loadXMl, Nothing, EncodedStrings.DecodeText025(), False, False)
        End If
    End Sub
    #End Region

    ''' <summary>
    ''' The empty override means this window ignores every controller message.
    ''' </summary>
    Public Overrides Sub ProcessControllerMessage(args As Object())
    End Sub
    
    ''' <summary>
    ''' Accepts only VoltageDisplayCommands values and throws ArgumentException for any other enum
    ''' type. Both cursor commands return True on every platform, but only under WPF do they act;
    ''' other values of that enum return Nothing.
    ''' </summary>
    Public Overrides Function ExecuteCommand(command As [Enum], args As Object()) As Object
        'Convert & validate
        If Not TypeOf command Is VoltageDisplayModel.VoltageDisplayCommands Then
            Throw New ArgumentException(EncodedStrings.DecodeText022())
        End If
        
        Dim result As Object
        Select Case CType(command, VoltageDisplayModel.VoltageDisplayCommands)
            Case VoltageDisplayModel.VoltageDisplayCommands.SetHourGlassCursor
                If Not Platform.IsWpf Then
                    result = True
                Else
                    ' Under WPF, the pointer is moved to the centre of the window's bounds before
                    ' the native cursor call.
                    Mouse.Position = Bounds.Center
                    MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeText023(), New Object() {})
                    result = True
                End If
            
            Case VoltageDisplayModel.VoltageDisplayCommands.CloseHourGlass
                If Not Platform.IsWpf Then
                    result = True
                Else
                    ' Restores the ordinary arrow cursor from Cursors.Cached.
                    Cursor = Cursors.Cached(CursorType.Arrow)
                    result = True
                End If

            Case Else
                result = Nothing
            
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Each button handler and its matching menu handler call the same method, so a change to that
    ''' method affects both.
    ''' </summary>
    Private Sub UpdateSelectionButton_Executed(sender As Object, e As System.EventArgs)
        UpdateSelection()
    End Sub

    Private Sub ExportPaletteButton_Executed(sender As Object, e As System.EventArgs)
        Me.ExportPalette()
    End Sub

    Private Sub OpenFileButton_Executed(sender As Object, e As System.EventArgs)
        Me.OpenFile()
    End Sub

    Private Sub SaveFileButton_Executed(sender As Object, e As System.EventArgs)
        SaveFile()
    End Sub

    Private Sub ShowPaletteOptionsButton_Executed(sender As Object, e As System.EventArgs)
        Me.ShowPaletteOptions()
    End Sub

    Private Sub UpdateSelectionMenu_Executed(sender As Object, e As System.EventArgs)
        UpdateSelection()
    End Sub

    Private Sub ExportPaletteMenu_Executed(sender As Object, e As System.EventArgs)
        Me.ExportPalette()
    End Sub

    Private Sub OpenFileMenu_Executed(sender As Object, e As System.EventArgs)
        Me.OpenFile()
    End Sub

    Private Sub SaveFileMenu_Executed(sender As Object, e As System.EventArgs)
        SaveFile()
    End Sub
    
    
    Partial Public Class FigureView
        Inherits ImageView
        Implements IDrawingFigureMono
        
        Public Property XFigure As IDrawingFigure Implements IDrawingFigureMono.XFigure
        ''' <summary>
        ''' Set once by the constructor from aHorizontalNumber; XColumnNumber takes aVerticalNumber.
        ''' </summary>
        Public ReadOnly Property XRowNumber As Integer Implements IDrawingFigureMono.XRowNumber
        Public ReadOnly Property XColumnNumber As Integer Implements IDrawingFigureMono.XColumnNumber

        ''' <summary>
        ''' A tile is either a normal figure, which can be selected and can receive drops, or a
        ''' placeholder, which acts only as a drag source.
        ''' </summary>
        Public Sub New(aViewModel As VoltageDisplayModel, aHorizontalNumber As Integer, aVerticalNumber As Integer, aFigure As IDrawingFigure, Optional aImageType As EImageType = EImageType.Actual, Optional isPlaceHolderImage As Boolean = False)
            _ownerModel = Nothing
            _imageType = EImageType.Actual
            _isPlaceHolderImage = False
            AllowDrop = True
            ' Placeholder tiles get a tooltip on every platform except GTK.
            If isPlaceHolderImage AndAlso Not Platform.IsGtk Then ToolTip = EncodedStrings.DecodeString035()
            ' XFigure is still Nothing here and _imageType is Actual, so the later UpdateImage
            ' call replaces this image once the arguments are stored.
            If Not isPlaceHolderImage Then UpdateImageNormal()

            Me._ownerModel = aViewModel
            Me.XFigure = aFigure
            Me._XRowNumber = aHorizontalNumber
            Me._XColumnNumber = aVerticalNumber
            Me._imageType = aImageType
            Me._isPlaceHolderImage = isPlaceHolderImage

            UpdateImage()
            ' The control takes the size of the image UpdateImage chose: DefaultSize for normal
            ' tiles, SmallSize for placeholders.
            Size = Image.Size

            'Handling mouse down event
            AddHandler MouseDown, Async Sub(sender As Object, e As MouseEventArgs)
                                      ' A press selects a normal tile at once. After 250 ms, if
                                      ' the primary button is still down, a drag starts: Copy from
                                      ' a placeholder, Move from a tile. A quick click therefore
                                      ' only selects.
                                      If Not Me._isPlaceHolderImage AndAlso aViewModel IsNot Nothing Then
                                          aViewModel.SetSelectedFigure(Me)
                                      End If
                                      Await Task.Delay(250)
                                      If Mouse.IsAnyButtonPressed(MouseButtons.Primary) Then
                                          If Platform.IsMac Then MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString001(), New Object() {})
                                          Dim data As New DataObject()
                                          ' The payload holds only fixed strings; the drop handler
                                          ' identifies the dragged figure from e.Source, not from
                                          ' this data.
                                          data.SetString(EncodedStrings.DecodeString002(), EncodedStrings.DecodeString003())
                                          Try
                                              ' Any exception from DoDragDrop is swallowed, so a
                                              ' failed drag leaves the tile as it was.
                                              DoDragDrop(data, If(isPlaceHolderImage, DragEffects.Copy, DragEffects.Move))
                                          Catch ex As Exception
                                          End Try
                                      End If
                                  End Sub

            'Handling figure drop event
            AddHandler DragDrop, Sub(sender As Object, e As DragEventArgs)
                                     ' Only a drop from a different FigureView onto a normal tile
                                     ' is handled. The target gets a clone of the source figure,
                                     ' or Nothing if the source has none. A normal source is then
                                     ' passed to ReleaseFigure, while a placeholder source keeps
                                     ' its figure, so placeholders can be dragged from again and
                                     ' again.
                                     If TypeOf e.Source Is FigureView AndAlso Not Me._isPlaceHolderImage AndAlso e.Source IsNot Me Then
                                         Dim source As FigureView = CType(e.Source, FigureView)
                                         Me.XFigure = source.XFigure?.Clone()
                                         Me.UpdateImage()
                                         If Not source._isPlaceHolderImage Then
                                             VoltageDisplayModel.ReleaseFigure(source)
                                         End If
                                         If aViewModel IsNot Nothing Then
                                             ' The selection is cleared after every accepted drop.
                                             aViewModel.SetSelectedFigure(Nothing)
                                         End If
                                     End If
                                 End Sub

            'Handling the figure drop into placeholder figure
            AddHandler DragOver, AddressOf OnFigureDragOver

            AddHandler DragLeave, AddressOf OnFigureDragLeave
        End Sub

        Public Sub UpdateImageNormal()
            Image = IconFactory.GetImage(XFigure, IconFactory.DefaultSize, _imageType, Nothing)
        End Sub

        Public Sub UpdateImageHighlighted()
            ' A grey tint with 0.6 alpha marks the selected tile; UpdateImageNormal passes Nothing
            ' for no tint.
            Dim rgba = New Color(0.7F, 0.7F, 0.7F, 0.6F)
            Image = IconFactory.GetImage(XFigure, IconFactory.DefaultSize, _imageType, rgba)
        End Sub

        ''' <summary>
        ''' A normal tile is redrawn at DefaultSize, redrawn tinted if the model reports it as the
        ''' selected figure, and then the model is asked to refresh the selection. A placeholder is
        ''' drawn at SmallSize and skips the selection steps.
        ''' </summary>
        Public Sub UpdateImage() Implements IDrawingFigureMono.UpdateImage
            If Not Me._isPlaceHolderImage Then
                Image = IconFactory.GetImage(XFigure, IconFactory.DefaultSize, _imageType, Nothing)
                If Me Is _ownerModel?.GetSelectedFigure() Then
                    UpdateImageHighlighted()
                End If
                _ownerModel?.RefreshSelection()
            Else
                Image = IconFactory.GetImage(XFigure, IconFactory.SmallSize, _imageType, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Drag effects: a placeholder source gives Copy, except over a different placeholder
        ''' (None). A tile source gives Move over another tile and None over a placeholder. For
        ''' example, tile over placeholder ends with None, plus the Mac native call for that case.
        ''' </summary>
        Private Sub OnFigureDragOver(sender As Object, e As DragEventArgs)
            If Not TypeOf e.Source Is FigureView Then Return
            If CType(e.Source, FigureView)._isPlaceHolderImage Then
                e.Effects = DragEffects.Copy
                If Me._isPlaceHolderImage AndAlso Me IsNot e.Source Then
                    e.Effects = DragEffects.None
                End If
            Else
                If Not Me._isPlaceHolderImage Then
                    If Platform.IsMac Then MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString001(), New Object() {})
                    e.Effects = DragEffects.Move
                End If
                If Me._isPlaceHolderImage Then
                    e.Effects = DragEffects.None
                    If Platform.IsMac Then MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString034(), New Object() {})
                End If
            End If
        End Sub

        Private Sub OnFigureDragLeave(sender As Object, e As DragEventArgs)
            ' On Mac, leaving a tile while dragging a FigureView makes the same native call as the
            ' None case in OnFigureDragOver.
            If TypeOf e.Source Is FigureView AndAlso Platform.IsMac Then MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString034(), New Object() {})
        End Sub
    End Class

End Class

End Namespace
