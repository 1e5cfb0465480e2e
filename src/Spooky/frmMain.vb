' Runs a small window with its own title bar, close image and two answer buttons. A left press on
' the top bar picture or the title label records the grab point and sets a shared drag flag. Mouse
' moves over either control then shift the form until a left release clears the flag. One button
' plays a sound; the other enlarges the form, shows a picture, plays another sound and starts a
' timer whose first tick ends the application.
Namespace Spooky
Public Class frmMain
    ''' <summary>
    ''' Shared by both drag sources: set on a left press over picTopBar or lblTitle, cleared on a
    ''' left release over either.
    ''' </summary>
    Private IsFormBeingDragged As Boolean = False
    ''' <summary>
    ''' Grab point in the pressed control's own coordinates, kept under the cursor while dragging.
    ''' </summary>
    Private MouseDownX As Integer
    Private MouseDownY As Integer

    Private Sub picX_MouseDown(sender As Object, e As MouseEventArgs) Handles picX.MouseDown
        picX.Image = My.Resources.Resource1.X2
    End Sub
    Private Sub picX_MouseUp(sender As Object, e As MouseEventArgs) Handles picX.MouseUp
        picX.Image = My.Resources.Resource1.X1
    End Sub
    Private Sub picX_Click(sender As Object, e As EventArgs) Handles picX.Click
        Application.Exit()
    End Sub
    Private Sub lblTitle_MouseMove(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseMove
        If IsFormBeingDragged Then
            Dim MousePosition As Point = Nothing
            ' e.X is relative to the control, so its offset from the grab point is how far to move
            ' the form. Example: form at X=100 grabbed at e.X=20; when the cursor reaches e.X=35
            ' the form moves to 115.
            MousePosition.X = Location.X + (e.X - MouseDownX)
            MousePosition.Y = Location.Y + (e.Y - MouseDownY)
            Location = MousePosition
            MousePosition = Nothing
        End If
    End Sub
    Private Sub picTopBar_MouseMove(sender As Object, e As MouseEventArgs) Handles picTopBar.MouseMove
        If IsFormBeingDragged Then
            Dim MousePosition As Point = Nothing
            MousePosition.X = Location.X + (e.X - MouseDownX)
            MousePosition.Y = Location.Y + (e.Y - MouseDownY)
            Location = MousePosition
            MousePosition = Nothing
        End If
    End Sub

    Private Sub picTopBar_MouseDown(sender As Object, e As MouseEventArgs) Handles picTopBar.MouseDown
        If e.Button = MouseButtons.Left Then
            IsFormBeingDragged = True
            MouseDownX = e.X
            MouseDownY = e.Y
        End If
    End Sub

    Private Sub lblTitle_MouseDown(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseDown
        If e.Button = MouseButtons.Left Then
            IsFormBeingDragged = True
            MouseDownX = e.X
            MouseDownY = e.Y
        End If
    End Sub

    Private Sub picTopBar_MouseUp(sender As Object, e As MouseEventArgs) Handles picTopBar.MouseUp
        If e.Button = MouseButtons.Left Then
            IsFormBeingDragged = False
        End If
    End Sub

    Private Sub lblTitle_MouseUp(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseUp
        If e.Button = MouseButtons.Left Then
            IsFormBeingDragged = False
        End If
    End Sub

    Private Sub btnYes_Click(sender As Object, e As EventArgs) Handles btnYes.Click
        ' Background mode returns at once, so the UI keeps responding while the sound plays.
        My.Computer.Audio.Play(My.Resources.Resource1.skullsound2, AudioPlayMode.Background)
    End Sub

    Private Sub btnHellYes_Click(sender As Object, e As EventArgs) Handles btnHellYes.Click
        Dim topLeft As New Point
        Dim newSize As New Point
        topLeft.X = 0
        topLeft.Y = 0
        Me.Location = topLeft
        newSize.X = 1280
        newSize.Y = 720
        ' Point converts explicitly to Size, giving 1280 by 720 with the form pinned at the
        ' screen's top-left.
        Me.Size = CType(newSize, Size)
        picHellYes.Visible = True
        ' The timer exits on its first tick, so tmrRattle's interval sets how long the picture and
        ' rattle last.
        tmrRattle.Enabled = True
        My.Computer.Audio.Play(My.Resources.Resource1.Rattle, AudioPlayMode.Background)
    End Sub

    Private Sub tmrRattle_Tick(sender As Object, e As EventArgs) Handles tmrRattle.Tick
        Application.Exit()
    End Sub
End Class
End Namespace
