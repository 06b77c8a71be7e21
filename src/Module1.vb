' Drives an Agilent 81150 function generator through its IVI-COM driver in simulation mode. Main
' reads driver identity, opens a session, and configures Channel1 for a 5000 Hz sine with
' square-wave AM at 200 Hz and 80% depth. It then drains the instrument error queue through
' ReadInstruemtError and closes the session if one was opened.
Imports Ivi.Driver.Interop
Imports Ivi.Fgen.Interop
Imports Ivi.Visa.Interop
Imports Agilent.Agilent81150.Interop


Module Module1
    Sub Main()
        ' Created outside Try so the Initialized check after the Try can still reach it when a
        ' step throws.
        Dim driver As New Agilent.Agilent81150.Interop.Agilent81150Class()
        Try

            'Access IVI-COM Identity interface properties

            Console.Write("Identifier:  " & driver.Identity.Identifier)
            Console.WriteLine("  Revision: " & driver.Identity.Revision)
            Console.WriteLine("Description: " & driver.Identity.Description)

            ' Initialize the driver.

            driver.Initialize("GPIB0::20::INSTR", False, False, "QueryInstrStatus=true, Simulate=true")

            ' Get instrument information
            Console.Write("InstrumentModel: " & driver.Identity.InstrumentModel)
            ' Instrument model, firmware and serial number come from the session, so they are read
            ' only after Initialize.
            Console.Write("  FirmwareRevision: " & driver.Identity.InstrumentFirmwareRevision)
            Console.WriteLine("  Serial#: " & driver.System.SerialNumber)

            'This is the code sequence to set the signal generator's output

            driver.Channels("Channel1").Output.Enabled = True
            driver.Channels("Channel1").Output.Impedance = 50
            driver.Channels("Channel1").StandardWaveform.Waveform = Ivi.Fgen.Interop.IviFgenWaveformEnum.IviFgenWaveformSine
            driver.Channels("Channel1").StandardWaveform.Frequency = 5000
            driver.Channels("Channel1").StandardWaveform.Amplitude = 5

            'AM Settings
            driver.Channels("Channel1").AM.InternalWaveform = Ivi.Fgen.Interop.IviFgenAMInternalWaveformEnum.IviFgenAMInternalSquare
            driver.Channels("Channel1").AM.InternalFrequency = 200
            driver.Channels("Channel1").AM.InternalDepth = 80
            ' AM is enabled only after its waveform, frequency and depth are set.
            driver.Channels("Channel1").AM.Enabled = True
            'RF Output on
            driver.Channels("Channel1").Output.Enabled = True


            'Get Data from instrument
            ReadInstruemtError(driver)

        Catch ex As Exception
            ' Any failing step skips the rest of the configuration, but the close below still
            ' runs.
            Console.WriteLine()
            Console.WriteLine("Exception Error:")
            Console.WriteLine("  " & ex.Message)
        End Try

        ' Close the instrument session
        If driver.Initialized Then
            Console.WriteLine()
            Console.WriteLine("Closing initialized driver...")
            driver.Close()
        End If


        Console.WriteLine()
        Console.Write("Done - Press Enter to Exit ")
        Console.ReadLine()

    End Sub

    Sub ReadInstruemtError(ByVal AgilentIo As IIviDriver)
        Dim errNum As Object
        Dim errStr As Object
        ' The 999 seed makes the loop query at least once. The loop ends only when ErrorQuery
        ' writes 0 back into errNum, so each queued error prints in turn.
        errNum = 999
        errStr = Nothing
        Console.WriteLine()
        While (errNum <> 0)
            AgilentIo.Utility.ErrorQuery(errNum, errStr)
            Console.WriteLine("ErrorQuery: {0}, {1}", errNum, errStr)
        End While
    End Sub

End Module
