' Stand-in for the outside GSM library that Module1 imports, which can't be had here: only the members it calls.

Public Class Constants
    Public Const asPICTURE_MESSAGE = 1, asMESSAGETYPE_DATA_UDH = 2
End Class

Public Class ConstantsClass : Inherits Constants : End Class

Public Class PictureMessage
    Public BitmapFile As String, PictureType As Integer
    Private Parts As List(Of String)

    Public Function Encode() As Integer
        Dim b = If(IO.File.Exists(BitmapFile), IO.File.ReadAllBytes(BitmapFile), {})
        If b.Length < 62 OrElse b(0) <> 66 OrElse b(1) <> 77 OrElse b(28) <> 1 Then Return 0
        Dim w = BitConverter.ToInt32(b, 18), h = BitConverter.ToInt32(b, 22)
        If w < 1 OrElse w > 255 OrElse h < 1 OrElse h > 255 Then Return 0
        Dim stride = ((w + 31) \ 32) * 4, start = BitConverter.ToInt32(b, 10), message As New List(Of Byte) From {&H30, 2, 0, 0, 0, w, h, 1}
        ' BMP rows go bottom up; the picture top down, 8 pixels a byte, 1 for black
        For n = 0 To w * h - 1
            Dim x = n Mod w, v = b(start + (h - 1 - n \ w) * stride + x \ 8) >> (7 - x Mod 8) And 1
            If n Mod 8 = 0 Then message.Add(0)
            If (BitConverter.ToInt32(b, 14 + b(14) + v * 4) And &HFFFFFF) = 0 Then message(message.Count - 1) += CByte(128 >> n Mod 8)
        Next
        message(2) = (message.Count - 4) \ 256
        message(3) = (message.Count - 4) Mod 256
        Dim ref = New Random().Next(256), chunks = message.Chunk(128).ToArray()
        Parts = chunks.Select(Function(c, i) String.Format("0B0504158A00000003{0:X2}{1:X2}{2:X2}", ref, chunks.Length, i + 1) & Convert.ToHexString(c)).ToList()
        Return Parts.Count
    End Function

    Public Function GetMessagePart(index As Integer) As String
        Return Parts(index)
    End Function
End Class

Public Class PictureMessageClass : Inherits PictureMessage : End Class

Public Class GsmOut
    Public Device, MessageRecipient, LogFile, MessageData As String, DeviceSpeed, MessageType, LastError As Integer

    Public Sub Send()
        Dim digits = MessageRecipient.TrimStart("+"c)
        Dim number = Text.RegularExpressions.Regex.Replace(digits & If(digits.Length Mod 2 = 1, "F", ""), "(.)(.)", "$2$1")
        Dim pdu = String.Format("004100{0:X2}91{1}0004{2:X2}{3}", digits.Length, number, MessageData.Length \ 2, MessageData)
        Dim port As New IO.Ports.SerialPort(Device, DeviceSpeed) With {.ReadTimeout = 3000}
        LastError = 0
        Try
            port.Open()
        Catch
            LastError = 1
            Return
        End Try
        If Ask(port, "AT+CMGF=0" & vbCr, "OK") AndAlso Ask(port, "AT+CMGS=" & (pdu.Length \ 2 - 1) & vbCr, "> ") Then Ask(port, pdu & Chr(26), "OK")
        port.Close()
    End Sub

    Private Function Ask(port As IO.Ports.SerialPort, command As String, answer As String) As Boolean
        Dim reply = ""
        port.Write(command)
        Try
            Do Until reply.Contains(answer) OrElse reply.Contains("ERROR")
                reply &= ChrW(port.ReadChar())
            Loop
            If reply.Contains("ERROR") Then LastError = 3
        Catch
            LastError = 2
        End Try
        IO.File.AppendAllText(LogFile, command.Trim() & vbCrLf & reply.Trim() & vbCrLf)
        Return LastError = 0
    End Function

    Public Function GetErrorDescription(code As Integer) As String
        Return Choose(code, "Device can't be opened", "No answer", "Modem answered ERROR")
    End Function
End Class

Public Class GsmOutClass : Inherits GsmOut : End Class
