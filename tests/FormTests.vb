' Runs the real Form1 as the program does. All tests sit in this one class, so that xunit runs them
' one at a time: there is one device link.
Public Class FormTests

    ''' <summary>
    ''' Closes each message box that comes up, as a person clicking OK, and keeps its text.
    ''' </summary>
    Private Class BoxCloser
        Public ReadOnly Texts As New List(Of String)
        Private WithEvents Ticker As New Timer With {.Interval = 100}

        Public Sub New()
            Ticker.Start()
        End Sub

        Private Sub Ticker_Tick(sender As Object, e As EventArgs) Handles Ticker.Tick
            For Each f As Form In Application.OpenForms
                If f.GetType().Name = "MessageBoxForm" Then
                    Texts.Add(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                    f.Close()
                    Exit For
                End If
            Next
        End Sub
    End Class

    <Fact>
    Public Sub NoDeviceSaysNotConnectedAndCloses()
        Dim closer As New BoxCloser
        Dim form As New Form1

        form.Show()

        Assert.Equal({"BVCM-MIF-02_Easy: 接続されていません"}, closer.Texts)
        Assert.True(form.IsDisposed)
    End Sub

End Class
