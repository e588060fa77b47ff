/* Stand-in for MAPI32.DLL, the mail client's Simple MAPI library, which this machine lacks.
   MAPISendMail prints the message that the compose window would show and reports success.
   The structures follow the layout that src/MAPI.vb marshals (ULONG fields as 32 bits). */
#include <stdint.h>
#include <stdio.h>

typedef struct {
    uint32_t reserved, flags, position;
    const char *path, *name;
    void *fileType;
} MapiFileDesc;

typedef struct {
    uint32_t reserved;
    const char *subject, *noteText, *messageType, *dateReceived, *conversationID;
    uint32_t flags;
    void *originator;
    uint32_t recipCount;
    void *recips;
    uint32_t fileCount;
    MapiFileDesc *files;
} MapiMessage;

uint32_t MAPISendMail(void *session, void *hwnd, MapiMessage *message, uint32_t flags, uint32_t reserved)
{
    printf("Subject: %s\n%s\n", message->subject, message->noteText);
    for (uint32_t i = 0; i < message->fileCount; i++)
        printf("Attachment: %s\n", message->files[i].path);
    fflush(stdout);
    return 0;
}
