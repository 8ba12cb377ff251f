Public Class clsMain

    ''' <summary>
    ''' Only the first argument is used. With none, an empty string is passed.
    ''' </summary>
    Shared Sub Main(ByVal args As String())
        Dim strTemp As String
        If args.Length > 0 Then
            strTemp = args(0)
        Else
            strTemp = ""
        End If

        Dim f1 As New Form1
        f1.GetArgs(strTemp)
        f1.Show()
        Application.Run(f1)
    End Sub

End Class
