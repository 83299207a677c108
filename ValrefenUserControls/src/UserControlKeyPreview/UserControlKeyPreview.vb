Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Namespace UserControlKeyPreview
    '<add key="PreviewKey_WM_KEYDOWN" value="H"/>
    '<add key="PreviewKey_WM_KEYUP" value="`"/> 
    ''' <summary>
    ''' 有的时候,希望窗体上的任意一个输入控件获得焦点的时候,
    ''' 按下某个快捷键能够执行相同的操作,比如保存.
    ''' 如果每个输入控件都对KeyDown事件进行处理的话,相同的代码要写很多遍,
    ''' 而且一旦以后要修改,只修改一个地方,其它地方仍然是旧版的会造成较大的影响.
    ''' 这时可以在窗体上监视按键.
    ''' form.KeyPreview = True
    ''' Dim ps As New ProjectSetting
    ''' '监视KeyDown事件
    ''' Dim IsKeyDown As Boolean = UserControlKeyPreview.ProcessKeyPreview(form, m, Sub(e)
    '''                                                                                 If ps.PreviewKeyDown <> String.Empty AndAlso ps.PreviewKeyDown = CInt(e.KeyCode) Then
    '''                                                                                     Select Case CInt(e.KeyCode)
    '''                                                                                         Case Keys.H
    '''                                                                                             MessageBox.Show("Keys=" + CStr(e.KeyCode))
    '''                                                                                     End Select
    '''                                                                                 End If
    ''' End Sub)
    '''    '连接到system.Windows.Forms.form类进行按键处理了,阻止到达各个输入控件
    ''' If IsKeyDown Then Exit Sub
    '''    '监视KeyUp事件,只有KeyDown事件不能阻止到达各个输入控件.
    ''' UserControlKeyPreview.ProcessKeyPreview(form, m, Nothing, Sub(e)
    '''                                                               If ps.PreviewKeyUp <> String.Empty AndAlso ps.PreviewKeyUp = CInt(e.KeyCode) Then
    '''                                                                   Select Case CInt(e.KeyCode)
    '''                                                                       Case Keys.Oemtilde
    '''                                                                           MessageBox.Show("Keys=" + CStr(e.KeyCode))
    '''                                                                   End Select
    '''                                                               End If
    ''' End Sub)
    ''' </summary>
    Public Module UserControlKeyPreview
        Private Const WM_KEYDOWN = &H100
        Private Const WM_KEYUP = &H101
        Private Const WM_CHAR = &H102
        Private Const WM_SYSCHAR = &H106
        Private Const WM_SYSKEYDOWN = &H104
        Private Const WM_SYSKEYUP = &H105
        Private Const WM_IME_CHAR = &H286

        Delegate Sub PreviewKeyCallback(e As KeyEventArgs)
        Public Function ProcessKeyPreview(ByVal c As Control, ByRef m As System.Windows.Forms.Message, ByVal keyDown As PreviewKeyCallback, ByVal keyUp As PreviewKeyCallback) As Boolean
            Dim e As System.Windows.Forms.KeyEventArgs = Nothing

            ' Character messages carry a character code, not a virtual key, so they get no
            ' callback and return False to let them pass through.
            If m.Msg <> WM_CHAR AndAlso m.Msg <> WM_SYSCHAR AndAlso m.Msg <> WM_IME_CHAR Then
                ' The wParam virtual-key code is combined with the modifier keys held right now,
                ' so Ctrl+S arrives as Keys.S Or Keys.Control.
                e = New KeyEventArgs(CType(CType(m.WParam, Int32) Or Control.ModifierKeys, Keys))
                ' The SYS variants cover keys pressed with Alt and F10, so both callbacks see
                ' those too.
                If m.Msg = WM_KEYDOWN OrElse m.Msg = WM_SYSKEYDOWN Then
                    If keyDown IsNot Nothing Then
                        keyDown(e)
                    End If
                ElseIf m.Msg = WM_KEYUP OrElse m.Msg = WM_SYSKEYUP Then
                    If keyUp IsNot Nothing Then
                        keyUp(e)
                    End If
                End If

                ' In KeyEventArgs, setting SuppressKeyPress also sets Handled, so a suppressed key
                ' always returns True.
                If e.SuppressKeyPress Then
                    ' Remove the corresponding WM_CHAR, WM_SYSCHAR or WM_IME_CHAR from the message 
                    ' queue so they won't be processed.
                    RemovePendingMessages(c, WM_CHAR, WM_CHAR)
                    ' All three character kinds are cleared because the callback cannot tell which
                    ' one the key will produce.
                    RemovePendingMessages(c, WM_SYSCHAR, WM_SYSCHAR)
                    RemovePendingMessages(c, WM_IME_CHAR, WM_IME_CHAR)
                End If
                ' True tells the caller to stop routing the key before it reaches the focused
                ' field.
                Return e.Handled
            Else
                Return False
            End If
        End Function

        Private Sub RemovePendingMessages(ByVal c As Control, ByVal msgMin As Int32, ByVal msgMax As Int32)
            ' The handle is read only while the control is alive.
            If (Not c.IsDisposed) Then
                Dim msg As New MSG
                Dim hWnd As IntPtr = c.Handle
                ' A remove flag of 1 takes each match off the queue, so the loop ends once no
                ' message of that type remains for this window.
                While PeekMessage(msg, New HandleRef(c, hWnd), msgMin, msgMax, 1)
                End While
            End If
        End Sub

        ''' <summary>
        ''' The fields must keep the native MSG order for PeekMessage to fill them.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> Private Structure MSG
            Public hwnd As IntPtr
            Public message As Int32
            Public wParam As IntPtr
            Public lParam As IntPtr
            Public time As Int32
            Public pt_x As Int32
            Public pt_y As Int32
        End Structure
        Private Declare Auto Function PeekMessage Lib "user32.dll" Alias "PeekMessage" (ByRef msg As MSG, ByVal hwnd As HandleRef, ByVal msgMin As Int32, ByVal msgMax As Int32, ByVal remove As Int32) As Boolean

    End Module
End Namespace
