Imports System.Windows.Forms
''' <summary>
''' Capture through what Mono gives on every platform: displays from Screen.AllScreens, pixels from
''' System.Drawing's CopyFromScreen (GDI's BitBlt on Windows, the X screen under Mono), the pointer
''' from Cursor.Position. There is no window list off Windows. GDICaptureProvider shares all of
''' this and adds the window list.
''' </summary>
Public Class OSXCaptureProvider
    Inherits DesktopProviderBase

    Public Overrides Function GetDisplays() As DesktopDisplay()
        Dim screens As Screen() = Screen.AllScreens
        Dim displays(screens.Length - 1) As DesktopDisplay
        For n As Integer = 0 To screens.Length - 1
            displays(n) = New ScreenDisplay(n, screens(n))
        Next
        Return displays
    End Function

    Public Overrides Function GetWindows() As DesktopWindow()
        Return Nothing
    End Function

    Public Overrides Function Create(d As DesktopDisplay, s As DesktopSettingsBase) As DesktopCaptureBase
        Return New ScreenCapture(d, s)
    End Function

    ''' <summary>
    ''' Draws the pointer into g, whose top-left pixel is the desktop point (left, top).
    ''' </summary>
    Friend Shared Sub DrawCursor(g As System.Drawing.Graphics, left As Integer, top As Integer)
        Dim c As Cursor = Cursors.Default
        Dim p As System.Drawing.Point = Cursor.Position
        c.Draw(g, New System.Drawing.Rectangle(p.X - left - c.HotSpot.X, p.Y - top - c.HotSpot.Y, c.Size.Width, c.Size.Height))
    End Sub

    Private Class ScreenDisplay
        Inherits DesktopDisplay

        Private m_Screen As Screen

        Public Sub New(index As Integer, s As Screen)
            MyBase.New(index)
            m_Screen = s
        End Sub

        Public Overrides Function GetRectangle() As Rectangle
            Dim b As System.Drawing.Rectangle = m_Screen.Bounds
            Return New Rectangle(b.X, b.Y, b.Width, b.Height)
        End Function
    End Class

    Private Class ScreenCapture
        Inherits DesktopCaptureBase

        Private m_Display As DesktopDisplay
        ''' <summary>
        ''' Read at each grab: the server changes ShowCursor on this object without a restart.
        ''' </summary>
        Private m_Settings As DesktopSettingsBase
        Private m_Bitmap As System.Drawing.Bitmap

        Public Sub New(d As DesktopDisplay, s As DesktopSettingsBase)
            m_Display = d
            m_Settings = s
        End Sub

        ''' <summary>
        ''' Only the part of rect inside the display is grabbed: a rectangle past the X screen makes
        ''' Xlib end the process.
        ''' </summary>
        Public Overrides Function Capture(data As DesktopCaptureData, rect As Rectangle) As DesktopCaptureResult
            Dim d As Rectangle = m_Display.GetRectangle()
            Dim x0 As Integer = Math.Max(rect.X, 0)
            Dim y0 As Integer = Math.Max(rect.Y, 0)
            Dim x1 As Integer = Math.Min(rect.Right, d.Width)
            Dim y1 As Integer = Math.Min(rect.Bottom, d.Height)
            If (x1 <= x0 OrElse y1 <= y0) Then
                Return DesktopCaptureResult.RegionNotAvailable
            End If
            If (m_Bitmap Is Nothing OrElse m_Bitmap.Width <> rect.Width OrElse m_Bitmap.Height <> rect.Height) Then
                Dispose()
                m_Bitmap = New System.Drawing.Bitmap(rect.Width, rect.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            End If
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(m_Bitmap)
                g.CopyFromScreen(d.X + x0, d.Y + y0, x0 - rect.X, y0 - rect.Y, New System.Drawing.Size(x1 - x0, y1 - y0))
                If (m_Settings.ShowCursor) Then
                    DrawCursor(g, d.X + rect.X, d.Y + rect.Y)
                End If
            End Using
            data.NextFrame(rect.Size)
            Dim bits As System.Drawing.Imaging.BitmapData = m_Bitmap.LockBits(New System.Drawing.Rectangle(0, 0, rect.Width, rect.Height), System.Drawing.Imaging.ImageLockMode.ReadOnly, m_Bitmap.PixelFormat)
            Try
                data.CopyRows(bits.Scan0, bits.Stride)
            Finally
                m_Bitmap.UnlockBits(bits)
            End Try
            Return DesktopCaptureResult.Completed
        End Function

        Public Overrides Function IsInvalid() As Boolean
            Return False
        End Function

        Public Overrides Sub Dispose()
            If (m_Bitmap IsNot Nothing) Then
                m_Bitmap.Dispose()
                m_Bitmap = Nothing
            End If
        End Sub
    End Class

End Class
