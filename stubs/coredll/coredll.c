/* Stand-in for the device's coredll.dll, with KernelIoControl only. It resets nothing: it writes one
   line naming the control code it was sent, on standard output and, when COREDLL_LOG names a file,
   appended to that file; then it answers that the call succeeded. */
#include <stdio.h>
#include <stdlib.h>

int KernelIoControl(unsigned int code, void *in_buf, unsigned int in_size, void *out_buf,
                    unsigned int out_size, unsigned int *bytes_returned)
{
    const char *log = getenv("COREDLL_LOG");
    FILE *file;

    printf("coredll: KernelIoControl 0x%X\n", code);
    fflush(stdout);
    if (log != NULL && (file = fopen(log, "a")) != NULL) {
        fprintf(file, "coredll: KernelIoControl 0x%X\n", code);
        fclose(file);
    }
    if (bytes_returned != NULL)
        *bytes_returned = 0;
    return 1;
}
