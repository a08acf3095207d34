' Declares the state behind the track editor form: the project it edits, the view's horizontal
' scale and position, drag and selection bookkeeping, context menus, timers, and the pens and
' fonts used for the grid, ruler and cursor. The constructor only runs the designer's
' InitializeComponent, and Dispose releases the designer component list before the base form.
Imports System.Math
Imports System.Drawing.Drawing2D
Imports AudioEngine
Imports AudioEngine.AEProject
Imports GUIControls

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base form's Dispose run even if disposing the component list throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

    Public WithEvents wProject As New ProjectClass

    Dim AddY As Integer
    ''' <summary>
    ''' Pixel offsets and sizes here go through DPI.ScaleX so they grow with the display scaling.
    ''' </summary>
    Dim EventsStartX As Integer = GUIControls.DPI.ScaleX(327)

    Dim wMode As GFTrackEventsCtrlParentClass.TrackEditorModeENUM   'valore attuale della modalità scrittura/editazione
    Private pvDragDropChannelID As Long

    Dim frmThreadTimer_Lock As New Object



    Private Channels As New List(Of ChannelData)

    Private Const CP_NOCLOSE_BUTTON As Integer = &H200

    Private GlobalContextMenu_ClickedItem As String

    Private AudioEvent_ContextMenu As New ContextMenu
    Private AutomationPoint_ContextMenu As New ContextMenu
    Private AutomationLine_ContextMenu As New ContextMenu
    Private ChannelTitleBar_ContextMenu As New ContextMenu


    Public Sub New()

        Call InitializeComponent()

    End Sub


    ''' <summary>
    ''' Alpha 200 of 255 makes the cursor line slightly see-through.
    ''' </summary>
    Dim CursorPen As New Drawing.Pen(Color.FromArgb(200, Color.Blue), GUIControls.DPI.ScaleX(2))

    ''' <summary>
    ''' Horizontal zoom: with the unscaled 16, a four-beat span is 64 pixels wide.
    ''' </summary>
    Dim ViewPixelsPerBeat As Integer = GUIControls.DPI.ScaleX(16)

    Private AllowPlaybackScroll As Boolean = True


    ''' <summary>
    ''' These fields capture where a mouse press started, so later moves can be measured against it.
    ''' </summary>
    Dim MouseDownX As Integer
    Dim MouseDownY As Integer
    Dim MouseDownBeatPos As Integer
    Dim MouseDownAddY As Integer
    Dim MoveStarted As Boolean

    'Se 0 --> indica l'evento a cui appartiene il punto di automazione
    Dim MoveClickedEventID As Long
    Dim MoveStartTrackID As Long

    Dim MoveAutomation_PrevValue As Double
    Dim MoveAutomation_Factor As Double
    Dim MoveAutomation_ClickedPointID As Long

    Dim MouseDownStartTrackID As Long

    Dim MoveEventsVertically As Boolean



    Dim EvHandling_CancelAutoScroll As Boolean
    Dim Brush_SelectAllTracks As Boolean

    ''' <summary>
    ''' A press must move this far before it counts as a drag; a selection box smaller than its
    ''' minimum size is treated as too small.
    ''' </summary>
    Dim MoveTolerancePixels As Integer = GUIControls.DPI.ScaleX(4)
    Dim SelectionBoxMinSize As Integer = GUIControls.DPI.ScaleX(4)


    Dim PrevDifX As Double
    Dim PrevDifY As Integer
    Dim PrevMouseX As Integer


    Dim WithEvents Move_CheckKeysTimer As New System.Windows.Forms.Timer

    Public AlignXValue As Double = 1

    Public Event Editor_SelectionChanged As Editor_SelectionChangedEventHandler

    Dim VerticalMoveMode As WorkMode_Enum
    Dim MouseHandlingMode As MouseHandlingMode_Enum

    '''''''''''''''''''''''''''''''''''''''''''
    ''' VU - METER THREAD INFORM UI
    '''''''''''''''''''''''''''''''''''''''''''
    Dim WithEvents VUMeterTimer As New System.Windows.Forms.Timer


    Dim PrevTempoMap As Integer 'Controllo interno per vedere se fare il controllo che il cursore AudioPresentation sia uguale al LeftBeat della Form.

    Private ViewBeatPos As Integer  'beat 

    Private ViewGridStepBeats As Double = 0
    Private ViewGridXPos() As Byte    'In pixels N = BeatPerPixel
    ''' <summary>
    ''' Index 0 holds no pen; index 1 is LightGray brightened by 20, index 2 LightGray darkened by
    ''' 30, and index 3 the stock LightGray pen.
    ''' </summary>
    Private ViewGridPens() As Drawing.Pen = {Nothing, New Pen(ColorBrightness(Color.LightGray, 20)), New Pen(ColorBrightness(Color.LightGray, -30)), Pens.LightGray}

    Private RulerPen As Pen = New Pen(Color.Black)

    ''' <summary>
    ''' GraphicsUnit.Pixel gives these fonts a fixed pixel height rather than a point size.
    ''' </summary>
    Private RulerTimeCaptionFont As New Drawing.Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
    Private RulerTimeCaptionFontBold As New Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)

    Private wVideoBar_CacheBitmap As Bitmap


    ''' <summary>
    ''' These keep the beat position, zoom and width from the last video bar drawing, next to the
    ''' cached bitmap.
    ''' </summary>
    Private VideoBar_PrevBeatPos As Double
    Private VideoBar_PrevViewPixelsPerBeat As Integer
    Private VideoBar_PrevSnapshotWidth As Integer

End Class
