''' <summary>
''' Writes the lines of the info window, StartingForm.TextBoxBootloadInfo. It touches the form, so
''' it must run on the UI thread.
''' </summary>
Public Module InfoBox

    '
    'Append one line to the info window. A message line starts with the time, a separator line doesn't
    Public Sub WriteInfoText(ByVal Text As String, ByVal ShowTime As Boolean)
        If ShowTime Then
            Text = DateTime.Now.ToString("HH:mm:ss") + "  " + Text
        End If
        StartingForm.TextBoxBootloadInfo.AppendText(Text + vbCrLf)
    End Sub
End Module
