Imports System.Console
Imports ASmsCtrl

Module Module1

    Sub Main()

        ' Declare variables
        Dim i, MessageParts As Integer

        ' GsmOut  : Used for logging of communication with the serial device
        ' PCMessage  : Used for binary encoding
        ' Constants  : Used for constants to determine message types, constants can be used without this object
        Dim o_GsmOut As GsmOut = New GsmOutClass
        ' Encode must run before any GetMessagePart call, since the parts and their count come
        ' from it; a return of zero leaves the send loop empty.
        Dim o_PCMessage As PictureMessage = New PictureMessageClass
        ' Read only for its message type values; nothing else is called on it.
        Dim o_Constants As Constants = New ConstantsClass

        ' Specify serial connection parameters
        o_GsmOut.Device = "COM1"
        o_GsmOut.DeviceSpeed = 115200

        ' Specify mobile phone number
        o_GsmOut.MessageRecipient = "+31612345678"

        ' Logfile
        o_GsmOut.LogFile = "C:\SMSLog.txt"

        ' Specify the picture file that you want to send
        o_PCMessage.BitmapFile = "c:\72x28.bmp"

        ' The GSM message can be encoded in different formates, the options are.....
        ' asBINARY_MESSAGE          ( compressed data )
        ' asPICTURE_MESSAGE         ( compressed bitmap )
        ' asRINGTONE_MESSAGE        ( compresses ringtone data ) 
        ' asRINGTONE_MESSAGETEXT    ( convert an ascii tuneformat into binary )
        '                             NOTE:This option is used when you make a call to the SetFromText method
        o_PCMessage.PictureType = o_Constants.asPICTURE_MESSAGE

        ' Encode the message.
        ' This method has to be called to check whether the message can be encoded in
        ' the specified format or not. If this method returns a value of zero, then it failed
        ' and you should not attempt to send the message to the mobile phone.
        ' It succeeded if this method return a value larger than 0. The return value specifies
        ' the number of message parts the message will be split into
        MessageParts = o_PCMessage.Encode()

        ' Send parts of the message, depending on the return value of the Encode method
        For i = 0 To MessageParts - 1

            ' Transfer the encoded message to the GsmOut object
            o_GsmOut.MessageData = o_PCMessage.GetMessagePart(i)
            ' Set on every pass before Send, so each part goes out as binary data with a user data
            ' header rather than as plain text.
            o_GsmOut.MessageType = o_Constants.asMESSAGETYPE_DATA_UDH

            ' Send the message
            o_GsmOut.Send()
            If o_GsmOut.LastError <> 0 Then Exit For

        Next i

        ' Every method in the procotolbuffer has an LastError property it should be checked
        ' if this value is "0" this means that the command was succesful, else it failed.
        ' You can use the GetErrorDescription if you need more information of the error code
        ' returned.
        If (o_GsmOut.LastError = 0 And MessageParts > 0) Then

            ' Message was delivered successfully
            WriteLine("")
            WriteLine("Your message was delivered successfully")
            WriteLine("")

        Else

            ' Message delivery failed
            WriteLine("")
            ' The same LastError value is passed to GetErrorDescription, so the printed text
            ' matches the numeric code shown beside it.
            WriteLine("Sending message failed, Error code = {0} ( {1} )", o_GsmOut.LastError.ToString, o_GsmOut.GetErrorDescription(o_GsmOut.LastError))
            WriteLine("")

        End If

    End Sub

End Module
