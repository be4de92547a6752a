' Stand-in for the train controller, a device that is not here. It works on standard input and
' output, put behind ./COM4 by socat: each 102-byte frame from Form1 (85, 170, six trains of
' nine bytes, sum of bytes 2 to 100 at 101) is answered with one 100-byte report (train i at
' 10*i, sum of bytes 0 to 98 at 99). A frame with a wrong sum is dropped. Moves go to stderr,
' and "ready" once it reads its input.
Module Program

    ' A section takes this much speed added up over frames: about two seconds at 127.
    Const SECTION_LENGTH As Integer = 1270

    ' Per train: 0 speed, 1 current, 2 previous, 3 next, 4 next-next, 5 block change, 6 point.
    Dim trains(5, 6) As Integer
    Dim distance(5) As Integer

    Sub Main()
        Dim input = Console.OpenStandardInput()
        Dim output = Console.OpenStandardOutput()
        Dim frame(101) As Byte
        Console.Error.WriteLine("ready")
        Do
            ' Find the 85, 170 start, then take the rest of the frame.
            If ReadByte(input) <> 85 Then Continue Do
            frame(1) = ReadByte(input)
            If frame(1) <> 170 Then Continue Do
            For i As Integer = 2 To 101
                frame(i) = ReadByte(input)
            Next
            Dim sum As Integer = 0
            For i As Integer = 2 To 100
                sum += frame(i)
            Next
            If sum Mod 256 <> frame(101) Then
                Console.Error.WriteLine("frame dropped: bad sum")
                Continue Do
            End If
            Take(frame)
            Move()
            Dim report = Build()
            output.Write(report, 0, report.Length)
            output.Flush()
        Loop
    End Sub

    Function ReadByte(input As IO.Stream) As Byte
        Dim b = input.ReadByte()
        If b < 0 Then End
        Return b
    End Function

    ''' <summary>
    ''' The header is a mask of the fields to take: 1 current, 2 previous, 4 next, 16 next-next,
    ''' 8 speed. Taking next-next ends a block change.
    ''' </summary>
    Sub Take(frame As Byte())
        For t As Integer = 0 To 5
            Dim b = 2 + 9 * t
            Dim header = frame(b)
            If (header And 8) <> 0 Then trains(t, 0) = frame(b + 1)
            If (header And 1) <> 0 Then trains(t, 1) = frame(b + 2)
            If (header And 2) <> 0 Then trains(t, 2) = frame(b + 3)
            If (header And 4) <> 0 Then trains(t, 3) = frame(b + 4)
            If (header And 16) <> 0 Then
                trains(t, 4) = frame(b + 5)
                trains(t, 5) = 0
            End If
            trains(t, 6) = frame(b + 7)
        Next
    End Sub

    ''' <summary>
    ''' A train moves one section once its speed has added up to a section's length: previous
    ''' takes current, current takes next, next takes next-next, and block change reads 128 until
    ''' a frame brings the new next-next.
    ''' </summary>
    Sub Move()
        For t As Integer = 0 To 5
            If trains(t, 5) <> 0 Then Continue For
            distance(t) += trains(t, 0)
            If distance(t) < SECTION_LENGTH Then Continue For
            distance(t) -= SECTION_LENGTH
            trains(t, 2) = trains(t, 1)
            trains(t, 1) = trains(t, 3)
            trains(t, 3) = trains(t, 4)
            trains(t, 5) = 128
            Console.Error.WriteLine("train {0}: {1:X2} -> {2:X2}", t, trains(t, 2), trains(t, 1))
        Next
    End Sub

    Function Build() As Byte()
        Dim report(99) As Byte
        For t As Integer = 0 To 5
            report(10 * t) = trains(t, 0)
            For f As Integer = 1 To 4
                report(10 * t + 3 + f) = trains(t, f)
            Next
            report(10 * t + 8) = trains(t, 5)
            report(10 * t + 9) = trains(t, 6)
        Next
        Dim sum As Integer = 0
        For i As Integer = 0 To 98
            sum += report(i)
        Next
        report(99) = sum Mod 256
        Return report
    End Function

End Module
