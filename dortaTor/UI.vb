''' <summary>
''' Draws a flat button whose colours all derive from one background colour, with colour helpers and
''' designer-style wrappers that forward to the button. Setting BackColor runs SetColor, which
''' derives border, hover, text and disabled-text colours via UIFramework and rebuilds the brushes
''' the paint code reads. OnPaint lets the base Button paint background and image while Text reads
''' empty, then draws the border and its own text, optionally split into a main line and a smaller
''' ExtraText line. Values and StateCommon return fresh wrappers holding only the button reference,
''' so writes through them land on the button.
''' </summary>
Friend Class UIButton
    Inherits System.Windows.Forms.Button

    Sub New()
        ' Flat style is set once here; the shadowing FlatStyle property below ignores later sets
        ' made through UIButton.
        MyBase.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        MyBase.ForeColor = Color.White
        FlatAppearance.BorderSize = 0

        SetColor(Color.FromArgb(64, 75, 86))
    End Sub

    ''' <summary>
    ''' Derives the palette from c: border and hover are c brightened by m_Multiplier, text and
    ''' disabled text are that border blended toward white by 0.8 and 0.2; the default (64,75,86)
    ''' gives disabled text (128,141,154). The field initializer sets m_Multiplier before the
    ''' constructor body calls this.
    ''' </summary>
    Protected Overridable Sub SetColor(ByVal c As Color)
        MyBase.BackColor = c
        m_BorderColor = UIFramework.Brighten(c, m_Multiplier)
        m_TextColor = UIFramework.Alpha(m_BorderColor, 0.8F)
        DisposeBrushes()
        m_TextBrush = New SolidBrush(m_TextColor)
        m_DisabledTextColor = UIFramework.Alpha(m_BorderColor, 0.2F)
        m_DisabledTextBrush = New SolidBrush(m_DisabledTextColor)
        m_BackgroundBrush = New SolidBrush(c)

        ' Hover and pressed backgrounds both use the border colour, so under the mouse the face
        ' takes on the border shade.
        FlatAppearance.MouseOverBackColor = UIFramework.Brighten(c, m_Multiplier)
        FlatAppearance.MouseDownBackColor = UIFramework.Brighten(c, m_Multiplier)
    End Sub

    ''' <summary>
    ''' Frees the brushes of the current colour, before SetColor replaces them and when the button
    ''' is disposed.
    ''' </summary>
    Private Sub DisposeBrushes()
        If m_TextBrush IsNot Nothing Then m_TextBrush.Dispose()
        If m_DisabledTextBrush IsNot Nothing Then m_DisabledTextBrush.Dispose()
        If m_BackgroundBrush IsNot Nothing Then m_BackgroundBrush.Dispose()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Brushes are managed objects, so they are released only when disposing is True, never on
        ' the finalizer path.
        If disposing Then DisposeBrushes()
        MyBase.Dispose(disposing)
    End Sub

    '#Region "BaseButton"
    Private m_Painting As Boolean = False
    Protected m_Multiplier As Single = 1.5
    Protected m_BorderColor As Color
    Protected m_TextColor As Color
    Protected m_TextBrush As SolidBrush
    Protected m_DisabledTextColor As Color
    Protected m_DisabledTextBrush As SolidBrush
    Protected m_BackgroundBrush As SolidBrush
    Private m_ExtraText As String
    ''' <summary>
    ''' When set and the button is disabled, the face is filled with the background brush instead of
    ''' the base paint, so neither image nor base background appears.
    ''' </summary>
    Protected m_NoImageWhenDisabled As Boolean = False
    Private m_NoBottomLine As Boolean = False


    ''' <summary>
    ''' Hidden from the property grid and not written by the designer, so it is set only from code.
    ''' </summary>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property NoBottomLine As Boolean
        Get
            Return m_NoBottomLine
        End Get
        Set(ByVal value As Boolean)
            If value <> m_NoBottomLine Then
                m_NoBottomLine = value
                Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter ignores the value, so sets made through UIButton leave the Flat style in place.
    ''' </summary>
    Public Shadows Property FlatStyle As System.Windows.Forms.FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(ByVal value As System.Windows.Forms.FlatStyle)
            ' Nothing to do here
        End Set
    End Property

    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            ' Override the setting of the base property by replacing with an RGB 
            ' based brush that is based not on system colour. If the user changes
            ' the system colour then it should not change the look of our button.
            SetColor(value)
        End Set
    End Property

    ''' <summary>
    ''' Text is painted with the brushes from SetColor, so ForeColor has no effect on drawing and
    ''' sets are discarded.
    ''' </summary>
    Public Overrides Property ForeColor() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As Color)
            ' Nothing to do here
        End Set
    End Property

    Public Property PaletteMode() As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)
            ' We have just one palette mode, so can ignore setting
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new wrapper around this button; it keeps no state, so values read through
    ''' it are the button's current ones.
    ''' </summary>
    Public ReadOnly Property Values() As UIButtonValues
        Get
            Return New UIButtonValues(Me)
        End Get
    End Property

    Public ReadOnly Property StateCommon() As UIButtonState
        Get
            Return New UIButtonState(Me)
        End Get
    End Property

    ''' <summary>
    ''' Text drawn here replaces the base text, which the base paint skips because Text reads empty
    ''' while m_Painting is set.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        ' Paint the base class first
        DrawBorderAndBackground(pevent)

        ' Draw our overriding text
        If Not String.IsNullOrEmpty(m_ExtraText) Then
            Dim area As Rectangle = Me.ClientRectangle
            ' With ExtraText the face splits into halves: for a 40-pixel-high button, Text gets Y
            ' 0 with height 20 and ExtraText gets Y 20 with height 20.
            area.Height /= 2
            DrawText(pevent.Graphics, area)
            area.Y += area.Height

            ' ExtraText always uses a fixed 8.25-point sans-serif font, created and disposed on
            ' each paint.
            Using font = New Font(FontFamily.GenericSansSerif, 8.25F, FontStyle.Regular)
                DrawText(pevent.Graphics, area, font, m_ExtraText, True, Me.TextAlign)
            End Using
        Else
            DrawText(pevent.Graphics, Me.ClientRectangle)
        End If
    End Sub


    Protected Sub DrawBorderAndBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        ' If we are disabled, we need to fill it ourself
        If m_NoImageWhenDisabled AndAlso Not Me.Enabled Then
            pevent.Graphics.FillRectangle(m_BackgroundBrush, Me.ClientRectangle)
        Else
            ' Let the base class paint the rest of the button as needed
            m_Painting = True
            MyBase.OnPaint(pevent)
            m_Painting = False
        End If

        Using pen = New Pen(m_BorderColor)
            ' Draw the border line
            Dim area As Rectangle = Me.ClientRectangle
            ' DrawRectangle outlines include the right and bottom edges, so the size is cut by one
            ' to keep the border inside the control: a 100x30 button is outlined over pixels 0..99
            ' and 0..29.
            area.Width -= 1
            area.Height -= 1
            pevent.Graphics.DrawRectangle(pen, area)

            ' Remove the bottom border line?
            If m_NoBottomLine Then
                ' Overpaints the bottom border row except its corner pixels: for 100x30 this fills
                ' X 1..98 at Y 29.
                area = Me.ClientRectangle
                area.Y = area.Height - 1
                area.Height = 1
                area.Width -= 2
                area.X += 1
                pevent.Graphics.FillRectangle(m_BackgroundBrush, area)
            End If
        End Using
    End Sub

    Protected Overridable Sub DrawText(ByVal g As Graphics, ByVal c As Rectangle)
        DrawText(g, c, Me.Font, Me.Text, True, Me.TextAlign)
    End Sub

    Protected Sub DrawText(ByVal g As Graphics, ByVal c As Rectangle, ByVal f As Font, ByVal value As String, ByVal clearType As Boolean, ByVal align As System.Drawing.ContentAlignment)
        If Me.Enabled Then
            DrawText(g, c, m_TextBrush, f, value, clearType, align)
        Else
            DrawText(g, c, m_DisabledTextBrush, f, value, clearType, align)
        End If
    End Sub

    ''' <summary>
    ''' Draws with GDI+ DrawString when UseCompatibleTextRendering is set, otherwise with
    ''' TextRenderer; both paths map the nine ContentAlignment values the same way.
    ''' </summary>
    Protected Sub DrawText(ByVal g As Graphics, ByVal c As Rectangle, ByVal col As SolidBrush, ByVal f As Font, ByVal value As String, ByVal clearType As Boolean, ByVal align As System.Drawing.ContentAlignment)
        ' Select correct drawing text hint
        If clearType Then
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
        Else
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
        End If

        If Me.UseCompatibleTextRendering Then
            ' Configure the drawing format
            Using format = New StringFormat
                ' Center values centre horizontally, Left values align near, and the three Right
                ' values fall to Else and align far.
                Select Case align
                    Case ContentAlignment.MiddleCenter, ContentAlignment.TopCenter, ContentAlignment.BottomCenter
                        format.Alignment = StringAlignment.Center
                        Exit Select
                    Case ContentAlignment.MiddleLeft, ContentAlignment.TopLeft, ContentAlignment.BottomLeft
                        format.Alignment = StringAlignment.Near
                        Exit Select
                    Case Else
                        format.Alignment = StringAlignment.Far
                        Exit Select
                End Select

                ' Middle values centre vertically, Bottom values align far, and the Top values
                ' fall to Else.
                Select Case align
                    Case ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                        format.LineAlignment = StringAlignment.Center
                        Exit Select
                    Case ContentAlignment.BottomCenter, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
                        format.LineAlignment = StringAlignment.Far
                        Exit Select
                    Case Else
                        format.LineAlignment = StringAlignment.Near
                        Exit Select
                End Select

                format.Trimming = StringTrimming.Word
                g.DrawString(value, f, col, New RectangleF(c.X, c.Y, c.Width, c.Height), format)
            End Using
        Else
            Dim flags As TextFormatFlags = System.Windows.Forms.TextFormatFlags.Default

            Select Case align
                Case ContentAlignment.MiddleCenter, ContentAlignment.TopCenter, ContentAlignment.BottomCenter
                    flags = flags Or TextFormatFlags.HorizontalCenter
                    Exit Select
                Case ContentAlignment.MiddleLeft, ContentAlignment.TopLeft, ContentAlignment.BottomLeft
                    flags = flags Or TextFormatFlags.Left
                    Exit Select
                Case Else
                    flags = flags Or TextFormatFlags.Right
                    Exit Select
            End Select

            Select Case align
                Case ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                    flags = flags Or TextFormatFlags.VerticalCenter
                    Exit Select
                Case ContentAlignment.BottomCenter, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
                    flags = flags Or TextFormatFlags.Bottom
                    Exit Select
                Case Else
                    flags = flags Or TextFormatFlags.Top
                    Exit Select
            End Select

            ' TextRenderer takes a colour rather than a brush, so only the brush's colour is used
            ' here.
            TextRenderer.DrawText(g, value, f, c, col.Color, flags)
        End If
    End Sub

    Public Overrides Property Text As String
        Get
            ' Empty during the base paint only; everywhere else the real text is returned.
            If m_Painting Then
                Return ""
            Else
                Return MyBase.Text
            End If
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
        End Set
    End Property

    Public Property ExtraText As String
        Get
            Return m_ExtraText
        End Get
        Set(ByVal value As String)
            m_ExtraText = value
            ' Repaints on every set, even an unchanged one, since OnPaint's layout depends on
            ' whether this is empty.
            Invalidate()
        End Set
    End Property

End Class

''' <summary>
''' Base for the wrapper types: holds only the button, so every property read or write goes straight
''' to it.
''' </summary>
Friend Class UIButtonProperty
    Sub New(ByVal b As UIButton)
        m_Button = b
    End Sub
    Protected m_Button As UIButton
End Class

Friend Class UIButtonValues
    Inherits UIButtonProperty

    Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub

    Public Property Text As String
        Get
            Return m_Button.Text
        End Get
        Set(ByVal value As String)
            m_Button.Text = value
        End Set
    End Property

    Public Property ExtraText As String
        Get
            Return m_Button.ExtraText
        End Get
        Set(ByVal value As String)
            m_Button.ExtraText = value
        End Set
    End Property

    Public Property Image As Image
        Get
            Return m_Button.Image
        End Get
        Set(ByVal value As Image)
            m_Button.Image = value
        End Set
    End Property

    ' Not implemented, but make visual studio keep serializing a description
    Public Property Description As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    ' Not implemented, but make visual studio keep serializing a heading
    Public Property Heading As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)
        End Set
    End Property
End Class

Friend Class UIButtonState
    Inherits UIButtonProperty

    Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub

    Public ReadOnly Property Content As UIButtonContent
        Get
            Return New UIButtonContent(m_Button)
        End Get
    End Property

    ''' <summary>
    ''' Back exposes the same Values wrapper, so StateCommon.Back.Text is the button's Text.
    ''' </summary>
    Public ReadOnly Property Back As UIButtonValues
        Get
            Return New UIButtonValues(m_Button)
        End Get
    End Property
End Class

Friend Class UIButtonContent
    Inherits UIButtonProperty

    Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub

    Public ReadOnly Property ShortText As UIButtonShortText
        Get
            Return New UIButtonShortText(m_Button)
        End Get
    End Property
End Class

Friend Class UIButtonShortText
    Inherits UIButtonProperty

    Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub

    Public Property Font As Font
        Get
            Return m_Button.Font
        End Get
        Set(ByVal value As Font)
            m_Button.Font = value
        End Set
    End Property

    Public Property Trim As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)
            'Nothing to do here
        End Set
    End Property
End Class

Friend Class UIFramework

    ''' <summary>
    ''' Scales each channel by brightness, caps it at 255, then sets any channel under 32 to 24; the
    ''' result is opaque. Example: (64,75,86) by 1.5 gives (96,112,129), since CInt rounds 112.5 to
    ''' the even 112; black gives (24,24,24).
    ''' </summary>
    Public Shared Function Brighten(ByVal c As Color, brightness As Single) As Color
        Dim r As Integer = CInt(c.R * brightness)
        Dim g As Integer = CInt(c.G * brightness)
        Dim b As Integer = CInt(c.B * brightness)

        If r > 255 Then
            r = 255
        End If

        If g > 255 Then
            g = 255
        End If

        If b > 255 Then
            b = 255
        End If

        If r < 32 Then
            r = 24
        End If

        If g < 32 Then
            g = 24
        End If

        If b < 32 Then
            b = 24
        End If

        Return Color.FromArgb(r, g, b)
    End Function

    ''' <summary>
    ''' Adds amount to each channel and caps at 255 with no lower bound, so amount must keep every
    ''' channel at or above 0 or Color.FromArgb throws; (250,10,0) plus 10 gives (255,20,10).
    ''' </summary>
    Public Shared Function Add(ByVal c As Color, amount As Integer) As Color
        Dim r As Integer = c.R + amount
        Dim g As Integer = c.G + amount
        Dim b As Integer = c.B + amount

        If r > 255 Then
            r = 255
        End If

        If g > 255 Then
            g = 255
        End If

        If b > 255 Then
            b = 255
        End If

        Return Color.FromArgb(r, g, b)
    End Function


    ''' <summary>
    ''' Blends c toward white with a as white's weight: 0 keeps c, 1 gives white, and 0.8 takes
    ''' (96,112,129) to (223,226,230). a must lie in 0..1, or channels leave 0..255 and
    ''' Color.FromArgb throws. The result is opaque.
    ''' </summary>
    Public Shared Function Alpha(ByVal c As Color, a As Single) As Color
        Dim rgb(2) As Integer

        rgb(0) = CInt(255 * a + c.R * (1 - a))
        rgb(1) = CInt(255 * a + c.G * (1 - a))
        rgb(2) = CInt(255 * a + c.B * (1 - a))

        Return Color.FromArgb(rgb(0), rgb(1), rgb(2))
    End Function

End Class

''' <summary>
''' The designer's palette choice. UIButton has one look, so PaletteMode keeps nothing.
''' </summary>
Friend Enum PaletteMode
    Office2010Black
End Enum
