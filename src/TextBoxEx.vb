' Extends the standard TextBox to draw a cue banner over an empty box and, if enabled, to host a
' flat button at its right edge. On each WM_PAINT the native box first prints itself into an
' off-screen bitmap. User painting is then switched on so the base message handling calls OnPaint,
' which copies that bitmap to the screen and draws the cue and button on top. User painting is
' switched off again straight after, so every other message gets native handling. Setters and
' input handlers only invalidate, and all drawing decisions are made in OnPaint using the
' click/focus state in mClick.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Drawing.Text
Imports System.ComponentModel.Design


Public Class TextBoxEx
    Inherits TextBox

#Region "PInvoke ( Only if midrawing is for some reason disabled)"
    ''' <summary>
    ''' Used for two messages: WM_PRINT in CaptureBitmap, and the right-margin message sent from
    ''' OnPaint when the button is added or removed.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("USER32.DLL")> _
    Public Shared Function SendMessage(ByVal hwnd As IntPtr, _
    ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    End Function
#End Region
  
#Region "Fields"
    ''' <summary>
    ''' Every designer property below only stores its value and calls Invalidate(True), so the next
    ''' paint, including the child button, picks it up. When Cue is Nothing, OnPaint draws no banner
    ''' at all.
    ''' </summary>
    <Category("CueBanner"), DisplayName("Cue"), Description("Set the Cue Banner String"), DefaultValue(GetType(String), ""), Browsable(True)>
    Public Property Cue As String
        Get
            Return _cue
        End Get
        Set(value As String)
            _cue = value
            Me.Invalidate(True)
        End Set
    End Property
    <Category("CueBanner"), DisplayName("CueFont"), Description("Application Font"), DefaultValue(GetType(Font), "Tahoma, 8pt"), Browsable(True)>
    Public Property CueFont As Font
        Get
            Return _cue_font
        End Get
        Set(value As Font)
            _cue_font = value
            Me.Invalidate(True)
        End Set
    End Property

    ''' <summary>
    ''' When True, italic replaces the CueFont's own style rather than being added to it (see the
    ''' font built in OnPaint).
    ''' </summary>
    <Category("CueBanner"), DisplayName("CueItalic"), Description("Use Italic Style for Cue Banner"), DefaultValue(True), Browsable(True)>
    Public Property CueItalic As Boolean
        Get
            Return _cue_italic
        End Get
        Set(value As Boolean)
            _cue_italic = value
            Me.Invalidate(True)
        End Set
    End Property
    <Category("CueBanner"), DisplayName("CueBold"), Description("Use Bold Style for Cue Banner"), DefaultValue(False), Browsable(True)>
    Public Property CueBold As Boolean
        Get
            Return _cue_bold
        End Get
        Set(value As Boolean)
            _cue_bold = value
            Me.Invalidate(True)
        End Set
    End Property

    <Category("CueBanner"), DisplayName("CueColor"), Description("Choose Cue Banner Color"), DefaultValue(GetType(Color), "Gray"), Browsable(True)>
    Public Property CueColor As Color
        Get
            Return _cue_color
        End Get
        Set(value As Color)
            _cue_color = value
            Me.Invalidate(True)
        End Set
    End Property
    ''' <summary>
    ''' When False, the default, the banner disappears once the box is clicked or focused and
    ''' returns after focus is lost. When True, it stays visible for as long as the text is empty.
    ''' </summary>
    <Category("CueBanner"), DisplayName("CueVisibleOnMouseClick"), Description("Show Cue Banner when focused or when Mouse Click"), DefaultValue(False), Browsable(True)>
    Public Property CueVisibleOnMouseClick As Boolean
        Get
            Return _cue_onmouseclick
        End Get
        Set(value As Boolean)
            _cue_onmouseclick = value
            Me.Invalidate(True)
        End Set
    End Property

    ''' <summary>
    ''' Set on the first WM_PAINT and never cleared. The BorderStyle, Multiline and font-change
    ''' handlers toggle UserPaint only after this point.
    ''' </summary>
    Dim _paintedFirstTime As Boolean = False
    Const WM_PAINT As Integer = 15
    Const WM_PRINT As Integer = 791
    Const PRF_CLIENT As Integer = 4
    Const PRF_ERASEBKGND As Integer = 8

    ''' <summary>
    ''' Holds the latest native snapshot of the client area. It is replaced on every WM_PAINT and
    ''' released here or in Dispose.
    ''' </summary>
    Dim _bitmap As Bitmap
    Dim _cue As String
    Dim _cue_bold As Boolean = False
    Dim _cue_italic As Boolean = True
    Dim _cue_color As Color = Color.Gray
    Dim _cue_onmouseclick As Boolean = False
    Dim _cue_font As New Font("Tahoma", 8, FontStyle.Regular)
    ''' <summary>
    ''' One button per instance, created up front. OnPaint adds it as a child or removes it
    ''' according to _btn_enabled, and its Click is re-raised as ButtonClick.
    ''' </summary>
    Dim WithEvents TextBoxButton As New Button

    Dim _btn_enabled As Boolean
    Dim _btn_img As Image
    Dim _btn_hovercolor As Color = Color.FromArgb(224, 224, 224)
    Dim _btn_presscolor As Color = Color.FromArgb(234, 234, 234)
    Dim _btn_backcolor As Color = Color.FromArgb(240, 240, 240)

    ''' <summary>
    ''' True after a mouse click or gaining focus, False after losing focus. OnPaint uses it to
    ''' decide whether the cue is shown.
    ''' </summary>
    Dim mClick As Boolean = False


#End Region

#Region "Button Properties"
    ''' <summary>
    ''' Only read in OnPaint, so the button appears or disappears on the next repaint, not inside
    ''' this setter.
    ''' </summary>
    <DisplayName("Enabled"), Description("Enable or Disable the Button"), DefaultValue(False), Browsable(True), Category("TextBoxButton")>
    Public Property ButtonEnabled As Boolean
        Get
            Return _btn_enabled
        End Get
        Set(value As Boolean)
            _btn_enabled = value
            Me.Invalidate(True)
        End Set
    End Property

    <DisplayName("Image"), Description("Set the Button Image"), DefaultValue(GetType(Image), Nothing), Browsable(True), Category("TextBoxButton")>
    Public Property ButtonImage As Image
        Get
            Return _btn_img
        End Get
        Set(value As Image)
            _btn_img = value
            Me.Invalidate(True)
        End Set
    End Property


    <DisplayName("MouseOverBackColor"), Description("Set the Button Hover Color"), DefaultValue(GetType(Color), "224, 224, 224"), Browsable(True), Category("TextBoxButton")>
    Public Property ButtonHoverColor As Color
        Get
            Return _btn_hovercolor
        End Get
        Set(value As Color)
            _btn_hovercolor = value
            Me.Invalidate(True)
        End Set
    End Property


    <DisplayName("MouseDownBackColor"), Description("Set the Button Press Color"), DefaultValue(GetType(Color), "234, 234, 234"), Browsable(True), Category("TextBoxButton")>
    Public Property ButtonPressColor As Color
        Get
            Return _btn_presscolor
        End Get
        Set(value As Color)
            _btn_presscolor = value
            Me.Invalidate(True)
        End Set
    End Property


    <DisplayName("ButtonBackColor"), Description("Set the Button Back Color"), DefaultValue(GetType(Color), "240, 240, 240"), Browsable(True), Category("TextBoxButton")>
    Public Property ButtonBackColor As Color
        Get
            Return _btn_backcolor
        End Get
        Set(value As Color)
            _btn_backcolor = value
            Me.Invalidate(True)
        End Set
    End Property


#End Region

#Region "Events"
    Public Event ButtonClick(sender As Object, e As EventArgs)
#End Region

    ''' <summary>
    ''' The sender passed on is the inner button, not this TextBoxEx.
    ''' </summary>
    Private Sub TextBoxButton_onclick(sender As Object, e As EventArgs) Handles TextBoxButton.Click
        RaiseEvent ButtonClick(sender, e)
    End Sub


    ''' <summary>
    ''' UserPaint starts off so the native control paints itself. WndProc turns it on only for the
    ''' length of each WM_PAINT.
    ''' </summary>
    Sub New()
        'Set style UserPaint to False
        Me.SetStyle(ControlStyles.UserPaint, False)
        'All painting does in WM_PAINT
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        'While resiwe the control the background is flicker
        'Enable Double buffer an prevents flickering.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If _bitmap IsNot Nothing Then
            _bitmap.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Declared Shadows, not Overrides, so code holding this control as a plain TextBox reaches the
    ''' base property directly and skips the UserPaint toggling.
    ''' </summary>
    Shadows Property BorderStyle() As BorderStyle
        Get
            Return MyBase.BorderStyle
        End Get
        Set(ByVal value As BorderStyle)
            ' After the first paint, user painting is turned off while the base applies the change
            ' and turned back on afterwards. Before that, the style is left as it is.
            If _paintedFirstTime Then
                Me.SetStyle(ControlStyles.UserPaint, False)
            End If
            MyBase.BorderStyle = value
            If _paintedFirstTime Then
                Me.SetStyle(ControlStyles.UserPaint, True)
            End If
        End Set
    End Property

    Public Overrides Property Multiline() As Boolean
        Get
            Return MyBase.Multiline
        End Get
        Set(ByVal value As Boolean)
            If _paintedFirstTime Then
                Me.SetStyle(ControlStyles.UserPaint, False)
            End If
            MyBase.Multiline = value
            If _paintedFirstTime Then
                Me.SetStyle(ControlStyles.UserPaint, True)
            End If
        End Set
    End Property

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Order matters here: capture the native look first, then enable UserPaint so the base
        ' handler routes this paint to OnPaint, then disable it.
        If m.Msg = WM_PAINT Then
            _paintedFirstTime = True
            CaptureBitmap()
            Me.SetStyle(ControlStyles.UserPaint, True)
            MyBase.WndProc(m)
            ' Turning UserPaint off again keeps every later non-paint message on the native
            ' drawing path.
            Me.SetStyle(ControlStyles.UserPaint, False)
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Private Sub CaptureBitmap()
        'If the bitmap is not, than dispose it
        'since by realocation of this variable old
        'value will be lost, so to release the resources
        'previous value should be disposed explicitly
        If (_bitmap IsNot Nothing) Then
            _bitmap.Dispose()
        End If
        'Create new bitmap of the size of this control
        _bitmap = New Bitmap(Me.ClientRectangle.Width, Me.ClientRectangle.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

        'Draw control to bitmap
        Dim g As Graphics = Graphics.FromImage(_bitmap)
        Try
            Dim hdc As IntPtr = g.GetHdc()

            ' 4 Or 8 gives 12, asking the box to print its client area and erase its background
            ' into the bitmap's device context.
            Dim flags As Integer = PRF_CLIENT Or PRF_ERASEBKGND

            SendMessage(Me.Handle, WM_PRINT, hdc, New IntPtr(flags))
            ' The device context is released before the Graphics is disposed, because GDI+ drawing
            ' on g is blocked while the handle is checked out.
            g.ReleaseHdc(hdc)
        Finally
            If g IsNot Nothing Then
                g.Dispose()
            End If
        End Try
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' OnPaint sets UserPaint itself and clears it at the end, so the style is off again
        ' whichever path called it.
        Me.SetStyle(ControlStyles.UserPaint, True)
        ' With no snapshot captured yet, the client area is filled with a solid colour instead.
        If _bitmap Is Nothing Then
            'not painted yet - paint normally
            'and fill background
            e.Graphics.FillRectangle(Brushes.CornflowerBlue, Me.ClientRectangle)
        Else
            e.Graphics.DrawImageUnscaled(_bitmap, 0, 0)
        End If


        ' here you can override text rendering code. 
        Dim f As New System.Drawing.Font(_cue_font.Name, _cue_font.Size, If(_cue_italic, FontStyle.Italic, _cue_font.Style) Or If(_cue_bold, FontStyle.Bold, Nothing))
        ' The cue font keeps CueFont's name and size. For example, a Bold|Underline CueFont with
        ' CueItalic True and CueBold False is drawn Italic only, while CueItalic False and CueBold
        ' True gives Bold|Underline|Bold, that is Bold|Underline.
        Dim r As Rectangle = Me.DisplayRectangle
        Dim s As StringFormat = New StringFormat()
        s.FormatFlags = StringFormatFlags.NoWrap
        s.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Hide

        ' Each TextAlign value sets both axes: Center centres the cue both ways, Left puts it
        ' top-left, and Right puts it at the bottom-right of the display rectangle.
        If Me.TextAlign = HorizontalAlignment.Center Then
            s.LineAlignment = StringAlignment.Center
            s.Alignment = StringAlignment.Center
        ElseIf Me.TextAlign = HorizontalAlignment.Left Then
            s.LineAlignment = StringAlignment.Near
            s.Alignment = StringAlignment.Near
        ElseIf Me.TextAlign = HorizontalAlignment.Right Then
            s.LineAlignment = StringAlignment.Far
            s.Alignment = StringAlignment.Far
        End If
        If _cue IsNot Nothing AndAlso Me.Text.Length = 0 Then
            ' The banner is drawn if _cue_onmouseclick is True, or if mClick is False. With the
            ' property False, after a click mClick is True, so nothing is drawn until focus is
            ' lost.
            If _cue_onmouseclick Or ((_cue_onmouseclick Or mClick) = False) Then
                Dim br As New SolidBrush(_cue_color)
                e.Graphics.DrawString(_cue, f, br, r, s)
                br.Dispose()
            End If
        End If
        If _btn_enabled Then
            ' The button is 25 px wide and two pixels taller than the client area, placed at y =
            ' -1 so it bleeds past top and bottom. For example, a 100x20 client area gives a 25x22
            ' button at (75,-1).
            TextBoxButton.Size = New Size(25, Me.ClientSize.Height + 2)
            TextBoxButton.Location = New Point(Me.ClientSize.Width - TextBoxButton.Width, -1)
            TextBoxButton.FlatStyle = FlatStyle.Flat
            TextBoxButton.Cursor = Cursors.Default
            TextBoxButton.FlatAppearance.BorderSize = 0
            TextBoxButton.FlatAppearance.MouseOverBackColor = _btn_hovercolor
            TextBoxButton.FlatAppearance.MouseDownBackColor = _btn_presscolor
            TextBoxButton.BackColor = _btn_backcolor
            TextBoxButton.Image = _btn_img
            If Not Controls.Contains(TextBoxButton) Then
                Me.Controls.Add(TextBoxButton)
                ' The button width is shifted into the upper 16 bits of lParam. This reserves a
                ' right margin of that many pixels so typed text does not run under the button,
                ' and it is sent only when the button is first added.
                SendMessage(Me.Handle, 211, New IntPtr(2), New IntPtr(TextBoxButton.Width << 16))
            End If
        Else
            ' Removing a button that is not a child does nothing, so this is harmless on every
            ' repaint. When the button goes, the right margin kept for it is given back.
            If Controls.Contains(TextBoxButton) Then SendMessage(Me.Handle, 211, New IntPtr(2), IntPtr.Zero)
            ' Remove is called on every repaint while the button is disabled, but the margin reset
            ' above is sent only while the button is still a child.
            Me.Controls.Remove(TextBoxButton)

        End If
        ' The font and string format are built anew on every paint, so they are released here. The
        ' brush is already released after drawing.
        f.Dispose()
        s.Dispose()
        Me.SetStyle(ControlStyles.UserPaint, False)
    End Sub

    ''' <summary>
    ''' These input overrides only invalidate, so the cue reappears or vanishes as soon as text,
    ''' mouse or focus state changes.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' mClick is set after Invalidate, but the repaint is only queued, so the paint that follows
    ''' already sees True.
    ''' </summary>
    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        Me.Invalidate()
        mClick = True
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)
        Me.Invalidate()
        mClick = True
    End Sub

    ''' <summary>
    ''' Clearing mClick lets the next paint show the cue again if the box is still empty.
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        MyBase.OnLostFocus(e)
        Me.Invalidate()
        mClick = False
    End Sub

    ''' <summary>
    ''' The same UserPaint toggle as in BorderStyle, applied while the base control reacts to a font
    ''' change.
    ''' </summary>
    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        If _paintedFirstTime Then
            Me.SetStyle(ControlStyles.UserPaint, False)
        End If
        MyBase.OnFontChanged(e)
        If _paintedFirstTime Then
            Me.SetStyle(ControlStyles.UserPaint, True)
        End If
    End Sub

End Class
