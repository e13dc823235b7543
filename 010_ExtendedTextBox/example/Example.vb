' A form with one ExtTextBox for each input type: type into them to see what each one lets in.
Module Example
    Sub Main()
        Dim f As New Form With {.Text = "ExtTextBox", .Width = 380}
        Dim y As Integer = 12
        For Each t As ExtTextBox.enmInputType In [Enum].GetValues(GetType(ExtTextBox.enmInputType))
            f.Controls.Add(New Label With {.Text = t.ToString(), .Left = 12, .Top = y + 3, .Width = 130})
            f.Controls.Add(New ExtTextBox With {.InputType = t, .OnAcceptMinus = True, .Left = 150, .Top = y, .Width = 190,
                                                .OnFocusColor = Color.LightYellow, .OnLeaveColor = Color.White})
            y += 30
        Next
        f.Height = y + 50
        Application.Run(f)
    End Sub
End Module
