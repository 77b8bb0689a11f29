' Stand-in for the RF4CE dongle and its remote control, on the other end of the serial link. It
' prints each byte that the form sends, and sends each line typed on standard input: a whole
' number from 0 to 255 as that one byte, other text as its characters. The person at it plays
' dongle and remote; it has no logic of its own.
Module Dongle

    Sub Main(ByVal args As String())
        Dim port As New IO.Ports.SerialPort(args(0), 115200)
        port.Open()
        Dim reader As New Threading.Thread(
            Sub()
                ' -1 is the end of the link, when the form's end of the pty pair is gone.
                Dim code As Integer = port.ReadByte()
                While code <> -1
                    Console.WriteLine("<- {0} {1}", ChrW(code), code)
                    code = port.ReadByte()
                End While
            End Sub)
        reader.IsBackground = True
        reader.Start()

        Dim line As String = Console.ReadLine()
        While line IsNot Nothing
            For Each token As String In line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim code As Integer
                If Integer.TryParse(token, code) AndAlso code >= 0 AndAlso code <= 255 Then
                    port.Write(New Byte() {CByte(code)}, 0, 1)
                Else
                    port.Write(token)
                End If
            Next
            line = Console.ReadLine()
        End While
        port.Close()
    End Sub

End Module
