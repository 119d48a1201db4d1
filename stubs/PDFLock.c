/* Stand-in for PDFLock.dll, which cannot be had here: the one function Module1 declares,
   handed on to libqpdf. Each string arrives from the Declare as a pointer to an ANSI BSTR. */
#include <qpdf/qpdf-c.h>
#include <stdio.h>
#include <string.h>

int SetPDFlocked(char **FileName, char **mp, char **up, char **enc, int print, int copy, int change,
                 int fill, int comm, int cont, int doca, int prlow)
{
    char tmp[4096];
    int r2 = !strcmp(*enc, "40"), ok;
    qpdf_data q;
    if (!r2 && strcmp(*enc, "128"))
        return 0;
    snprintf(tmp, sizeof tmp, "%s.lock", *FileName);
    q = qpdf_init();
    ok = !(qpdf_read(q, *FileName, NULL) & QPDF_ERRORS) && !(qpdf_init_write(q, tmp) & QPDF_ERRORS);
    if (ok) {
        if (r2)
            qpdf_set_r2_encryption_parameters_insecure(q, *up, *mp, print, change, copy, comm);
        else
            qpdf_set_r3_encryption_parameters_insecure(q, *up, *mp, cont, copy, doca, comm, fill, change,
                                                       !print ? qpdf_r3p_none : prlow ? qpdf_r3p_low : qpdf_r3p_full);
        ok = !(qpdf_write(q) & QPDF_ERRORS) && !rename(tmp, *FileName);
    }
    qpdf_cleanup(&q);
    if (!ok)
        remove(tmp);
    return ok;
}
