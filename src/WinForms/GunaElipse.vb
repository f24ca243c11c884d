' Clips a target control or form to a rounded rectangle by giving it a native GDI region, and
' keeps that shape current. A Windows Forms timer created in InitializeComponent fires once, about
' 5 ms after construction, then hooks the target's Resize event and applies the first region.
' Later resizes rebuild the region and raise TargetControlResized. When no target is set, the root
' container found through the designer host is used.
Namespace WinForms

    Public Class GunaElipse : Inherits System.ComponentModel.Component

        Private Declare Function CreateRoundRectRgn Lib "Gdi32.dll" (ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer, ByVal ellipseWidth As Integer, ByVal ellipseHeight As Integer) As IntPtr
        Private Declare Function DeleteObject Lib "Gdi32.dll" (ByVal hObject As IntPtr) As Boolean
        Private Sub RoundCorners(ByVal target As Form, ByVal diameter As Integer)
            Try
                target.FormBorderStyle = FormBorderStyle.None
                ' The region is fixed to the size at this moment, so it must be rebuilt after
                ' every resize. Region.FromHrgn copies the native region, which is then deleted,
                ' and the region it replaces is disposed.
                SetRoundRegion(target, diameter)
            Catch ex As Exception
            End Try
        End Sub
        Private Sub RoundCorners(ByVal target As Control, ByVal diameter As Integer)
            Try
                SetRoundRegion(target, diameter)
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Builds the region from the control's current size, with both ellipse axes equal to the
        ''' diameter; a 200 by 100 control with diameter 9 gets a region from 0,0 to 200,100 with
        ''' 9-pixel corner curves.
        ''' </summary>
        Private Sub SetRoundRegion(ByVal target As Control, ByVal diameter As Integer)
            Dim hRgn As IntPtr = CreateRoundRectRgn(0, 0, target.Width, target.Height, diameter, diameter)
            Dim oldRegion As Region = target.Region
            target.Region = Region.FromHrgn(hRgn)
            DeleteObject(hRgn)
            If oldRegion IsNot Nothing Then oldRegion.Dispose()
        End Sub

        Public Event TargetControlResized As EventHandler

        Public Sub New()
            InitializeComponent()
            ' HostContainer is still Nothing here because Site is assigned only after
            ' construction, so the timer tick fills in the target later.
            If TargetControl Is Nothing Then
                TargetControl = HostContainer
            End If
        End Sub

        Public Sub ApplyElipse()
            Try
                If _targetControl IsNot Nothing Then
                    ' Converts Radius to the diameter that CreateRoundRectRgn expects, so the
                    ' default Radius of 4 gives 9.
                    RoundCorners(_targetControl, Radius * 2 + 1)
                End If
            Catch ex As Exception
            End Try
        End Sub
        Public Sub ApplyElipse(ByVal Radius As Integer)
            If _targetControl IsNot Nothing Then
                ' Passes the value unchanged as the diameter, without the Radius * 2 + 1
                ' conversion.
                RoundCorners(_targetControl, Radius)
            End If
        End Sub
        Public Sub ApplyElipse(ByVal control As Windows.Forms.Control)
            If control IsNot Nothing Then
                RoundCorners(control, Radius)
            End If
        End Sub
        Public Sub ApplyElipse(ByVal control As Windows.Forms.Control, ByVal Radius As Integer)
            If control IsNot Nothing Then
                RoundCorners(control, Radius)
            End If
        End Sub

        ''' <summary>
        ''' Runs on every Resize once the timer has hooked it, so the region matches the new size
        ''' before TargetControlResized listeners run.
        ''' </summary>
        Private Sub TargetControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
            RoundCorners(_targetControl, Radius * 2 + 1)
            RaiseEvent TargetControlResized(sender, e)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                If components IsNot Nothing Then
                    ' The timer was created with this container, so disposing the container also
                    ' disposes the timer.
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.IContainer
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.applyTimer = New System.Windows.Forms.Timer(Me.components)
            Me.applyTimer.Enabled = True
            Me.applyTimer.Interval = 5
            AddHandler Me.applyTimer.Tick, New Global.System.EventHandler(AddressOf Me.ApplyTimer_Tick)
        End Sub
        Private _radius As Int32 = 4
        Private applyTimer As System.Windows.Forms.Timer
        Private Sub ApplyTimer_Tick(sender As Object, ByVal e As System.EventArgs)
            Try
                ' Stopping first makes the tick run only once, so the Resize handler is added a
                ' single time. If both the target and HostContainer are Nothing, AddHandler throws
                ' and the catch disposes the timer, so nothing retries.
                applyTimer.Stop()
                If _targetControl IsNot Nothing Then
                    AddHandler _targetControl.Resize, AddressOf TargetControl_Resize
                Else
                    _targetControl = HostContainer
                    AddHandler _targetControl.Resize, AddressOf TargetControl_Resize
                End If
                If TypeOf _targetControl Is Form Then
                    CType(_targetControl, Form).FormBorderStyle = FormBorderStyle.None
                End If
                ApplyElipse()
            Catch ex As Exception
                applyTimer.Dispose()
            End Try
        End Sub

        Private _targetControl As Windows.Forms.Control
        Private _hostContainer As ContainerControl

        <System.ComponentModel.DefaultValue(4)>
        Public Property Radius As Integer
            Get
                Return _radius
            End Get
            Set(value As Int32)
                _radius = value
                ' Each assignment reapplies the shape at once; with no target yet, nothing
                ' happens.
                ApplyElipse()
            End Set
        End Property

        Private Property HostContainer As ContainerControl
            Get
                Return _hostContainer
            End Get
            Set(value As ContainerControl)
                _hostContainer = value
                ApplyElipse()
            End Set
        End Property

        Public Overrides Property Site As ComponentModel.ISite
            Get
                Return MyBase.Site
            End Get
            Set(value As ComponentModel.ISite)
                MyBase.Site = value
                If value Is Nothing Then
                Else
                    ' When a designer host is available, its root component becomes the host
                    ' container if it is a ContainerControl; a Nothing site leaves the host
                    ' unchanged.
                    Dim s As ComponentModel.Design.IDesignerHost = TryCast(value.GetService(GetType(ComponentModel.Design.IDesignerHost)), ComponentModel.Design.IDesignerHost)
                    If s IsNot Nothing Then
                        Dim root As ComponentModel.IComponent = s.RootComponent
                        If TypeOf root Is System.Windows.Forms.ContainerControl Then
                            HostContainer = TryCast(root, ContainerControl)
                        End If
                    End If
                End If
            End Set
        End Property

        Public Property TargetControl As Control
            Get
                Return _targetControl
            End Get
            Set(value As Control)
                ' Only stores the target; no region is applied and no Resize handler is attached
                ' until the timer tick or a later Radius change.
                _targetControl = value
            End Set
        End Property

    End Class

End Namespace
