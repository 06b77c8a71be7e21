''' <summary>
''' Runs Module1 against the simulated 81150 driver with console output captured, checking that Main
''' reports identity, an empty error query and a clean close, and that ReadInstruemtError drains
''' queued errors in order until code 0.
''' </summary>
Public Class Module1Tests
    Private Shared Function Run(Job As Action) As String
        Dim Output As New IO.StringWriter
        Console.SetOut(Output)
        ' Any console read gets end of input at once, so no test waits for typing.
        Console.SetIn(New IO.StringReader(""))
        Job()
        Return Output.ToString()
    End Function

    <Fact>
    Public Sub MainDrivesTheSimulatedSessionToTheEnd()
        Dim Text = Run(AddressOf Module1.Main)
        For Each Line In {"Identifier:", "Description:", "InstrumentModel:", "Serial#:", "ErrorQuery: 0, No error",
                          "Closing initialized driver...", "Done - Press Enter to Exit"}
            Assert.Contains(Line, Text)
        Next
        Assert.DoesNotContain("Exception Error", Text)
    End Sub

    <Fact>
    Public Sub ReadInstruemtErrorPrintsEveryQueuedErrorThenStopsAtZero()
        Dim Driver As New Agilent.Agilent81150.Interop.Agilent81150Class()
        Driver.Initialize("GPIB0::20::INSTR", False, False, "Simulate=true")
        Driver.Channels("Channel1").AM.InternalDepth = 120
        Driver.Channels("Channel2").AM.InternalDepth = -5
        Dim Refused = "ErrorQuery: -222, Data out of range" & vbLf
        ' Both depths were refused, giving two -222 entries before the terminating 0.
        Assert.Equal(vbLf & Refused & Refused & "ErrorQuery: 0, No error" & vbLf, Run(Sub() Module1.ReadInstruemtError(Driver)).Replace(vbCr, ""))
    End Sub
End Class
