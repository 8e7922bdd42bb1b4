' Draws three independent horizontal progress bars onto Panel1, Panel2 and Panel3 of a dialog,
' each with its own running value and maximum. Callers set a bar's maximum with SetMaxN and then
' advance it by one, by a given amount, or by a fractional share of a loop's cost. Each advance
' repaints a filled rectangle whose width is the panel width scaled by value over maximum.
' Painting goes through a fresh Graphics from CreateGraphics, and the previous one is disposed
' first.
Imports System.Windows.Forms

Public Class StatusDialog

    Friend GR1, GR2, GR3 As System.Drawing.Graphics
    ''' <summary>
    ''' Values are Double so the fractional steps added by SetLoopNValue accumulate without being
    ''' truncated.
    ''' </summary>
    Friend Value1 As Double = 0, Value2 As Double = 0, Value3 As Double = 0
    Friend Max1 As Integer = 100, Max2 As Integer = 100, Max3 As Integer = 100

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Changing the maximum leaves Value1 untouched, so the next step rescales the bar already
    ''' drawn. A maximum of zero makes the later width division produce infinity or NaN, and
    ''' converting that to Integer throws.
    ''' </summary>
    Friend Sub SetMax1(ByVal _maxvalue As Integer)
        If GR1 IsNot Nothing Then GR1.Dispose()
        GR1 = Panel1.CreateGraphics()
        Max1 = _maxvalue
    End Sub

    Friend Sub SetMax2(ByVal _maxvalue As Integer)
        If GR2 IsNot Nothing Then GR2.Dispose()
        GR2 = Panel2.CreateGraphics()
        Max2 = _maxvalue
    End Sub

    Friend Sub SetMax3(ByVal _maxvalue As Integer)
        If GR3 IsNot Nothing Then GR3.Dispose()
        GR3 = Panel3.CreateGraphics()
        Max3 = _maxvalue
    End Sub

    Friend Sub SetAddStep1(ByVal _addvalue As Integer)
        Dim _barwidth As Integer

        Value1 += _addvalue
        ' Example: a 200-pixel panel with Value1 30 and Max1 120 gives 200*30/120 = 50 pixels. A
        ' value above the maximum yields a rectangle wider than the panel, which the panel's
        ' Graphics clips.
        _barwidth = Panel1.Width * Value1 / Max1
        If GR1 IsNot Nothing Then GR1.Dispose()
        GR1 = Panel1.CreateGraphics()
        GR1.FillRectangle(Brushes.DodgerBlue, New Rectangle(New Point(0, 0), New Size(_barwidth, Panel1.Height)))
        ' Only bar 1 calls Update, which processes Panel1's pending paint right away.
        Panel1.Update()
    End Sub

    Friend Sub SetAddStep2(ByVal _addvalue As Integer)
        Dim _barwidth As Integer

        Value2 += _addvalue
        _barwidth = Panel2.Width * Value2 / Max2
        If GR2 IsNot Nothing Then GR2.Dispose()
        GR2 = Panel2.CreateGraphics()
        GR2.FillRectangle(Brushes.DodgerBlue, New Rectangle(New Point(0, 0), New Size(_barwidth, Panel2.Height)))
    End Sub

    Friend Sub SetAddStep3(ByVal _addvalue As Integer)
        Dim _barwidth As Integer

        Value3 += _addvalue
        _barwidth = Panel3.Width * Value3 / Max3
        If GR3 IsNot Nothing Then GR3.Dispose()
        GR3 = Panel3.CreateGraphics()
        GR3.FillRectangle(Brushes.DodgerBlue, New Rectangle(New Point(0, 0), New Size(_barwidth, Panel3.Height)))
    End Sub

    ''' <summary>
    ''' Advances the bar by exactly one unit and redraws with the same width formula.
    ''' </summary>
    Friend Sub SetStep1()
        Dim _barwidth As Integer

        Value1 += 1
        _barwidth = Panel1.Width * Value1 / Max1
        If GR1 IsNot Nothing Then GR1.Dispose()
        GR1 = Panel1.CreateGraphics()
        GR1.FillRectangle(Brushes.DodgerBlue, New Rectangle(New Point(0, 0), New Size(_barwidth, Panel1.Height)))
    End Sub

    Friend Sub SetStep2()
        Dim _barwidth As Integer

        Value2 += 1
        _barwidth = Panel2.Width * Value2 / Max2
        If GR2 IsNot Nothing Then GR2.Dispose()
        GR2 = Panel2.CreateGraphics()
        GR2.FillRectangle(Brushes.DodgerBlue, New Rectangle(New Point(0, 0), New Size(_barwidth, Panel2.Height)))
    End Sub

    ''' <summary>
    ''' A _brush of 1 fills the bar red. Any other value, including the default -1, fills it
    ''' DodgerBlue. Because the fill always starts at x = 0, the whole filled part takes the new
    ''' colour.
    ''' </summary>
    Friend Sub SetStep3(Optional _brush As Integer = -1)
        Dim _barwidth As Integer

        Value3 += 1
        _barwidth = Panel3.Width * Value3 / Max3
        If GR3 IsNot Nothing Then GR3.Dispose()
        GR3 = Panel3.CreateGraphics()
        Select Case _brush
            Case 1
                GR3.FillRectangle(Brushes.Red, New Rectangle(New Point(0, 0), New Size(_barwidth, Panel3.Height)))
            Case Else
                GR3.FillRectangle(Brushes.DodgerBlue, New Rectangle(New Point(0, 0), New Size(_barwidth, Panel3.Height)))
        End Select
    End Sub

    ''' <summary>
    ''' Parameters are untyped and so late bound. Each call adds _loopcost/_loopmax to the value, so
    ''' _loopmax calls add _loopcost in total. For example, _loopmax 50 and cost 10 add 0.2 per
    ''' call. The counter passed ByRef is incremented after drawing, letting the caller's loop
    ''' advance through this method.
    ''' </summary>
    Friend Sub SetLoop1Value(ByRef _loopvalue, _loopmax, Optional _loopcost = 10)
        Dim _barwidth As Integer

        Value1 += _loopcost / _loopmax
        _barwidth = Panel1.Width * Value1 / Max1
        If GR1 IsNot Nothing Then GR1.Dispose()
        GR1 = Panel1.CreateGraphics()
        GR1.FillRectangle(Brushes.DodgerBlue, New Rectangle(New Point(0, 0), New Size(_barwidth, Panel1.Height)))
        _loopvalue += 1
    End Sub

    ''' <summary>
    ''' Same loop accounting as SetLoop1Value, applied to the second bar.
    ''' </summary>
    Friend Sub SetLoop2Value(ByRef _loopvalue, _loopmax, Optional _loopcost = 10)
        Dim _barwidth As Integer

        Value2 += _loopcost / _loopmax
        _barwidth = Panel2.Width * Value2 / Max2
        If GR2 IsNot Nothing Then GR2.Dispose()
        GR2 = Panel2.CreateGraphics()
        GR2.FillRectangle(Brushes.DodgerBlue, New Rectangle(New Point(0, 0), New Size(_barwidth, Panel2.Height)))
        _loopvalue += 1
    End Sub

    ''' <summary>
    ''' Same loop accounting as SetLoop1Value, applied to the third bar.
    ''' </summary>
    Friend Sub SetLoop3Value(ByRef _loopvalue, _loopmax, Optional _loopcost = 10)
        Dim _barwidth As Integer

        Value3 += _loopcost / _loopmax
        _barwidth = Panel3.Width * Value3 / Max3
        If GR3 IsNot Nothing Then GR3.Dispose()
        GR3 = Panel3.CreateGraphics()
        GR3.FillRectangle(Brushes.DodgerBlue, New Rectangle(New Point(0, 0), New Size(_barwidth, Panel3.Height)))
        _loopvalue += 1
    End Sub

End Class
