' The host's part only: builds two themed windows from the library, puts the four controls on the
' first and runs it.
Module Program
    ''' <summary>
    ''' Both windows run on one UI thread. Application.Run pumps messages for Main and returns when
    ''' Main closes, while Other is shown modelessly from Main's Shown handler, so it appears only
    ''' once Main is on screen.
    ''' </summary>
    Sub Main()
        Dim Main As New BlackCapForm2 With {.Text = "NewForm", .ExtraText = "Example", .Size = New Size(360, 300)}
        Main.Controls.Add(New BcSwitch With {.Location = New Point(20, 50), .Size = New Size(101, 30)})
        Main.Controls.Add(New BcTrackBar With {.Location = New Point(20, 100), .Size = New Size(300, 30)})
        Main.Controls.Add(New BcRadioBox With {.Text = "One", .Location = New Point(20, 150), .Height = 20, .ForeColor = Color.White})
        Main.Controls.Add(New BcRadioBox With {.Text = "Two", .Location = New Point(150, 150), .Height = 20, .ForeColor = Color.White})
        Main.Controls.Add(New BcSeparator With {.Location = New Point(20, 200), .Size = New Size(300, 2)})
        Dim Other As New BlackCapForm With {.Text = "BlackCapForm", .StartPosition = FormStartPosition.Manual, .Location = New Point(400, 60)}
        AddHandler Main.Shown, Sub() Other.Show()
        ' Manual placement is set before Run shows Main, so this Location is kept and the two
        ' windows sit side by side.
        Main.StartPosition = FormStartPosition.Manual
        Main.Location = New Point(20, 60)
        Application.Run(Main)
    End Sub
End Module
