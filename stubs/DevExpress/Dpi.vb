' Stand-in: the .NET 4.7 DPI members that Mono's Windows Forms lacks (DpiChangedEventArgs, Control.DeviceDpi).
Imports System.Runtime.CompilerServices

Namespace System.Windows.Forms
    Public Class DpiChangedEventArgs
        Inherits CancelEventArgs
        Public ReadOnly Property DeviceDpiOld As Integer
        Public ReadOnly Property DeviceDpiNew As Integer
        Public ReadOnly Property SuggestedRectangle As Rectangle
        Public Sub New(oldDpi As Integer, newDpi As Integer, suggested As Rectangle)
            DeviceDpiOld = oldDpi : DeviceDpiNew = newDpi : SuggestedRectangle = suggested
        End Sub
    End Class

    Public Module DpiExtensions
        ''' <summary>The DPI of the screen, as the .NET 4.7 Control.DeviceDpi gives it.</summary>
        <Extension>
        Public Function DeviceDpi(control As Control) As Integer
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return CInt(Math.Round(g.DpiX))
            End Using
        End Function
    End Module
End Namespace
