Namespace My

    ''' <summary>
    ''' Under Mono the WebView2 control (whose runtime exists only on Windows) answers WM_PAINT
    ''' through user32's BeginPaint/EndPaint, which Mono does not have: the message goes to the
    ''' default handling instead, which marks the control painted; the area is first filled with the
    ''' control's background colour, so it shows nothing that was on screen before. On Windows nothing is filtered.
    ''' </summary>
    Friend Class WebView2Paint
        Implements IMessageFilter

        Private Const WM_PAINT As Integer = &HF

        Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            Dim c = If(m.Msg = WM_PAINT, Control.FromHandle(m.HWnd), Nothing)
            If Not TypeOf c Is Microsoft.Web.WebView2.WinForms.WebView2 Then Return False
            Using g = c.CreateGraphics()
                g.Clear(c.BackColor)
            End Using
            Call New NativeWindow().DefWndProc(m)
            Return True
        End Function

    End Class

End Namespace
