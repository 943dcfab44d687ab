' Stand-in for the ERP vendor's gssComponents library: gssAnimationController.
Namespace gssComponents.Animation

    ''' <summary>Easing curves for animations.</summary>
    Public Enum Interpolation
        Linear = 0
        EaseIn
        EaseOut
        EaseInOut
    End Enum

    ''' <summary>
    ''' One size animation of a control. It runs on a WinForms timer, so it always finishes after
    ''' the call that started it has returned; a handler attached right after Slide still hears
    ''' AnimationComplete.
    ''' </summary>
    Public Class gssAnimation

        Private ReadOnly _control As Control
        Private WithEvents _timer As Timer
        Private ReadOnly _clock As New Stopwatch
        Private _duration As Integer
        Private _delay As Integer
        Private _fromHeight, _toHeight, _fromWidth, _toWidth As Integer
        Private _interpolation As Interpolation
        Private _animateWidth As Boolean

        ''' <summary>Raised on the UI thread when the animation has reached its end values.</summary>
        Public Event AnimationComplete As EventHandler

        Friend Sub New(ByVal target As Control)
            _control = target
        End Sub

        ''' <summary>Starts the animation. A target of -1 leaves that dimension unchanged.</summary>
        Friend Sub Start(ByVal duration As Integer, ByVal delay As Integer, ByVal toHeight As Integer, ByVal toWidth As Integer, ByVal interpolation As Interpolation)
            _duration = Math.Max(0, duration)
            _delay = Math.Max(0, delay)
            _fromHeight = _control.Height
            _fromWidth = _control.Width
            _toHeight = If(toHeight < 0, _fromHeight, toHeight)
            _animateWidth = toWidth >= 0
            _toWidth = If(_animateWidth, toWidth, _fromWidth)
            _interpolation = interpolation
            _clock.Restart()
            _timer = New Timer With {.Interval = 15}
            _timer.Start()
        End Sub

        ''' <summary>Stops the animation where it is, without raising AnimationComplete.</summary>
        Friend Sub Cancel()
            If _timer IsNot Nothing Then
                _timer.Stop()
                _timer.Dispose()
                _timer = Nothing
            End If
            _clock.Stop()
        End Sub

        Private Sub Tick(sender As Object, e As EventArgs) Handles _timer.Tick
            If _control.IsDisposed Then
                Cancel()
                Exit Sub
            End If
            Dim elapsed As Long = _clock.ElapsedMilliseconds - _delay
            If elapsed < 0 Then Exit Sub
            Dim t As Double = If(_duration = 0, 1.0R, Math.Min(1.0R, elapsed / CDbl(_duration)))
            Dim k As Double = Ease(t, _interpolation)
            _control.Height = CInt(Math.Round(_fromHeight + (_toHeight - _fromHeight) * k))
            If _animateWidth Then _control.Width = CInt(Math.Round(_fromWidth + (_toWidth - _fromWidth) * k))
            If t >= 1.0R Then
                _control.Height = _toHeight
                If _animateWidth Then _control.Width = _toWidth
                Cancel()
                RaiseEvent AnimationComplete(Me, EventArgs.Empty)
            End If
        End Sub

        Friend Shared Function Ease(ByVal t As Double, ByVal interpolation As Interpolation) As Double
            Select Case interpolation
                Case Interpolation.EaseIn
                    Return t * t
                Case Interpolation.EaseOut
                    Return 1 - (1 - t) * (1 - t)
                Case Interpolation.EaseInOut
                    Return If(t < 0.5R, 2 * t * t, 1 - 2 * (1 - t) * (1 - t))
                Case Else
                    Return t
            End Select
        End Function

    End Class

    ''' <summary>
    ''' Starts size animations and keeps, per control, the animation last started for it.
    ''' Type-imported by the program, so only Slide and GetAnimation are public.
    ''' Use it from the UI thread.
    ''' </summary>
    Public NotInheritable Class gssAnimationController

        Private Sub New()
        End Sub

        Private Shared ReadOnly _animations As New Dictionary(Of Control, gssAnimation)

        ''' <summary>
        ''' Animates ctrl's Height to toHeight (and Width to toWidth, -1 = unchanged) over duration
        ''' milliseconds after a delay of delay milliseconds. Returns at once; the animation runs on
        ''' a timer and raises AnimationComplete on GetAnimation(ctrl) at its end. Starting a new
        ''' slide on the same control stops the old one and gives the control a new animation
        ''' object, so handlers attached for an earlier slide do not run again.
        ''' The two trailing flags are accepted for compatibility and have no effect.
        ''' </summary>
        Public Shared Sub Slide(ByVal ctrl As Control, ByVal duration As Integer, ByVal delay As Integer,
                                ByVal toHeight As Integer, ByVal toWidth As Integer,
                                Optional ByVal interpolation As Interpolation = Interpolation.EaseInOut,
                                Optional ByVal reserved1 As Boolean = True, Optional ByVal reserved2 As Boolean = True)
            If ctrl Is Nothing Then Throw New ArgumentNullException(NameOf(ctrl))
            Dim old As gssAnimation = Nothing
            If _animations.TryGetValue(ctrl, old) Then
                old.Cancel()
            Else
                AddHandler ctrl.Disposed, AddressOf ControlDisposed
            End If
            Dim anim As New gssAnimation(ctrl)
            _animations(ctrl) = anim
            anim.Start(duration, delay, toHeight, toWidth, interpolation)
        End Sub

        ''' <summary>
        ''' The animation last started for ctrl by Slide, or a new idle one if there was none.
        ''' The same object is returned until the next Slide on that control.
        ''' </summary>
        Public Shared Function GetAnimation(ByVal ctrl As Control) As gssAnimation
            If ctrl Is Nothing Then Throw New ArgumentNullException(NameOf(ctrl))
            Dim anim As gssAnimation = Nothing
            If Not _animations.TryGetValue(ctrl, anim) Then
                anim = New gssAnimation(ctrl)
                _animations(ctrl) = anim
                AddHandler ctrl.Disposed, AddressOf ControlDisposed
            End If
            Return anim
        End Function

        Private Shared Sub ControlDisposed(sender As Object, e As EventArgs)
            Dim ctrl = DirectCast(sender, Control)
            Dim anim As gssAnimation = Nothing
            If _animations.TryGetValue(ctrl, anim) Then
                anim.Cancel()
                _animations.Remove(ctrl)
            End If
        End Sub

    End Class

End Namespace
