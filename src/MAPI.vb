Imports System.Runtime.InteropServices

Namespace Global.WTErrorReporting.SendFileTo

    ''' <summary>
    ''' Hands a message with attached files to the mail client through Simple MAPI, which shows
    ''' its compose window for the user to finish.
    ''' </summary>
    Public Class MAPI

        ''' <summary>
        ''' Simple MAPI flags: MAPI_LOGON_UI lets the mail client prompt for a logon when needed,
        ''' and MAPI_DIALOG shows the compose window instead of sending directly.
        ''' </summary>
        Private Const MAPI_LOGON_UI As Integer = &H1
        Private Const MAPI_DIALOG As Integer = &H8

        ''' <summary>
        ''' Paths accumulate across calls and nothing here removes them, so every later
        ''' SendMailPopup attaches every path added so far.
        ''' </summary>
        Private mAttachments As New List(Of String)

        <DllImport("MAPI32.DLL", CharSet:=CharSet.Ansi)> _
        Private Shared Function MAPISendMail(ByVal vSession As IntPtr, ByVal vHwnd As IntPtr, ByVal vMessage As MapiMessage, ByVal vFlags As Integer, ByVal vReserved As Integer) As Integer
        End Function

        Public Sub AddAttachment(ByVal vPath As String)
            mAttachments.Add(vPath)
        End Sub

        ''' <summary>
        ''' Returns MAPISendMail's result code; 0 is success.
        ''' </summary>
        Public Function SendMailPopup(ByVal vSubject As String, ByVal vBody As String) As Integer
            Dim msg As New MapiMessage
            ' The attachments go into one unmanaged block of fileCount structures laid end to end,
            ' with entry i at files + i * size; for three attachments, the third sits at files + 2
            ' * size.
            Dim size As Integer = Marshal.SizeOf(GetType(MapiFileDesc))
            Dim i As Integer

            msg.subject = vSubject
            msg.noteText = vBody
            msg.fileCount = mAttachments.Count
            msg.files = Marshal.AllocHGlobal(size * mAttachments.Count)
            Try
                For i = 0 To mAttachments.Count - 1
                    Dim fd As New MapiFileDesc
                    ' A position of -1 tells MAPI not to place the attachment inside the body
                    ' text.
                    fd.position = -1
                    fd.path = mAttachments(i)
                    fd.name = IO.Path.GetFileName(mAttachments(i))
                    ' fDeleteOld is False because the block is freshly allocated and holds no
                    ' earlier structures to free.
                    Marshal.StructureToPtr(fd, msg.files + i * size, False)
                Next
                ' A zero session makes MAPI use a temporary one, and a zero window leaves the
                ' compose dialog without a parent; msg is a sequential class, so it is passed as a
                ' pointer.
                Return MAPISendMail(IntPtr.Zero, IntPtr.Zero, msg, MAPI_LOGON_UI Or MAPI_DIALOG, 0)
            Finally
                ' DestroyStructure frees the ANSI strings that StructureToPtr allocated for path
                ' and name, and the block itself is freed afterwards, whether the send returned or
                ' threw.
                For i = 0 To mAttachments.Count - 1
                    Marshal.DestroyStructure(msg.files + i * size, GetType(MapiFileDesc))
                Next
                Marshal.FreeHGlobal(msg.files)
            End Try
        End Function

        ''' <summary>
        ''' Field order and types follow the Simple MAPI MapiMessage layout; the unused fields stay
        ''' zero or Nothing.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
        Private Class MapiMessage
            Public reserved As Integer
            Public subject As String
            Public noteText As String
            Public messageType As String
            Public dateReceived As String
            Public conversationID As String
            Public flags As Integer
            Public originator As IntPtr
            Public recipCount As Integer
            Public recips As IntPtr
            Public fileCount As Integer
            Public files As IntPtr
        End Class

        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
        Private Class MapiFileDesc
            Public reserved As Integer
            Public flags As Integer
            Public position As Integer
            Public path As String
            Public name As String
            Public fileType As IntPtr
        End Class

    End Class

End Namespace
