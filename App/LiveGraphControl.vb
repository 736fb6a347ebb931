' Draws a scrolling line graph of a value that a background thread samples at a fixed interval.
' The constructor starts that thread as its last step. On each tick the thread copies the latest
' value given to SetSampleValue into a shared list, moves the grid offset and queues a repaint.
' OnPaint draws the grid shifted by that offset and joins the samples from right to left, two
' pixels apart. OnResize trims the list to fit the new width. The sampling thread and the window
' thread both use the list, so every access to it takes a lock on it.
Imports System.Threading
Imports System.Drawing.Drawing2D

Public Class LiveGraphControl

    Private _running As Boolean
    Private _gridSpacing As Integer
    Private _lowLimit As Integer
    Private _highLimit As Integer
    Private _threshold As Integer
    Private _gridOffset As Integer
    Private _refreshInterval As RefreshInterval
    Private _midLimit As Integer
    Private _sampleValue As Integer

    Private _sampleThread As Thread

    Private _threadStart As ThreadStart
    Private _samples As List(Of Int32)
    Private _gridColor As Color
    Private _graphColor As Color

    ''' <summary>
    ''' All fields are set before the thread starts, so SampleLoop never sees an unset list or
    ''' spacing. Double buffering and AllPaintingInWmPaint keep the repaint on every tick from
    ''' flickering.
    ''' </summary>
    Public Sub New()
        Me._threadStart = New ThreadStart(AddressOf SampleLoop)
        Me._sampleThread = New Thread(Me._threadStart)
        Me._sampleThread.IsBackground = True
        Me._gridOffset = 0
        Me._running = True
        Me._sampleValue = 0
        Me._samples = New List(Of Integer)
        Me._threshold = 0
        Me._highLimit = 100
        Me._lowLimit = 25
        Me._midLimit = 75
        Me._refreshInterval = RefreshInterval.Slow
        Me._gridSpacing = 6
        Me.InitializeComponent()
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me._sampleThread.Start()
    End Sub

    ''' <summary>
    ''' Runs on the background thread while _running stays true, sleeping between passes for the
    ''' refresh interval in milliseconds, so Slow gives one sample per second.
    ''' </summary>
    Public Sub SampleLoop()
        Do While Me._running
            ' The offset steps by 2 and wraps to 0 before it reaches the spacing. With spacing 6
            ' it runs 0, 2, 4, 0, so the vertical grid lines scroll left by the same two pixels
            ' that separate samples.
            If Me._gridOffset < Me._gridSpacing - 2 Then
                Me._gridOffset += 2
            Else
                Me._gridOffset = 0
            End If
            ' The list holds Width/2 samples, e.g. 100 for a width of 200. The Count = 0 test
            ' keeps at least one sample when Width is 0 or 1. Locked, as OnPaint and OnResize use
            ' it on the window's thread.
            SyncLock Me._samples
                If Me._samples.Count < Me.Width / 2 OrElse Me._samples.Count = 0 Then
                    Me._samples.Add(Me._sampleValue)
                Else
                    ' When the list is full, each sample moves one slot toward the front and the
                    ' oldest is lost. The newest value then fills the last slot, so the count
                    ' stays the same.
                    Dim lastIndex As Integer = Me._samples.Count - 2
                    Dim index As Integer = 0
                    Do While index <= lastIndex
                        Me._samples(index) = Me._samples(index + 1)
                        index += 1
                    Loop
                    Me._samples(Me._samples.Count - 1) = Me._sampleValue
                End If
                ' Never keeps more than 500 samples, whatever the width: the oldest go.
                Do While Me._samples.Count > 500
                    Me._samples.RemoveAt(0)
                Loop
            End SyncLock
            ' Invalidate only queues a repaint; the drawing happens later on the window thread.
            Me.Invalidate()
            Thread.Sleep(CInt(Me._refreshInterval))
        Loop
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        e.Graphics.SmoothingMode = SmoothingMode.HighQuality
        Dim gridPen As New Pen(Me.GetGridColor())
        Dim graphPen As New Pen(Me.GetGraphColor())
        ' CInt rounds, so with Height 100 and spacing 6 this gives 17 rows, and the last line, at
        ' y 102, lies outside the visible area.
        Dim rowCount As Integer = CInt(Me.Height / Me._gridSpacing)
        Dim n As Integer
        For n = 1 To rowCount
            e.Graphics.DrawLine(gridPen, 0, n * Me._gridSpacing, Me.Width, n * Me._gridSpacing)
        Next n
        Dim columnCount As Integer = CInt(Me.Width / Me._gridSpacing)
        For n = 1 To columnCount
            ' Subtracting the offset shifts every vertical line left by 0, 2 or 4 pixels with
            ' spacing 6, following the tick.
            e.Graphics.DrawLine(gridPen, n * Me._gridSpacing - Me._gridOffset, 0, n * Me._gridSpacing - Me._gridOffset, Me.Height)
        Next n
        n = 1
        SyncLock Me._samples
            ' Starts at 1 because each segment joins sample n to sample n-1; with fewer than two
            ' samples nothing is drawn.
            Do While n < Me._samples.Count
                If Me._samples(n) > Me.GetMidLimit() Or Me._samples(n) < Me.GetLowLimit() Then
                    ' Sample n sits at x = Width - 2*(Count - n), so the newest lands at Width - 2
                    ' and its predecessor lies 2 pixels further left. The y value maps
                    ' Threshold..HighLimit onto Height..0: with Height 100, HighLimit 100 and
                    ' Threshold 0, a value of 75 gives y 25. The setters keep HighLimit at least
                    ' 75 and Threshold at most 25, and the mid and low limits never change after
                    ' construction, so the divisor is at least 50.
                    e.Graphics.DrawLine(graphPen, Me.Width - (2 * (Me._samples.Count - n)), CInt((Me.Height * (Me.GetHighLimit() - Me._samples(n))) / (Me.GetHighLimit() - Me.GetThreshold())), Me.Width - (2 * ((Me._samples.Count - n) + 1)), CInt((Me.Height * (Me.GetHighLimit() - Me._samples(n - 1))) / (Me.GetHighLimit() - Me.GetThreshold())))
                Else
                    e.Graphics.DrawLine(graphPen, Me.Width - (2 * (Me._samples.Count - n)), CInt((Me.Height * (Me.GetHighLimit() - Me._samples(n))) / (Me.GetHighLimit() - Me.GetThreshold())), Me.Width - (2 * ((Me._samples.Count - n) + 1)), CInt((Me.Height * (Me.GetHighLimit() - Me._samples(n - 1))) / (Me.GetHighLimit() - Me.GetThreshold())))
                End If
                n += 1
            Loop
        End SyncLock
        ' The labels use the graph pen's brush and sit at the top left and 15 pixels above the
        ' bottom; Using disposes the brush.
        Using textBrush As Brush = graphPen.Brush
            e.Graphics.DrawString("100%", Me.Font, textBrush, 0.0!, 0.0!)
            e.Graphics.DrawString("0", Me.Font, textBrush, 0.0!, Me.Height - 15)
        End Using
        gridPen.Dispose()
        graphPen.Dispose()
        ' The border is drawn last so that the grid and the graph never cover it.
        ControlPaint.DrawBorder3D(e.Graphics, 0, 0, Me.Width, Me.Height, Border3DStyle.Flat)
    End Sub

    ''' <summary>
    ''' Drops the oldest samples so that no more than Width/2 remain: shrinking from 200 to 100
    ''' pixels wide removes the 50 oldest of 100. Growing removes nothing, and SampleLoop then fills
    ''' the extra room one sample per tick.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        SyncLock Me._samples
            If Me._samples.Count > (Me.Width / 2) Then
                Me._samples.RemoveRange(0, Me._samples.Count - CInt((Me.Width / 2)))
            End If
        End SyncLock
    End Sub

    Protected Overrides ReadOnly Property DefaultSize() As Size
        Get
            Return New Size(200, 100)
        End Get
    End Property

    ''' <summary>
    ''' Non-positive spacings are ignored, which keeps the divisions in OnPaint and the offset wrap
    ''' in SampleLoop meaningful.
    ''' </summary>
    Public Sub SetGridSpacing(ByVal spacing As Integer)
        If spacing > 0 Then
            Me._gridSpacing = spacing
        End If
    End Sub

    Public Function GetLowLimit() As Integer
        Return Me._lowLimit
    End Function

    Public Function GetHighLimit() As Integer
        Return Me._highLimit
    End Function

    ''' <summary>
    ''' Never lets the top drop below the mid limit: SetHighLimit(50) stores 75. The repaint shows
    ''' the new scale at once.
    ''' </summary>
    Public Sub SetHighLimit(ByVal value As Integer)
        If value < Me._midLimit Then
            Me._highLimit = Me._midLimit
        Else
            Me._highLimit = value
        End If
        Me.Invalidate()
    End Sub

    Public Function GetThreshold() As Integer
        Return Me._threshold
    End Function

    ''' <summary>
    ''' Caps the bottom of the scale at the low limit: SetThreshold(40) stores 25.
    ''' </summary>
    Public Sub SetThreshold(ByVal value As Integer)
        If value > Me._lowLimit Then
            Me._threshold = Me._lowLimit
        Else
            Me._threshold = value
        End If
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Takes effect once the sleep already in progress ends.
    ''' </summary>
    Public Sub SetRefreshInterval(ByVal interval As RefreshInterval)
        Me._refreshInterval = interval
    End Sub

    Public Function GetMidLimit() As Integer
        Return Me._midLimit
    End Function

    ''' <summary>
    ''' Clamps into Threshold..HighLimit, so with the defaults 120 is stored as 100 and -5 as 0.
    ''' Nothing is drawn here: the value enters the list on the next tick and repeats on every tick
    ''' until it changes.
    ''' </summary>
    Public Sub SetSampleValue(ByVal value As Integer)
        If value > Me._highLimit Then
            Me._sampleValue = Me._highLimit
        Else
            If value < Me._threshold Then
                Me._sampleValue = Me._threshold
            Else
                Me._sampleValue = value
            End If
        End If
    End Sub

    Public Function GetGridColor() As Color
        Return Me._gridColor
    End Function

    Public Sub SetGridColor(ByVal value As Color)
        Me._gridColor = value
    End Sub

    Public Function GetGraphColor() As Color
        Return Me._graphColor
    End Function

    Public Sub SetGraphColor(ByVal value As Color)
        Me._graphColor = value
    End Sub

    ''' <summary>
    ''' Each value is the number of milliseconds SampleLoop sleeps between samples.
    ''' </summary>
    Public Enum RefreshInterval
        Fast = 100
        Normal = 500
        VeryFast = 20
        Slow = 1000
    End Enum
End Class
