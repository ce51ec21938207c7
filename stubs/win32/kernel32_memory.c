/* Stand-in for kernel32's RtlMoveMemory (the CopyMemory declarations of 017 MemoryManagement VarPtr.vb):
 * copies length bytes from source to destination, the two ranges may overlap (memmove), as on Windows. */
#include <string.h>

void RtlMoveMemory(void *destination, const void *source, int length)
{
    if (length > 0)
        memmove(destination, source, (size_t)length);
}
