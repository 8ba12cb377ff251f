Namespace LBAHelper

    ''' <summary>
    ''' Calls into the device's kernel, coredll.dll.
    ''' </summary>
    Public Class Oop
        ''' <summary>
        ''' Control code that ResetPocketPC passes to KernelIoControl; the tests expect the reset
        ''' logged as 0x101003C.
        ''' </summary>
        Private Const IOCTL_HAL_REBOOT As Integer = &H101003C

        ''' <summary>
        ''' Bound straight into coredll.dll; ByRef lpBytesReturned receives the byte count the
        ''' kernel writes back.
        ''' </summary>
        Private Declare Function KernelIoControl Lib "coredll.dll" (ByVal dwIoControlCode As Integer, _
            ByVal lpInBuf As IntPtr, ByVal nInBufSize As Integer, ByVal lpOutBuf As IntPtr, _
            ByVal nOutBufSize As Integer, ByRef lpBytesReturned As Integer) As Boolean

        Public Shared Sub ResetPocketPC()
            Dim BytesReturned As Integer
            ' Neither buffer is needed, so both are IntPtr.Zero with size 0; the Boolean result
            ' and BytesReturned go unchecked.
            KernelIoControl(IOCTL_HAL_REBOOT, IntPtr.Zero, 0, IntPtr.Zero, 0, BytesReturned)
        End Sub
    End Class

End Namespace
