''' <summary>
''' Tests a Windows Forms temperature converter by running its forms on their own STA thread and
''' answering its dialogs automatically. RunAnswering hosts the action and polls the open forms with
''' a timer. Dialogs builds the callback that types a reply into input boxes and records message box
''' text. Click joins the two to press a named button on a new Form1 and return the recorded
''' messages, which the tests compare with the expected conversions.
''' </summary>
Public Class ConverterTests
    ' Runs act on a UI thread of its own while a timer hands every open form to answer;
    ' fails when act throws or has not ended within 30 seconds.
    Private Shared Sub RunAnswering(act As Action, answer As Action(Of Form))
        Dim failure As Exception = Nothing
        Dim ui As New Thread(Sub()
                                 Using timer As New Windows.Forms.Timer With {.Interval = 100}
                                     ' A Windows Forms timer ticks only while this thread pumps
                                     ' messages, so forms get answered while a modal dialog's
                                     ' message loop is running inside act.
                                     AddHandler timer.Tick, Sub() Application.OpenForms.Cast(Of Form).ToList().ForEach(answer)
                                     timer.Start()
                                     Try
                                         act()
                                     Catch ex As Exception
                                         failure = ex
                                     End Try
                                 End Using
                             End Sub) With {.IsBackground = True}
        ' Windows Forms windows and dialogs need a single-threaded apartment.
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ' Making the thread a background thread lets the test process exit even when this join
        ' times out on a hung dialog.
        Assert.True(ui.Join(30000), "a window was left open")
        ' Rethrowing on the test thread lets xUnit report an exception raised on the UI thread.
        If failure IsNot Nothing Then Throw failure
    End Sub

    ' Types reply into the InputBox and keeps the text of each message box in shown.
    Private Shared Function Dialogs(reply As String, shown As List(Of String)) As Action(Of Form)
        Return Sub(f)
                   ' A form with a private msgbox_text field is treated as a message box; any
                   ' other form with an AcceptButton is treated as an input box, and Single throws
                   ' unless it has exactly one TextBox.
                   Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                   If text IsNot Nothing Then
                       shown.Add(text.GetValue(f))
                       f.Close()
                   ElseIf f.AcceptButton IsNot Nothing Then
                       f.Controls.OfType(Of TextBox).Single().Text = reply
                       f.AcceptButton.PerformClick()
                   End If
               End Sub
    End Function

    Private Shared Function Click(button As String, reply As String) As List(Of String)
        Dim shown As New List(Of String)
        RunAnswering(Sub()
                         Using form As New Form1
                             form.Show()
                             CType(form.Controls(button), Button).PerformClick()
                         End Using
                     End Sub, Dialogs(reply, shown))
        Return shown
    End Function

    <Fact>
    Public Sub StartShowsForm1WithBothButtonsAndEndsWhenItCloses()
        Dim shown As New List(Of String)
        ' Invoke takes the entry point's arguments as an array, so the empty string array is
        ' wrapped as its single argument.
        RunAnswering(Sub() GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, {New String() {}}),
                     Sub(f)
                         shown.Add(f.GetType().Name)
                         shown.AddRange(f.Controls.Cast(Of Control).Select(Function(c) c.Text).OrderBy(Function(t) t))
                         f.Close()
                     End Sub)
        Assert.Equal({"Form1", "Cel_To_Fahr", "Fahr_To_Cel"}, shown)
    End Sub

    <Fact>
    Public Sub CelToFahrShowsFahrenheit()
        Assert.Equal({"The value of 25 degrees Celsius is equal to 77 degrees Fahrenheit."}, Click("Button1", "25"))
        ' An empty reply is expected to convert as 0, which gives 32.
        Assert.Equal({"The value of 0 degrees Celsius is equal to 32 degrees Fahrenheit."}, Click("Button1", ""))
    End Sub

    <Fact>
    Public Sub FahrToCelShowsAndReturnsCelsius()
        Assert.Equal({"The value of 212 degrees Fahrenheit is equal to  100 degrees Celsius."}, Click("Button2", "212"))
        Dim returned As Single
        ' The dialog is answered with 212, and the assertion expects 100, which is (212 − 32) × 5
        ' / 9.
        RunAnswering(Sub() returned = New Form1().fahr_to_cel(0), Dialogs("212", New List(Of String)))
        Assert.Equal(100.0F, returned)
    End Sub
End Class
