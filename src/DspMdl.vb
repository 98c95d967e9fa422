' Draws frames, bevels, gradients and a button-like look onto Labels and Panels. It does this by
' painting into a Bitmap that serves as the control's BackgroundImage, not by handling Paint
' events. Every drawing routine gets its Graphics from LabelAutoRedraw or PanelAutoRedraw, which
' create that bitmap on first use. Drawings therefore persist and stack, with later calls painting
' over earlier ones. Composite routines fill the whole bitmap with a gradient before drawing edge
' lines, so the gradient has to come first. LikeButtonLabel wires mouse and Enabled events that
' recolor a one-pixel inner ring and call Refresh to show it.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Module DspMdl
    '******************************************************************************
    ' Labelに赤の横線描画
    '******************************************************************************
    Public Sub RedLineDraw(ByVal pLabel As Label)

        'グラフィックスオブジェクトを取得
        Dim G As Graphics = LabelAutoRedraw(pLabel)

        'フレームを描画
        G.DrawRectangle(Pens.DarkGray, 0, 0, pLabel.Width - 1, pLabel.Height - 1)

        ' The Crimson band is filled after the frame, so its two rows cover the frame's top edge.
        ' FillRectangle covers exactly Width pixels, while DrawRectangle above uses Width - 1 so
        ' its right and bottom edges land on the last pixel; a 100x30 label gets edges at x 0 and
        ' 99 and at y 0 and 29.
        G.FillRectangle(Brushes.Crimson, 0, 0, pLabel.Width, 2)

        ' Disposing releases only the Graphics; the drawing stays in the BackgroundImage bitmap
        ' and appears when the label next repaints.
        G.Dispose()

    End Sub
    '******************************************************************************
    'Labelにフレーム描画(DarkGray)
    '******************************************************************************
    Public Sub LabelFrameDraw(ByVal pLabel As Label)
        LabelFrameDraw(pLabel, Color.DarkGray)
    End Sub
    '******************************************************************************
    'Labelにフレーム描画
    '******************************************************************************
    Public Sub LabelFrameDraw(ByVal pLabel As Label, ByVal pColor As Color)

        'グラフィックスオブジェクトを取得
        Dim G As Graphics = LabelAutoRedraw(pLabel)

        'ペンを生成
        Dim P As New Pen(pColor)

        'フレームを描画
        G.DrawRectangle(P, 0, 0, pLabel.Width - 1, pLabel.Height - 1)

        P.Dispose()
        G.Dispose()

    End Sub
    '******************************************************************************
    'Labelにフレームグラデーション描画
    '******************************************************************************
    Public Sub LabelFrameGradient(ByVal pLabel As Label, ByVal pColor As Color)

        ' This must run before the frame because it fills the whole bitmap and would paint over
        ' anything drawn earlier; if BackColor equals pColor the face comes out flat.
        LabelGradient(pLabel, pColor)     'Labelの色からpColorへグラデーション

        'グラフィックスオブジェクトを取得
        Dim G As Graphics = LabelAutoRedraw(pLabel)
        Dim P As Pen

        'フレームを描画
        P = New Pen(pLabel.Parent.BackColor)
        ' The outermost ring takes the parent's BackColor, and the gray lines below skip the four
        ' corner pixels, so the corners blend into the background and look rounded; pLabel.Parent
        ' must be set or this line throws.
        G.DrawRectangle(P, 0, 0, pLabel.Width - 1, pLabel.Height - 1)

        ' The gray edges run from 1 to Width-2 or Height-2; on an 80x24 label the top line covers
        ' x 1 to 78, and pixels (0,0) and (79,0) keep the parent color.
        G.DrawLine(Pens.Gray, 1, 0, pLabel.Width - 2, 0)
        G.DrawLine(Pens.Gray, 0, 1, 0, pLabel.Height - 2)
        G.DrawLine(Pens.Gray, pLabel.Width - 1, 1, pLabel.Width - 1, pLabel.Height - 2)
        G.DrawLine(Pens.Gray, 1, pLabel.Height - 1, pLabel.Width - 2, pLabel.Height - 1)
        ' The GhostWhite lines that follow overwrite most of this inset gray rectangle; only its
        ' four corner pixels survive, filling the diagonal between the outer gray edges.
        G.DrawRectangle(Pens.Gray, 1, 1, pLabel.Width - 3, pLabel.Height - 3)

        G.DrawLine(Pens.GhostWhite, 2, 1, pLabel.Width - 3, 1)
        G.DrawLine(Pens.GhostWhite, 1, 2, 1, pLabel.Height - 3)
        G.DrawLine(Pens.GhostWhite, pLabel.Width - 2, 2, pLabel.Width - 2, pLabel.Height - 3)
        G.DrawLine(Pens.GhostWhite, 2, pLabel.Height - 2, pLabel.Width - 3, pLabel.Height - 2)

        ' These short segments add one pixel diagonally inside each corner, at (2,2),
        ' (2,Height-3), (Width-3,2) and (Width-3,Height-3), which rounds the inner highlight.
        G.DrawLine(Pens.GhostWhite, 2, 1, 2, 2)
        G.DrawLine(Pens.GhostWhite, 2, pLabel.Height - 3, 2, pLabel.Height - 2)
        G.DrawLine(Pens.GhostWhite, pLabel.Width - 3, 1, pLabel.Width - 3, 2)
        G.DrawLine(Pens.GhostWhite, pLabel.Width - 3, pLabel.Height - 3, pLabel.Width - 3, pLabel.Height - 2)

        P.Dispose()
        G.Dispose()

    End Sub
    '******************************************************************************
    'Panelにフレーム描画
    '******************************************************************************
    Public Sub PanelFrameDraw(ByVal pPanel As Panel, ByVal pColor As Color)

        'グラフィックスオブジェクトを取得
        Dim G As Graphics = PanelAutoRedraw(pPanel)

        'ペンを生成
        Dim P As New Pen(pColor)

        'フレームを描画
        G.DrawRectangle(P, 0, 0, pPanel.Width - 1, pPanel.Height - 1)

        P.Dispose()
        G.Dispose()

    End Sub

    '******************************************************************************
    'Labelの隆起線の描画
    '******************************************************************************
    Public Sub LabelRaiseDraw(ByVal pLabel As Label)

        'グラフィックオブジェクトの作成
        Dim gr As Graphics = LabelAutoRedraw(pLabel)

        '隆起線の描画
        gr.DrawLine(Pens.Gray, 0, pLabel.Height - 2, pLabel.Width - 2, pLabel.Height - 2)
        ' Gray one pixel in from the bottom and right, Gainsboro on the outermost pixels and White
        ' along the top and left make the label look raised.
        gr.DrawLine(Pens.Gray, pLabel.Width - 2, 0, pLabel.Width - 2, pLabel.Height - 2)
        gr.DrawLine(Pens.Gainsboro, 0, pLabel.Height - 1, pLabel.Width - 1, pLabel.Height - 1)
        gr.DrawLine(Pens.Gainsboro, pLabel.Width - 1, 0, pLabel.Width - 1, pLabel.Height - 1)
        gr.DrawLine(Pens.White, 0, 0, pLabel.Width - 2, 0)
        gr.DrawLine(Pens.White, 0, 0, 0, pLabel.Height - 2)

        'リソースを解放
        gr.Dispose()

    End Sub
    '******************************************************************************
    'Labelの三角形の描画
    '******************************************************************************
    Public Sub LabelSankakuDraw(ByVal pLabel As Label)

        'グラフィックオブジェクトの作成
        Dim gr As Graphics = LabelAutoRedraw(pLabel)

        '背景色の四角を描画
        gr.FillRectangle(Brushes.WhiteSmoke, 65, 7, 20, pLabel.Height - 14)

        '三角部分の線を描画
        gr.DrawLine(Pens.Gray, 65, 7, 84, 7)
        ' All coordinates are fixed pixels and are not scaled to the label. The panel spans x 65
        ' to 84 with a height of Height - 14, so the label needs to be at least 85 wide. The
        ' right-pointing triangle below has its tip at (82,16) whatever the Height, and it is
        ' filled in the label's own BackColor.
        gr.DrawLine(Pens.Gray, 65, 7, 65, pLabel.Height - 8)

        '三角塗りつぶし頂点配列の作成
        Dim ps As Point() = New Point() {New Point(70, 10),
                                         New Point(82, 16),
                                         New Point(70, 22)}

        '三角塗りつぶしブラシオブジェクトの生成
        Dim brs As SolidBrush = New SolidBrush(pLabel.BackColor)
        ' 三角形の塗りつぶし
        gr.FillPolygon(brs, ps, FillMode.Alternate)

        'リソースを解放
        brs.Dispose()

        'リソースを解放
        gr.Dispose()

    End Sub

#Region "ボタンの描画"
    '******************************************************************************
    'ボタンの描画
    '******************************************************************************
    Public Sub LikeButtonLabel(ByVal pLabel As Label)

        'Labelにフレーム描画（背景色(なし)）
        '----------------------------------------------
        LabelButtonDrawBtn(pLabel)

        'イベント
        '----------------------------------------------
        AddHandler pLabel.MouseEnter, AddressOf LabelButtonMouseEnter
        ' Each call adds another set of handlers and nothing removes them, so calling this twice
        ' on one label makes every event draw twice.
        AddHandler pLabel.MouseLeave, AddressOf LabelButtonMouseLeave
        AddHandler pLabel.MouseDown, AddressOf LabelButtonMouseDown
        AddHandler pLabel.MouseUp, AddressOf LabelButtonMouseUp
        AddHandler pLabel.EnabledChanged, AddressOf LabelButtonEnabledChanged

    End Sub
    '******************************************************************************
    'Labelにフレーム描画
    '******************************************************************************
    Private Sub LabelButtonDrawBtn(ByVal pLabel As Label)

        'Labelにグラデーション描画
        '-----------------------------------------------
        If pLabel.Enabled Then

            ' When enabled, the face is a vertical gradient from WhiteSmoke at the top to
            ' BackColor at the bottom. The fill covers the whole bitmap and wipes any earlier ring
            ' color, which is why EnabledChanged can redraw from scratch.
            LabelGradient(pLabel, Color.WhiteSmoke, pLabel.BackColor)

        Else

            ' When disabled, both ends are WhiteSmoke, so the face is flat and BackColor no longer
            ' shows.
            LabelGradient(pLabel, Color.WhiteSmoke, Color.WhiteSmoke)

        End If

        'グラフィックスオブジェクトを取得
        '-----------------------------------------------
        Dim G As Graphics = LabelAutoRedraw(pLabel)

        'フレームを描画
        '------------------------------------------------
        Dim P As Pen
        ' This is the same frame as in LabelFrameGradient: a parent-colored outer ring for rounded
        ' corners, then gray edges. Parent must be set.
        P = New Pen(pLabel.Parent.BackColor)
        G.DrawRectangle(P, 0, 0, pLabel.Width - 1, pLabel.Height - 1)

        G.DrawLine(Pens.Gray, 1, 0, pLabel.Width - 2, 0)
        G.DrawLine(Pens.Gray, 0, 1, 0, pLabel.Height - 2)
        G.DrawLine(Pens.Gray, pLabel.Width - 1, 1, pLabel.Width - 1, pLabel.Height - 2)
        G.DrawLine(Pens.Gray, 1, pLabel.Height - 1, pLabel.Width - 2, pLabel.Height - 1)
        G.DrawRectangle(Pens.Gray, 1, 1, pLabel.Width - 3, pLabel.Height - 3)

        ' These GhostWhite pixels are the ring's resting state. LabelButtonDrawFcs draws the
        ' identical set of lines, so passing it GhostWhite restores this look exactly.
        G.DrawLine(Pens.GhostWhite, 2, 1, pLabel.Width - 3, 1)
        G.DrawLine(Pens.GhostWhite, 1, 2, 1, pLabel.Height - 3)
        G.DrawLine(Pens.GhostWhite, pLabel.Width - 2, 2, pLabel.Width - 2, pLabel.Height - 3)
        G.DrawLine(Pens.GhostWhite, 2, pLabel.Height - 2, pLabel.Width - 3, pLabel.Height - 2)

        G.DrawLine(Pens.GhostWhite, 2, 1, 2, 2)
        G.DrawLine(Pens.GhostWhite, 2, pLabel.Height - 3, 2, pLabel.Height - 2)
        G.DrawLine(Pens.GhostWhite, pLabel.Width - 3, 1, pLabel.Width - 3, 2)
        G.DrawLine(Pens.GhostWhite, pLabel.Width - 3, pLabel.Height - 3, pLabel.Width - 3, pLabel.Height - 2)

        P.Dispose()
        G.Dispose()

    End Sub
    '******************************************************************************
    'Labelにフレーム描画
    '******************************************************************************
    Private Sub LabelButtonDrawFcs(ByVal pLabel As Label, ByVal pColor As Color)

        'グラフィックスオブジェクトを取得
        '-----------------------------------------------
        Dim G As Graphics = LabelAutoRedraw(pLabel)

        'ペンを生成
        '-----------------------------------------------
        Dim P As Pen
        ' Only the inner ring is recolored, while the gradient and gray edges stay as they are, so
        ' hover and press states need no full redraw.
        P = New Pen(pColor)

        'フレームを描画
        '-----------------------------------------------
        G.DrawLine(P, 2, 1, pLabel.Width - 3, 1)
        G.DrawLine(P, 1, 2, 1, pLabel.Height - 3)
        G.DrawLine(P, pLabel.Width - 2, 2, pLabel.Width - 2, pLabel.Height - 3)
        G.DrawLine(P, 2, pLabel.Height - 2, pLabel.Width - 3, pLabel.Height - 2)

        G.DrawLine(P, 2, 1, 2, 2)
        G.DrawLine(P, 2, pLabel.Height - 3, 2, pLabel.Height - 2)
        G.DrawLine(P, pLabel.Width - 3, 1, pLabel.Width - 3, 2)
        G.DrawLine(P, pLabel.Width - 3, pLabel.Height - 3, pLabel.Width - 3, pLabel.Height - 2)

        '解放
        '-----------------------------------------------
        G.Dispose()
        P.Dispose()

    End Sub
    '******************************************************************************
    'ボタンのイベント
    '******************************************************************************
    Private Sub LabelButtonMouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        ' Hover color. Refresh repaints at once so the bitmap change shows; sender is typed
        ' Object, so the Refresh call is late-bound.
        LabelButtonDrawFcs(CType(sender, Label), Color.Aqua)
        sender.Refresh()
    End Sub
    Private Sub LabelButtonMouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        LabelButtonDrawFcs(CType(sender, Label), Color.GhostWhite)
        sender.Refresh()
    End Sub
    Private Sub LabelButtonMouseDown(ByVal sender As Object, ByVal e As EventArgs)
        LabelButtonDrawFcs(CType(sender, Label), Color.CadetBlue)
        sender.Refresh()
    End Sub
    ''' <summary>
    ''' Release returns the ring to GhostWhite even if the pointer is still over the label; Aqua
    ''' comes back only on the next MouseEnter.
    ''' </summary>
    Private Sub LabelButtonMouseUp(ByVal sender As Object, ByVal e As EventArgs)
        LabelButtonDrawFcs(CType(sender, Label), Color.GhostWhite)
        sender.Refresh()
    End Sub
    ''' <summary>
    ''' A change to Enabled needs the full redraw, because the face itself switches between a
    ''' gradient and flat WhiteSmoke.
    ''' </summary>
    Private Sub LabelButtonEnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
        LabelButtonDrawBtn(CType(sender, Label))
        sender.Refresh()
    End Sub
#End Region

#Region "グラデーション描画"
    '******************************************************************************
    'Labelにグラデーション描画
    '******************************************************************************
    Public Sub LabelGradient(ByVal pLabel As Label, ByVal pColor As Color)
        LabelGradient(pLabel, pColor, LinearGradientMode.Vertical)
    End Sub
    ''' <summary>
    ''' Both the brush bounds and the fill area come from VisibleClipBounds, which for a Graphics
    ''' over a bitmap is the whole bitmap. The gradient therefore spans the full image, from the
    ''' label's BackColor to pColor.
    ''' </summary>
    Public Sub LabelGradient(ByVal pLabel As Label, ByVal pColor As Color, ByVal pLiner As LinearGradientMode)

        'グラフィックスオブジェクトを取得
        Dim G As Graphics = LabelAutoRedraw(pLabel)

        'Branshオブジェクトを作成
        Dim B As LinearGradientBrush

        'Branshオブジェクトを作成
        B = New LinearGradientBrush(G.VisibleClipBounds, pLabel.BackColor, pColor, pLiner)

        'Labelにグラデーション描画
        G.FillRectangle(B, G.VisibleClipBounds)

        '開放
        B.Dispose()
        G.Dispose()

    End Sub

    '******************************************************************************
    'Labelにグラデーション描画
    '******************************************************************************
    Public Sub LabelGradient(ByVal pLabel As Label, ByVal pColor1 As Color, ByVal pColor2 As Color)
        LabelGradient(pLabel, pColor1, pColor2, LinearGradientMode.Vertical)
    End Sub
    ''' <summary>
    ''' With both end colors given, the label's BackColor is not used; LabelButtonDrawBtn relies on
    ''' this overload.
    ''' </summary>
    Public Sub LabelGradient(ByVal pLabel As Label, ByVal pColor1 As Color, ByVal pColor2 As Color, ByVal pLiner As LinearGradientMode)

        'グラフィックスオブジェクトを取得
        Dim G As Graphics = LabelAutoRedraw(pLabel)

        'Branshオブジェクトを作成
        Dim B As LinearGradientBrush

        'Branshオブジェクトを作成
        B = New LinearGradientBrush(G.VisibleClipBounds, pColor1, pColor2, pLiner)

        'Labelにグラデーション描画
        G.FillRectangle(B, G.VisibleClipBounds)

        '開放
        B.Dispose()
        G.Dispose()

    End Sub
    '******************************************************************************
    'Panelにグラデーション描画
    '******************************************************************************
    Public Sub PanelGradient(ByVal pPanel As Panel, ByVal pColor As Color)
        PanelGradient(pPanel, pColor, LinearGradientMode.Vertical)
    End Sub
    Public Sub PanelGradient(ByVal pPanel As Panel, ByVal pColor As Color, ByVal pLiner As LinearGradientMode)

        'グラフィックスオブジェクトを取得
        Dim G As Graphics = PanelAutoRedraw(pPanel)

        'Branshオブジェクトを作成
        Dim B As LinearGradientBrush

        'Branshオブジェクトを作成
        B = New LinearGradientBrush(G.VisibleClipBounds, pPanel.BackColor, pColor, pLiner)

        'Panelにグラデーション描画
        G.FillRectangle(B, G.VisibleClipBounds)

        '開放
        B.Dispose()
        G.Dispose()

    End Sub
#End Region

#Region "自動オーナードロー"
    ''' <summary>
    ''' The bitmap is created only when none is set, sized to the client area at that moment. Later
    ''' calls reuse it whatever the label's current size, and an image set elsewhere gets drawn on
    ''' directly. A zero width or height makes the Bitmap constructor throw. Callers must Dispose
    ''' the returned Graphics.
    ''' </summary>
    Public Function LabelAutoRedraw(ByVal pLabel As Label) As Graphics

        If pLabel.BackgroundImage Is Nothing Then
            pLabel.BackgroundImage = New Bitmap(pLabel.ClientRectangle.Width, pLabel.ClientRectangle.Height)
        End If

        ' Drawing into the image does not repaint the control; the button handlers force this with
        ' Refresh.
        Return Graphics.FromImage(pLabel.BackgroundImage)

    End Function
    ''' <summary>
    ''' Panel counterpart with the same rules as LabelAutoRedraw.
    ''' </summary>
    Public Function PanelAutoRedraw(ByVal pPanel As Panel) As Graphics

        If pPanel.BackgroundImage Is Nothing Then
            pPanel.BackgroundImage = New Bitmap(pPanel.ClientRectangle.Width, pPanel.ClientRectangle.Height)
        End If

        Return Graphics.FromImage(pPanel.BackgroundImage)

    End Function
#End Region

End Module
