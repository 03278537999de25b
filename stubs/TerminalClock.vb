' Stands in for the device's clock behind VB's Today/TimeOfDay (their setters throw
' PlatformNotSupportedException under Mono). It keeps the terminal's time as an offset from this
' machine's clock for the run and never touches this machine's clock. Being a module of the
' program's root namespace App.Enums, its members win over Microsoft.VisualBasic's there.

Namespace App.Enums

    Public Module TerminalClock

        Private _offsetTicks As Long = 0

        ''' <summary>The terminal's current date and time.</summary>
        Public ReadOnly Property Now As DateTime
            Get
                Return DateTime.Now.AddTicks(Threading.Interlocked.Read(_offsetTicks))
            End Get
        End Property

        ''' <summary>The terminal's date; setting it keeps the time of day.</summary>
        Public Property Today As DateTime
            Get
                Return Now.Date
            End Get
            Set(ByVal value As DateTime)
                SetTerminalTime(value.Date + Now.TimeOfDay)
            End Set
        End Property

        ''' <summary>The terminal's time of day (on 0001-01-01); setting it keeps the date.</summary>
        Public Property TimeOfDay As DateTime
            Get
                Return DateTime.MinValue + Now.TimeOfDay
            End Get
            Set(ByVal value As DateTime)
                SetTerminalTime(Now.Date + value.TimeOfDay)
            End Set
        End Property

        Private Sub SetTerminalTime(ByVal terminalTime As DateTime)
            Threading.Interlocked.Exchange(_offsetTicks, (terminalTime - DateTime.Now).Ticks)
        End Sub

    End Module

End Namespace
