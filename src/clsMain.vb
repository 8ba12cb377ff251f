''' <summary>
''' Entry point: passes only the first command-line argument (or an empty string) to Form1.GetArgs,
''' then runs the form.
''' </summary>
Public Class clsMain

    Shared Sub Main(ByVal args As String())
        Dim arg As String
        If args.Length > 0 Then
            arg = args(0)
        Else
            arg = ""
        End If

        Dim f1 As New Form1
        f1.GetArgs(arg)
        f1.Show()
        Application.Run(f1)
    End Sub

End Class
