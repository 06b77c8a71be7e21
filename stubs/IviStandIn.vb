' Stand-in for the IVI-COM interop assemblies and the Agilent 81150 IVI-COM driver, which can't be
' had here; the instrument is simulated in memory.
Namespace Global.Ivi.Driver.Interop
    Public Interface IIviDriver
        ReadOnly Property Utility As IIviDriverUtility
    End Interface

    Public Interface IIviDriverUtility
        Sub ErrorQuery(ByRef ErrorCode As Integer, ByRef ErrorMessage As String)
    End Interface
End Namespace

Namespace Global.Ivi.Fgen.Interop
    Public Enum IviFgenWaveformEnum
        IviFgenWaveformSine
    End Enum

    Public Enum IviFgenAMInternalWaveformEnum
        IviFgenAMInternalSquare
    End Enum
End Namespace

Namespace Global.Agilent.Agilent81150.Interop
    Public Class Agilent81150Class
        Implements IIviDriver, IIviDriverUtility

        ' The simulated instrument's error queue, oldest first.
        Private ReadOnly Errors As New Queue(Of (Integer, String))
        Public ReadOnly Property Channels As New Dictionary(Of String, Channel) From {
            {"Channel1", New Channel(Errors)}, {"Channel2", New Channel(Errors)}}

        Public ReadOnly Property Identity As New DriverIdentity
        Public ReadOnly Property System As New DriverSystem
        Public ReadOnly Property Initialized As Boolean
        Public ReadOnly Property Utility As IIviDriverUtility = Me Implements IIviDriver.Utility

        ''' <summary>
        ''' IdQuery and Reset are ignored here, and an option string without Simulate=true throws,
        ''' whereas the IVI-COM driver would open ResourceName on the instrument bus and could query
        ''' its identity and reset it.
        ''' </summary>
        Public Sub Initialize(ResourceName As String, IdQuery As Boolean, Reset As Boolean, OptionString As String)
            If Not OptionString.Replace(" ", "").Split(","c).Contains("Simulate=true", StringComparer.OrdinalIgnoreCase) Then
                Throw New InvalidOperationException("No instrument bus here to open " & ResourceName)
            End If
            _Initialized = True
        End Sub

        Public Sub Close()
            _Initialized = False
        End Sub

        Private Sub ErrorQuery(ByRef ErrorCode As Integer, ByRef ErrorMessage As String) Implements IIviDriverUtility.ErrorQuery
            Dim Entry = If(Errors.Count > 0, Errors.Dequeue(), (0, "No error"))
            ErrorCode = Entry.Item1
            ErrorMessage = Entry.Item2
        End Sub
    End Class

    ''' <summary>
    ''' These identity strings and the serial number are fixed in this stub rather than read from
    ''' the driver and instrument.
    ''' </summary>
    Public Class DriverIdentity
        Public ReadOnly Property Identifier As String = "Agilent81150"
        Public ReadOnly Property Revision As String = "1.0"
        Public ReadOnly Property Description As String = "Agilent 81150 IVI-COM driver stand-in"
        Public ReadOnly Property InstrumentModel As String = "81150A (simulated)"
        Public ReadOnly Property InstrumentFirmwareRevision As String = "1.0"
    End Class

    Public Class DriverSystem
        Public ReadOnly Property SerialNumber As String = "SIM00001"
    End Class

    Public Class Channel
        Public ReadOnly Property Output As New ChannelOutput
        Public ReadOnly Property StandardWaveform As New ChannelStandardWaveform
        Public ReadOnly Property AM As ChannelAM

        Friend Sub New(Errors As Queue(Of (Integer, String)))
            AM = New ChannelAM With {.Errors = Errors}
        End Sub
    End Class

    Public Class ChannelOutput
        Public Property Enabled As Boolean
        Public Property Impedance As Double
    End Class

    Public Class ChannelStandardWaveform
        Public Property Waveform As IviFgenWaveformEnum
        Public Property Frequency As Double
        Public Property Amplitude As Double
    End Class

    Public Class ChannelAM
        Friend Errors As Queue(Of (Integer, String))
        Private Depth As Double
        Public Property InternalWaveform As IviFgenAMInternalWaveformEnum
        Public Property InternalFrequency As Double
        Public Property Enabled As Boolean

        ' A depth outside 0 to 100 % is refused: the old value stays and the error is queued.
        Public Property InternalDepth As Double
            Get
                Return Depth
            End Get
            Set(Value As Double)
                If Value < 0 OrElse Value > 100 Then
                    Errors.Enqueue((-222, "Data out of range"))
                Else
                    Depth = Value
                End If
            End Set
        End Property
    End Class
End Namespace
