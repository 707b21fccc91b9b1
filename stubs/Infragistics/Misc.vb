' Stand-in for the Infragistics desktop alert (namespace Infragistics.Win.Misc): Show opens a small
' top-most window with a coloured caption area and the text, at the bottom right of the screen,
' without taking the focus from the window in use;
' windows open at the same time are stacked upwards. AutoClose with a positive AutoCloseDelay closes
' it after that many milliseconds; otherwise it stays until the user clicks its close mark.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.Misc
    Public Enum DesktopAlertStyle
        [Default]
        Office2007
    End Enum

    Public Enum MultipleWindowDisplayStyle
        [Default]
        Tiled
    End Enum

    Public Enum AnimationSpeed
        [Default]
        Fast
    End Enum

    Public Enum AnimationScrollDirection
        [Default]
        LeftToRight
    End Enum

    Public Class UltraDesktopAlertShowWindowInfo
        Public Property Caption As String
        Public Property Text As String
    End Class

    Public Class UltraDesktopAlert
        Inherits System.ComponentModel.Component

        Public Property Style As DesktopAlertStyle
        Public Property ImageSize As Size
        Public Property CaptionAreaImageSize As Size
        Public Property MultipleWindowDisplayStyle As MultipleWindowDisplayStyle
        Public Property AutoCloseDelay As Integer = 5000
        Public Property AnimationSpeed As AnimationSpeed
        Public Property AutoClose As DefaultableBoolean
        Public Property AllowMove As DefaultableBoolean
        Public Property AnimationScrollDirectionAutoClose As AnimationScrollDirection
        Public Property AnimationScrollDirectionShow As AnimationScrollDirection
        Public Property CaptionAreaAppearance As New Appearance
        Public Property CaptionAppearance As New Appearance
        Public Property TextAppearance As New Appearance
        Public Property Opacity As Double = 1
        Private ReadOnly open As New List(Of Form)

        ''' <summary>Opens an alert window for the caption and text, with the current settings.</summary>
        Public Sub Show(info As UltraDesktopAlertShowWindowInfo)
            Dim captionSize = FirstSize(CaptionAreaAppearance.FontData.SizeInPoints, CaptionAppearance.FontData.SizeInPoints, 9)
            Dim win As New Form With {.FormBorderStyle = FormBorderStyle.None, .ShowInTaskbar = False, .TopMost = True,
                .StartPosition = FormStartPosition.Manual, .Size = New Size(320, 130), .BackColor = Color.White,
                .Text = info.Caption, .Opacity = Opacity}
            Dim text As New Label With {.Dock = DockStyle.Fill, .Text = info.Text, .Padding = New Padding(8),
                .Font = New Font(FontFamily.GenericSansSerif, FirstSize(TextAppearance.FontData.SizeInPoints, 9))}
            Dim caption As New Label With {.Dock = DockStyle.Top, .Text = info.Caption, .Padding = New Padding(6, 0, 0, 0),
                .TextAlign = ContentAlignment.MiddleLeft, .Font = New Font(FontFamily.GenericSansSerif, captionSize, FontStyle.Bold),
                .BackColor = If(CaptionAreaAppearance.BackColor.IsEmpty, Color.SteelBlue, CaptionAreaAppearance.BackColor)}
            caption.Height = caption.Font.Height + 10
            Dim closer As New Label With {.Dock = DockStyle.Right, .Text = "X", .Width = 24, .TextAlign = ContentAlignment.MiddleCenter,
                .Cursor = Cursors.Hand, .BackColor = caption.BackColor, .Font = New Font(FontFamily.GenericSansSerif, 9, FontStyle.Bold)}
            AddHandler closer.Click, Sub() win.Close()
            caption.Controls.Add(closer)
            win.Controls.Add(text)
            win.Controls.Add(caption)
            Dim area = Screen.PrimaryScreen.WorkingArea
            Dim offset = If(MultipleWindowDisplayStyle = MultipleWindowDisplayStyle.Tiled, open.Sum(Function(f) f.Height + 4), 0)
            win.Location = New Point(area.Right - win.Width - 8, area.Bottom - win.Height - 8 - offset)
            open.Add(win)
            AddHandler win.FormClosed, Sub()
                                           open.Remove(win)
                                           win.Dispose()
                                       End Sub
            If AutoClose <> DefaultableBoolean.False AndAlso AutoCloseDelay > 0 Then
                Dim timer As New Timer With {.Interval = AutoCloseDelay}
                AddHandler timer.Tick, Sub()
                                           ' Mono disables the other windows while a dialog is open, and
                                           ' a disabled window does not close: it waits for the next tick.
                                           If Not win.Enabled Then Return
                                           timer.Dispose()
                                           win.Close()
                                       End Sub
                AddHandler win.FormClosed, Sub() timer.Dispose()
                timer.Start()
            End If
            ' A notification leaves the focus with the window in use: Show focuses only an enabled window.
            win.Enabled = False
            win.Show()
            win.Enabled = True
        End Sub

        Private Shared Function FirstSize(ParamArray sizes As Single()) As Single
            Return sizes.First(Function(s) s > 0)
        End Function
    End Class
End Namespace
