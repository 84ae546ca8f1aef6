/* Stand-in for the Windows library user32.dll, which Mono does not have. It holds only the one
 * member that the program calls, SendMessage, for the two edit-control messages that it sends
 * with wParam -1: EM_LINEFROMCHAR gives the zero-based line holding SelectionStart, EM_LINEINDEX
 * the index where that line starts. Through Mono's embedding API it finds the TextBox behind the
 * handle with Control.FromHandle and reads its Text and SelectionStart. part.exe.config maps
 * user32.dll to this library; the build compiles it beside part.exe. */
#include <mono/metadata/class.h>
#include <mono/metadata/image.h>
#include <mono/metadata/object.h>
#include <stdint.h>

#define EM_LINEINDEX 0xBB
#define EM_LINEFROMCHAR 0xC9

static MonoObject *property(MonoObject *obj, const char *name)
{
    MonoProperty *prop = mono_class_get_property_from_name(mono_object_get_class(obj), name);
    return mono_property_get_value(prop, obj, NULL, NULL);
}

int SendMessage(intptr_t hWnd, int Msg, int wParam, int lParam)
{
    if (wParam != -1 || (Msg != EM_LINEFROMCHAR && Msg != EM_LINEINDEX))
        return 0;
    MonoClass *control = mono_class_from_name(mono_image_loaded("System.Windows.Forms"), "System.Windows.Forms", "Control");
    void *args[] = { &hWnd };
    MonoObject *box = mono_runtime_invoke(mono_class_get_method_from_name(control, "FromHandle", 1), NULL, args, NULL);
    if (box == NULL)
        return 0;
    MonoString *text = (MonoString *)property(box, "Text");
    int start = *(int *)mono_object_unbox(property(box, "SelectionStart"));
    mono_unichar2 *chars = mono_string_chars(text);
    int line = 0, lineStart = 0;
    for (int i = 0; i < start && i < mono_string_length(text); i++)
        if (chars[i] == '\n') {
            line++;
            lineStart = i + 1;
        }
    return Msg == EM_LINEFROMCHAR ? line : lineStart;
}
