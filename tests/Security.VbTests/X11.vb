''' <summary>The libX11 calls the tests make on the display xvfb-run gives them.</summary>
Friend Module X11
    Friend Declare Function XOpenDisplay Lib "libX11.so.6" (name As IntPtr) As IntPtr
    Friend Declare Function XDefaultRootWindow Lib "libX11.so.6" (display As IntPtr) As IntPtr
    Friend Declare Function XQueryTree Lib "libX11.so.6" (display As IntPtr, w As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef count As Integer) As Integer
    Friend Declare Function XFetchName Lib "libX11.so.6" (display As IntPtr, w As IntPtr, ByRef name As IntPtr) As Integer
    Friend Declare Function XFree Lib "libX11.so.6" (data As IntPtr) As Integer
    Friend Declare Function XInternAtom Lib "libX11.so.6" (display As IntPtr, name As String, onlyIfExists As Boolean) As IntPtr
    Friend Declare Function XChangeProperty Lib "libX11.so.6" (display As IntPtr, w As IntPtr, prop As IntPtr, type As IntPtr, format As Integer, mode As Integer, ByRef data As IntPtr, count As Integer) As Integer
    Friend Declare Function XCloseDisplay Lib "libX11.so.6" (display As IntPtr) As Integer
End Module
