''' <summary>
''' Edits one SNES color value with three linked trackbar and text box pairs, one for each of red,
''' green and blue, each ranging from 0 to 31. The caller sets cushtSNESColor, FormLeft and FormTop
''' before showing the form, and reads cushtSNESColor back after it closes. Load fills the controls
''' from the incoming color. Scrolling or typing keeps each trackbar and text box in step and
''' refreshes the preview through UpdateColor. Only the Accept button writes a new value into
''' cushtSNESColor, so closing the form any other way leaves the original value unchanged.
''' </summary>
Public Class formColorSelect

    Public cushtSNESColor As UInt16
    Public FormLeft As Integer
    Public FormTop As Integer

    Private Sub formColorSelect_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Centers the form on the point (FormLeft, FormTop) rather than placing its corner there.
        Me.Left = FormLeft - (Me.Width / 2)
        Me.Top = FormTop - (Me.Height / 2)
        Dim col As Color = SNEStoColor(cushtSNESColor)
        Me.pic.BackColor = col                        ' Shows what color you are currently editing.
        ' Scales each 0–255 channel down to the 0–31 trackbar range, for example 128 * 31 / 255 =
        ' 15.56, which rounds to 16 on assignment.
        Me.tbrBlue.Value = col.B * 31 / 255
        Me.tbrGreen.Value = col.G * 31 / 255
        Me.tbrRed.Value = col.R * 31 / 255
        Me.txtBlue.Text = Me.tbrBlue.Value
        Me.txtGreen.Text = Me.tbrGreen.Value
        Me.txtRed.Text = Me.tbrRed.Value
    End Sub

    Private Sub tbrRed_Scroll(ByVal sender As Object, ByVal e As EventArgs) Handles tbrRed.Scroll
        ' Setting the text below raises TextChanged, which sets the same trackbar value again and
        ' refreshes the preview a second time.
        UpdateColor()
        Me.txtRed.Text = Me.tbrRed.Value
    End Sub

    Private Sub tbrGreen_Scroll(ByVal sender As Object, ByVal e As EventArgs) Handles tbrGreen.Scroll
        UpdateColor()
        Me.txtGreen.Text = Me.tbrGreen.Value
    End Sub

    Private Sub tbrBlue_Scroll(ByVal sender As Object, ByVal e As EventArgs) Handles tbrBlue.Scroll
        UpdateColor()
        Me.txtBlue.Text = Me.tbrBlue.Value
    End Sub

    Private Sub btnAccept_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAccept.Click
        ' Packs the three 0–31 trackbar values into the SNES color that the caller reads back.
        Me.cushtSNESColor = RGBtoSNES(Me.tbrRed.Value, Me.tbrGreen.Value, Me.tbrBlue.Value)
        Me.Close()
    End Sub

    Private Sub txtBlue_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtBlue.TextChanged
        If IsNumeric(Me.txtBlue.Text) Then
            ' Out-of-range numbers are clamped, for example "40" becomes 31 and "-5" becomes 0.
            ' Writing the clamped text re-raises this handler, which then passes the check.
            ' Non-numeric or empty text is ignored and the trackbar keeps its value.
            If Not Enumerable.Range(0, 32).Contains(CInt(Me.txtBlue.Text)) Then
                Me.txtBlue.Text = Math.Min(31, Math.Max(0, CInt(Me.txtBlue.Text)))
                If Len(Me.txtBlue.Text) >= 1 Then
                    ' Selects the corrected text so the next keystroke replaces it.
                    Me.txtBlue.Select(0, Len(Me.txtBlue.Text))
                End If
            End If
            Me.tbrBlue.Value = Me.txtBlue.Text
            Call UpdateColor()
        End If
    End Sub

    Private Sub txtGreen_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtGreen.TextChanged
        If IsNumeric(Me.txtGreen.Text) Then
            If Not Enumerable.Range(0, 32).Contains(CInt(Me.txtGreen.Text)) Then
                Me.txtGreen.Text = Math.Min(31, Math.Max(0, CInt(Me.txtGreen.Text)))
                If Len(Me.txtGreen.Text) >= 1 Then
                    Me.txtGreen.Select(0, Len(Me.txtGreen.Text))
                End If
            End If
            Me.tbrGreen.Value = Me.txtGreen.Text
            Call UpdateColor()
        End If
    End Sub

    Private Sub txtRed_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtRed.TextChanged
        If IsNumeric(Me.txtRed.Text) Then
            If Not Enumerable.Range(0, 32).Contains(CInt(Me.txtRed.Text)) Then
                Me.txtRed.Text = Math.Min(31, Math.Max(0, CInt(Me.txtRed.Text)))
                If Len(Me.txtRed.Text) >= 1 Then
                    Me.txtRed.Select(0, Len(Me.txtRed.Text))
                End If
            End If
            Me.tbrRed.Value = Me.txtRed.Text
            Call UpdateColor()
        End If
    End Sub

    Private Sub txtRed_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles txtRed.MouseClick
        ' Selecting all on click lets a typed number replace the old one.
        If Len(Me.txtRed.Text) < 1 Then Exit Sub
        Me.txtRed.Select(0, Len(Me.txtRed.Text))
    End Sub

    Private Sub txtGreen_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles txtGreen.MouseClick
        If Len(Me.txtGreen.Text) < 1 Then Exit Sub
        Me.txtGreen.Select(0, Len(Me.txtGreen.Text))
    End Sub

    Private Sub txtBlue_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles txtBlue.MouseClick
        If Len(Me.txtBlue.Text) < 1 Then Exit Sub
        Me.txtBlue.Select(0, Len(Me.txtBlue.Text))
    End Sub

    ' =========================================================================
    '  Updates the color based on how far the trackbar has moved.
    ' =========================================================================
    Private Sub UpdateColor()
        ' Converting to an SNES value and back makes the preview match what Accept would store.
        Me.pic.BackColor = SNEStoColor(RGBtoSNES(Me.tbrRed.Value, Me.tbrGreen.Value, Me.tbrBlue.Value))
    End Sub

End Class
