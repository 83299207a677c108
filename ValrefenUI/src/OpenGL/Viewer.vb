Imports Valrefen.Core
Imports Valrefen.Graphics.OpenGL

Namespace OpenGL

    ''' <summary>
    ''' A 3D view of a ViewRenderer on an OpenGL canvas, with a view tool bar (home camera, preset
    ''' views, projection, pan tool, display options, help) and a status bar (feedback text and two
    ''' progress bars). The left mouse button orbits the camera about its focal point, the middle or
    ''' right button (or the left with the pan tool) pans, and the wheel dollies.
    ''' </summary>
    Public Class Viewer
        Inherits UserControl

        Public ReadOnly tlbView As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
        Public ReadOnly tlbStatus As New ToolStrip With {.Dock = DockStyle.Bottom, .GripStyle = ToolStripGripStyle.Hidden}
        Public ReadOnly mnuDisplayOptions As New ToolStripDropDownButton("Display Options".LocalizeOrDefault()) With {.DisplayStyle = ToolStripItemDisplayStyle.Text}

        Private ReadOnly btnHome As New ToolStripButton("Home".LocalizeOrDefault())
        Private ReadOnly mnuViewOrientation As New ToolStripDropDownButton("View".LocalizeOrDefault())
        Private ReadOnly btnProjection As New ToolStripButton("Perspective".LocalizeOrDefault()) With {.CheckOnClick = True}
        Private ReadOnly btnPan As New ToolStripButton("Pan".LocalizeOrDefault()) With {.CheckOnClick = True}
        Private ReadOnly btnHelp As New ToolStripButton("?")
        Private ReadOnly lblFeedback As New ToolStripLabel()
        Private ReadOnly prgProgress As New ToolStripProgressBar With {.Visible = False, .Alignment = ToolStripItemAlignment.Right}
        Private ReadOnly prgProgressTotal As New ToolStripProgressBar With {.Visible = False, .Alignment = ToolStripItemAlignment.Right}
        Private ReadOnly Commands As Dictionary(Of ViewerCommand, ToolStripItem)

        Private Canvas As CanvasOpenGL
        Private FittedRenderer As Renderer
        Private _Viewpoint As New Viewpoint()
        Private _Projection As ViewProjection = ViewProjection.Perspective
        Private _Transform As Transform3 = Transform3.Identity
        Private LastMouse As Point
        Private FitPending As Boolean
        Private Const ZoomPadding As Double = 20 ' the margin, in pixels, that a fitted view keeps clear of the canvas's sides

        Public Sub New()
            Commands = New Dictionary(Of ViewerCommand, ToolStripItem) From {
                {ViewerCommand.DefaultCamera, btnHome}, {ViewerCommand.DefaultProjection, btnProjection},
                {ViewerCommand.PanTool, btnPan}, {ViewerCommand.ToggleHelp, btnHelp}}
            For Each preset In {DefaultView.Above, DefaultView.North, DefaultView.South, DefaultView.East, DefaultView.West, DefaultView.AboveSouthWest}
                Dim presetView = preset
                mnuViewOrientation.DropDownItems.Add(preset.ToString().LocalizeOrDefault(), Nothing, Sub() ApplyDefaultView(presetView))
            Next
            tlbView.Items.AddRange(New ToolStripItem() {btnHome, mnuViewOrientation, btnProjection, btnPan, mnuDisplayOptions, btnHelp})
            tlbStatus.Items.AddRange(New ToolStripItem() {lblFeedback, prgProgressTotal, prgProgress})
            AddHandler btnHome.Click, Sub() SetDefaultView(InitialView, True)
            AddHandler btnProjection.Click, Sub() Projection = If(btnProjection.Checked, ViewProjection.Perspective, ViewProjection.Orthographic)
            AddHandler btnPan.Click, Sub() NavigationMode = If(btnPan.Checked, NavigationMode.Pan, NavigationMode.Orbit)
            AddHandler btnHelp.Click, Sub() BasicHint.Show(("Left button: orbit.  Middle or right button: pan.  Wheel: zoom.").LocalizeOrDefault())
            btnProjection.Checked = True
            Controls.Add(tlbView)
            Controls.Add(tlbStatus)
            ViewRenderer = New ViewRenderer()
            AddHandler ViewRenderer.Redraw, Sub() RepaintCanvas()
        End Sub

#Region " Canvas "
        Public ReadOnly Property ViewRenderer As ViewRenderer

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            If Canvas IsNot Nothing Then Return
            Canvas = CanvasOpenGL.Create()
            Canvas.Dock = DockStyle.Fill
            ViewRenderer.Parent = Canvas
            AddHandler Canvas.Paint, AddressOf Canvas_Paint
            AddHandler Canvas.Resize, Sub() RepaintCanvas()
            ' A click on the view takes the focus, and under Mono the wheel with it, also from a box of a closed drop-down.
            AddHandler Canvas.MouseDown, Sub(sender, args)
                                             LastMouse = args.Location
                                             Canvas.Focus()
                                         End Sub
            AddHandler Canvas.MouseMove, AddressOf Canvas_MouseMove
            AddHandler Canvas.MouseWheel, AddressOf Canvas_MouseWheel
            Controls.Add(Canvas)
            Canvas.BringToFront()
        End Sub

        Private Sub Canvas_Paint(sender As Object, e As PaintEventArgs)
            If DisableDrawing OrElse Canvas Is Nothing OrElse Canvas.Width <= 0 OrElse Canvas.Height <= 0 Then Return
            Canvas.MakeCurrent()
            If (FitPending OrElse ViewRenderer.Renderer IsNot FittedRenderer) AndAlso View <> DefaultView.None AndAlso SceneBox IsNot Nothing Then ApplyDefaultView(View)
            ViewRenderer.Viewport = Viewport
            ' The clip distances follow the camera the user moves, unless they are set by hand; the
            ' viewpoint keeps them, as raytraces and saved views take it.
            Dim clipBox = If(CustomClipBoundingBox, SceneBox)
            If clipBox IsNot Nothing Then _Viewpoint = _Viewpoint.WithOptimumClipDistances(clipBox, Not _Viewpoint.ManualClippingPlaneNear, Not _Viewpoint.ManualClippingPlaneFar)
            ViewRenderer.Viewpoint = Viewpoint.WithAspectRatio(Viewport.AspectRatio)
            ViewRenderer.Draw()
            Canvas.SwapBuffers()
        End Sub

        ''' <summary>
        ''' Asks the canvas to draw again.
        ''' </summary>
        Public Sub RepaintCanvas()
            Canvas?.Invalidate()
        End Sub

        ''' <summary>
        ''' Draws again, first putting the camera at the initial view when asked.
        ''' </summary>
        Public Sub Redraw(applyDefaultView As Boolean)
            If applyDefaultView Then Me.ApplyDefaultView(InitialView)
            RepaintCanvas()
        End Sub

        Public Property DisableDrawing As Boolean

        Public ReadOnly Property Viewport As Viewport
            Get
                Dim size = If(Canvas Is Nothing, ClientSize, Canvas.ClientSize)
                Return New Viewport(0, 0, Math.Max(1, size.Width), Math.Max(1, size.Height))
            End Get
        End Property

        Public Sub ScaleToDpi(dpiFactor As Single)
            ControlExtensions.ScaleToDpi(Me, dpiFactor)
        End Sub
#End Region

#Region " Camera "
        Public Property Viewpoint As Viewpoint
            Get
                Return _Viewpoint
            End Get
            Set(value As Viewpoint)
                _Viewpoint = value
                RepaintCanvas()
            End Set
        End Property

        Public Property Projection As ViewProjection
            Get
                Return _Projection
            End Get
            Set(value As ViewProjection)
                _Projection = value
                btnProjection.Checked = value = ViewProjection.Perspective
                Viewpoint = Viewpoint.WithProjection(value)
            End Set
        End Property

        Public WriteOnly Property ManualClippingPlaneNear As Boolean
            Set(value As Boolean)
                Viewpoint = Viewpoint.WithManualClippingPlaneNear(value)
            End Set
        End Property

        Public WriteOnly Property ManualClippingPlaneFar As Boolean
            Set(value As Boolean)
                Viewpoint = Viewpoint.WithManualClippingPlaneFar(value)
            End Set
        End Property

        ''' <summary>
        ''' The view the home command returns to.
        ''' </summary>
        Public Property InitialView As DefaultView = DefaultView.AboveSouthWest

        ''' <summary>
        ''' Clips preset views to this box rather than the whole scene.
        ''' </summary>
        Public Property CustomClipBoundingBox As AxisAlignedBoundingBox3

        ''' <summary>
        ''' The frame of the scene: setting it moves the camera into the new frame.
        ''' </summary>
        Public Property Transform As Transform3
            Get
                Return _Transform
            End Get
            Set(value As Transform3)
                _Transform = If(value, Transform3.Identity)
                Viewpoint = Viewpoint.Transform(_Transform)
            End Set
        End Property

        Public Property NavigationMode As NavigationMode = NavigationMode.Orbit

        Private ReadOnly Property SceneBox As AxisAlignedBoundingBox3
            Get
                Return ViewRenderer.Renderer?.BoundingBox
            End Get
        End Property

        ''' <summary>
        ''' Makes the view the home view; with resetAll the camera goes there now.
        ''' </summary>
        Public Sub SetDefaultView(view As DefaultView, resetAll As Boolean)
            InitialView = view
            If resetAll Then ApplyDefaultView(view)
        End Sub

        ''' <summary>
        ''' Puts the camera at the preset view of the scene, fitted to it; before the viewer has a
        ''' scene, it is fitted when first drawn with one, and so is a scene handed over later while
        ''' the camera is still at a preset view.
        ''' </summary>
        Public Sub ApplyDefaultView(view As DefaultView)
            Dim box = SceneBox
            Viewpoint = Viewpoint.PresetView(view, Viewport.AspectRatio, Projection, Viewport, box, If(CustomClipBoundingBox, box), ZoomPadding)
            _View = view
            FitPending = box Is Nothing
            FittedRenderer = ViewRenderer.Renderer
        End Sub

        ''' <summary>
        ''' The preset view the camera was last put at; None once the user has moved it.
        ''' </summary>
        Public ReadOnly Property View As DefaultView

        ''' <summary>
        ''' Fits the scene in the view, keeping the camera's direction; redraws when asked.
        ''' </summary>
        Public Sub ZoomExtents(redraw As Boolean)
            Dim box = SceneBox
            If box Is Nothing Then Return
            _Viewpoint = Viewpoint.ZoomExtents(Viewport, box.Nodes(), ZoomPadding)
            If redraw Then RepaintCanvas()
        End Sub

        Private Sub Canvas_MouseMove(sender As Object, e As MouseEventArgs)
            Dim dx = e.X - LastMouse.X, dy = e.Y - LastMouse.Y
            LastMouse = e.Location
            If e.Button = MouseButtons.None OrElse (dx = 0 AndAlso dy = 0) Then Return
            _View = DefaultView.None
            Dim camera = Viewpoint.Camera
            If e.Button = MouseButtons.Left AndAlso NavigationMode <> NavigationMode.Pan Then
                Dim turn = Transform3.CreateRotation(camera.FocalPoint, Vector3.UnitZ, -dx * Math.PI / 360)
                Dim tilt = Transform3.CreateRotation(camera.FocalPoint, camera.ViewRightDirection, -dy * Math.PI / 360)
                Viewpoint = Viewpoint.WithCamera(camera.Transform(turn).Transform(tilt))
            Else
                Dim scale = camera.FocalDistance / Math.Max(1, Viewport.Size.Y)
                Dim up = camera.ViewRightDirection.Cross(camera.ViewDirection).Unit()
                Dim shift = camera.ViewRightDirection * (-dx * scale) + up * (dy * scale)
                Viewpoint = Viewpoint.WithCamera(camera.Transform(Transform3.CreateTranslation(shift)))
            End If
        End Sub

        Private Sub Canvas_MouseWheel(sender As Object, e As MouseEventArgs)
            Dim camera = Viewpoint.Camera
            _View = DefaultView.None
            Dim factor = If(e.Delta > 0, 0.8, 1.25)
            Viewpoint = Viewpoint.WithCamera(camera.WithPosition(camera.FocalPoint - camera.ViewDirection * factor))
        End Sub
#End Region

#Region " Tool bars "
        Public Property ViewToolbarVisible As Boolean
            Get
                Return tlbView.Visible
            End Get
            Set(value As Boolean)
                tlbView.Visible = value
            End Set
        End Property

        Public Property StatusToolbarVisible As Boolean
            Get
                Return tlbStatus.Visible
            End Get
            Set(value As Boolean)
                tlbStatus.Visible = value
            End Set
        End Property

        Public Property CommandVisible(command As ViewerCommand) As Boolean
            Get
                Dim item As ToolStripItem = Nothing
                Return Commands.TryGetValue(command, item) AndAlso item.Available
            End Get
            Set(value As Boolean)
                Dim item As ToolStripItem = Nothing
                If Commands.TryGetValue(command, item) Then item.Available = value
            End Set
        End Property

        ''' <summary>
        ''' Moves the command's button to the tool bar's overflow menu.
        ''' </summary>
        Public Property CommandOverflow(command As ViewerCommand) As Boolean
            Get
                Dim item As ToolStripItem = Nothing
                Return Commands.TryGetValue(command, item) AndAlso item.Overflow = ToolStripItemOverflow.Always
            End Get
            Set(value As Boolean)
                Dim item As ToolStripItem = Nothing
                If Commands.TryGetValue(command, item) Then item.Overflow = If(value, ToolStripItemOverflow.Always, ToolStripItemOverflow.AsNeeded)
            End Set
        End Property

        Public WriteOnly Property HomeCameraCommandVisible As Boolean
            Set(value As Boolean)
                btnHome.Available = value
            End Set
        End Property

        Public WriteOnly Property ViewOrientationCommandVisible As Boolean
            Set(value As Boolean)
                mnuViewOrientation.Available = value
            End Set
        End Property

        ''' <summary>
        ''' This viewer has no view cube, wall section, floor plane, view categories or material
        ''' transparency commands; hiding them changes nothing.
        ''' </summary>
        Public WriteOnly Property ViewCubeCommandVisible As Boolean
            Set(value As Boolean)
            End Set
        End Property

        Public WriteOnly Property WallSectionCommandVisible As Boolean
            Set(value As Boolean)
            End Set
        End Property

        Public WriteOnly Property UsingFloorPlaneCommandVisible As Boolean
            Set(value As Boolean)
            End Set
        End Property

        Public WriteOnly Property ViewCategoriesCommandVisible As Boolean
            Set(value As Boolean)
            End Set
        End Property

        Public WriteOnly Property MaterialTransparencyCommandVisible As Boolean
            Set(value As Boolean)
            End Set
        End Property

        Public Property ViewerName As String

        Public Sub Feedback(text As String)
            lblFeedback.Text = text
        End Sub

        Public Property ProgressVisible As Boolean
            Get
                Return prgProgress.Visible
            End Get
            Set(value As Boolean)
                prgProgress.Visible = value
            End Set
        End Property

        Public Property ProgressTotalVisible As Boolean
            Get
                Return prgProgressTotal.Visible
            End Get
            Set(value As Boolean)
                prgProgressTotal.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' Shows the progress of the current step, in percent.
        ''' </summary>
        Public Sub Progress(percent As Double)
            prgProgress.Style = ProgressBarStyle.Continuous
            prgProgress.Value = CInt(Math.Max(0, Math.Min(100, percent)))
        End Sub

        ''' <summary>
        ''' Shows the progress of the whole task, in percent.
        ''' </summary>
        Public Sub ProgressTotal(percent As Double)
            prgProgressTotal.Value = CInt(Math.Max(0, Math.Min(100, percent)))
        End Sub

        ''' <summary>
        ''' Shows that work goes on without a known amount.
        ''' </summary>
        Public Sub ProgressMarquee()
            prgProgress.Style = ProgressBarStyle.Marquee
        End Sub
#End Region

        ''' <summary>
        ''' The OpenGL objects are freed while the canvas's context lives; once its window is gone
        ''' they went with the context.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso Canvas IsNot Nothing AndAlso Canvas.IsHandleCreated Then
                Canvas.MakeCurrent()
                ViewRenderer.DisposeOpenGL()
                Canvas.DisposeOpenGL()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>
    ''' A window that shows a Viewer (Viewer1).
    ''' </summary>
    Public Class ViewerForm
        Inherits Form

        Public ReadOnly Viewer1 As New Viewer With {.Dock = DockStyle.Fill, .ViewerName = "Viewer1"}

        Public Sub New()
            Text = "Viewer".LocalizeOrDefault()
            Size = New Size(800, 600)
            StartPosition = FormStartPosition.CenterScreen
            Controls.Add(Viewer1)
            AddHandler Shown, Sub() Viewer1.SetDefaultView(Viewer1.InitialView, True)
        End Sub
    End Class
End Namespace
