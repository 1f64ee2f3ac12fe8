' Stand-in for My.Computer.Keyboard's CtrlKeyDown and AltKeyDown (Visual Basic's run-time library).
' Under Mono both answer False while the keys are held, because Mono's Windows Forms knows the
' modifier keys only from key events that reach its own windows, and Mainmodule.Main reads them before
' the program has any. This asks the X server itself through libX11 which keys are down, and answers
' False when no display opens. It is compiled into AlvaVio by src/AlvaVio.vbproj.
Imports System.Runtime.InteropServices

Namespace My

    Partial Friend Class MyComputer
        Private ReadOnly keyboardState As New X11Keyboard

        Public Shadows ReadOnly Property Keyboard() As X11Keyboard
            Get
                Return keyboardState
            End Get
        End Property
    End Class

    Friend Class X11Keyboard
        Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
        Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal display As IntPtr) As Integer
        Private Declare Function XQueryKeymap Lib "libX11.so.6" (ByVal display As IntPtr, <MarshalAs(UnmanagedType.LPArray, SizeConst:=32)> ByVal keys As Byte()) As Integer
        Private Declare Function XKeysymToKeycode Lib "libX11.so.6" (ByVal display As IntPtr, ByVal keysym As IntPtr) As Byte

        ''' <summary>Control_L or Control_R is down.</summary>
        Public ReadOnly Property CtrlKeyDown() As Boolean
            Get
                Return AnyKeyDown(&HFFE3, &HFFE4)
            End Get
        End Property

        ''' <summary>Alt_L or Alt_R is down.</summary>
        Public ReadOnly Property AltKeyDown() As Boolean
            Get
                Return AnyKeyDown(&HFFE9, &HFFEA)
            End Get
        End Property

        Private Function AnyKeyDown(ByVal ParamArray keysyms() As Integer) As Boolean
            Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
            If display = IntPtr.Zero Then Return False
            Try
                Dim keys(31) As Byte
                XQueryKeymap(display, keys)
                For Each keysym As Integer In keysyms
                    Dim keycode As Integer = XKeysymToKeycode(display, New IntPtr(keysym))
                    If keycode <> 0 AndAlso (keys(keycode >> 3) And (1 << (keycode And 7))) <> 0 Then Return True
                Next
                Return False
            Finally
                XCloseDisplay(display)
            End Try
        End Function
    End Class

End Namespace
