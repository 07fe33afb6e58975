Public Class Form1
    ''' <summary>
    ''' Passed ByVal to the methods, which overwrite only their parameter copies, so these fields
    ''' stay 0.
    ''' </summary>
    Dim tempf As Single
    Dim tempc As Single
    Public Sub cel_to_fahr(ByVal tempc As Single)
        ' Val reads the leading number, so "25C" gives 25 and text with no number gives 0.
        tempc = Val(InputBox("Enter the temperature in Celsius: "))
        Dim tempf As Single = tempc * 1.8 + 32
        MsgBox("The value of" & Str(tempc) & " degrees Celsius is equal to" & Str(tempf) & " degrees Fahrenheit.")
    End Sub
    Public Function fahr_to_cel(ByVal tempf As Single)
        ' Prompt for the temperature to be converted.
        tempf = Val(InputBox("Enter the temperature in Fahrenheit: "))
        ' Gets the converted temperature.
        Dim tempc As Single = (tempf - 32) / 1.8
        ' This value is returned after the message box closes.
        fahr_to_cel = tempc
        ' Displays the result.
        MsgBox("The value of" & Str(tempf) & " degrees Fahrenheit is equal to " & Str(tempc) & " degrees Celsius.")
    End Function


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        cel_to_fahr(tempc)
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' The returned value is discarded; the message box is the only output.
        fahr_to_cel(tempf)
    End Sub
End Class
