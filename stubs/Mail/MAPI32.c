/* Stand-in for the Simple MAPI system library MAPI32.DLL (outside code), built by MailClient.vbproj
   into bin/libMAPI32.so, where Mono finds it for DllImport("MAPI32.dll"). Like the Windows library,
   which hands each call to the default mail client, it hands each message of MAPISendMail to the
   mail client stand-in beside it (MailClient.exe, class MailClient.SimpleMapi, method SendMail),
   called in the running Mono runtime through its embedding interface. Sessions are numbers handed
   out by MAPILogon and closed by MAPILogoff. The structures and numbers are those of the Simple
   MAPI interface (ULONG is 32 bits, as on Windows). */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <libgen.h>

typedef uint32_t ULONG;
typedef uintptr_t LHANDLE;

typedef struct {
    ULONG ulReserved;
    ULONG ulRecipClass;
    char *lpszName;
    char *lpszAddress;
    ULONG ulEIDSize;
    void *lpEntryID;
} MapiRecipDesc;

typedef struct {
    ULONG ulReserved;
    ULONG flFlags;
    ULONG nPosition;
    char *lpszPathName;
    char *lpszFileName;
    void *lpFileType;
} MapiFileDesc;

typedef struct {
    ULONG ulReserved;
    char *lpszSubject;
    char *lpszNoteText;
    char *lpszMessageType;
    char *lpszDateReceived;
    char *lpszConversationID;
    ULONG flFlags;
    MapiRecipDesc *lpOriginator;
    ULONG nRecipCount;
    MapiRecipDesc *lpRecips;
    ULONG nFileCount;
    MapiFileDesc *lpFiles;
} MapiMessage;

#define SUCCESS_SUCCESS 0
#define MAPI_E_FAILURE 2
#define MAPI_E_INSUFFICIENT_MEMORY 5
#define MAPI_E_TOO_MANY_SESSIONS 8
#define MAPI_E_INVALID_MESSAGE 17
#define MAPI_E_INVALID_SESSION 19

#define MAX_SESSIONS 64
static int open_sessions[MAX_SESSIONS];

static int session_is_open(LHANDLE session)
{
    return session >= 1 && session <= MAX_SESSIONS && open_sessions[session - 1];
}

ULONG MAPILogon(uintptr_t ulUIParam, char *lpszProfileName, char *lpszPassword, ULONG flFlags,
                ULONG ulReserved, LHANDLE *lplhSession)
{
    for (int i = 0; i < MAX_SESSIONS; i++)
        if (!open_sessions[i]) {
            open_sessions[i] = 1;
            *lplhSession = (LHANDLE)(i + 1);
            return SUCCESS_SUCCESS;
        }
    return MAPI_E_TOO_MANY_SESSIONS;
}

ULONG MAPILogoff(LHANDLE lhSession, uintptr_t ulUIParam, ULONG flFlags, ULONG ulReserved)
{
    if (!session_is_open(lhSession)) return MAPI_E_INVALID_SESSION;
    open_sessions[lhSession - 1] = 0;
    return SUCCESS_SUCCESS;
}

/* Growing text buffer for the recipient and file lines handed to the mail client. */
typedef struct { char *text; size_t length, size; } Buffer;

static int append(Buffer *b, const char *s)
{
    size_t n = strlen(s ? s : "");
    if (b->length + n + 1 > b->size) {
        size_t size = (b->size + n + 1) * 2;
        char *grown = realloc(b->text, size);
        if (!grown) return 0;
        b->text = grown;
        b->size = size;
    }
    memcpy(b->text + b->length, s ? s : "", n);
    b->length += n;
    b->text[b->length] = 0;
    return 1;
}

/* The Mono embedding functions, found in the running program. */
typedef void *(*domain_get_fn)(void);
typedef void *(*assembly_open_fn)(void *, const char *);
typedef void *(*assembly_get_image_fn)(void *);
typedef void *(*class_from_name_fn)(void *, const char *, const char *);
typedef void *(*method_from_name_fn)(void *, const char *, int);
typedef void *(*string_new_fn)(void *, const char *);
typedef void *(*runtime_invoke_fn)(void *, void *, void **, void **);
typedef void *(*object_unbox_fn)(void *);

static ULONG hand_to_mail_client(ULONG flags, const char *subject, const char *body,
                                 const char *recipients, const char *files)
{
    domain_get_fn domain_get = (domain_get_fn)dlsym(RTLD_DEFAULT, "mono_domain_get");
    assembly_open_fn assembly_open = (assembly_open_fn)dlsym(RTLD_DEFAULT, "mono_domain_assembly_open");
    assembly_get_image_fn get_image = (assembly_get_image_fn)dlsym(RTLD_DEFAULT, "mono_assembly_get_image");
    class_from_name_fn class_from_name = (class_from_name_fn)dlsym(RTLD_DEFAULT, "mono_class_from_name");
    method_from_name_fn method_from_name = (method_from_name_fn)dlsym(RTLD_DEFAULT, "mono_class_get_method_from_name");
    string_new_fn string_new = (string_new_fn)dlsym(RTLD_DEFAULT, "mono_string_new");
    runtime_invoke_fn runtime_invoke = (runtime_invoke_fn)dlsym(RTLD_DEFAULT, "mono_runtime_invoke");
    object_unbox_fn object_unbox = (object_unbox_fn)dlsym(RTLD_DEFAULT, "mono_object_unbox");
    if (!domain_get || !assembly_open || !get_image || !class_from_name || !method_from_name ||
        !string_new || !runtime_invoke || !object_unbox) {
        fprintf(stderr, "MAPI32: no mail client can be reached (not running in Mono).\n");
        return MAPI_E_FAILURE;
    }

    Dl_info self;
    char client[4096];
    if (!dladdr((void *)hand_to_mail_client, &self) || !self.dli_fname) return MAPI_E_FAILURE;
    char *copy = strdup(self.dli_fname);
    if (!copy) return MAPI_E_INSUFFICIENT_MEMORY;
    snprintf(client, sizeof client, "%s/MailClient.exe", dirname(copy));
    free(copy);

    void *domain = domain_get();
    void *assembly = assembly_open(domain, client);
    void *klass = assembly ? class_from_name(get_image(assembly), "MailClient", "SimpleMapi") : NULL;
    void *method = klass ? method_from_name(klass, "SendMail", 5) : NULL;
    if (!method) {
        fprintf(stderr, "MAPI32: the mail client %s was not found.\n", client);
        return MAPI_E_FAILURE;
    }
    int32_t flag_value = (int32_t)flags;
    void *args[5] = { &flag_value, string_new(domain, subject ? subject : ""),
                      string_new(domain, body ? body : ""), string_new(domain, recipients),
                      string_new(domain, files) };
    void *exception = NULL;
    void *result = runtime_invoke(method, NULL, args, &exception);
    if (exception || !result) return MAPI_E_FAILURE;
    return (ULONG)*(int32_t *)object_unbox(result);
}

/* Recipients go to the mail client as lines "class<TAB>address<TAB>name", files as lines
   "path<TAB>name". */
ULONG MAPISendMail(LHANDLE lhSession, uintptr_t ulUIParam, MapiMessage *lpMessage, ULONG flFlags,
                   ULONG ulReserved)
{
    if (lhSession != 0 && !session_is_open(lhSession)) return MAPI_E_INVALID_SESSION;
    if (!lpMessage) return MAPI_E_INVALID_MESSAGE;
    Buffer recipients = { 0 }, files = { 0 };
    int ok = append(&recipients, "") && append(&files, "");
    char number[16];
    for (ULONG i = 0; ok && i < lpMessage->nRecipCount; i++) {
        MapiRecipDesc *r = &lpMessage->lpRecips[i];
        snprintf(number, sizeof number, "%u\t", r->ulRecipClass);
        ok = append(&recipients, number) && append(&recipients, r->lpszAddress) &&
             append(&recipients, "\t") && append(&recipients, r->lpszName) && append(&recipients, "\n");
    }
    for (ULONG i = 0; ok && i < lpMessage->nFileCount; i++) {
        MapiFileDesc *f = &lpMessage->lpFiles[i];
        ok = append(&files, f->lpszPathName) && append(&files, "\t") &&
             append(&files, f->lpszFileName) && append(&files, "\n");
    }
    ULONG result = ok ? hand_to_mail_client(flFlags, lpMessage->lpszSubject, lpMessage->lpszNoteText,
                                            recipients.text, files.text)
                      : MAPI_E_INSUFFICIENT_MEMORY;
    free(recipients.text);
    free(files.text);
    return result;
}
