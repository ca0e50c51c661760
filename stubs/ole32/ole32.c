/* Stand-in for the one call the add-in makes into Windows' ole32.dll: CoRegisterMessageFilter,
   which OleMessageFilter.Register and Revoke use. There is no COM message loop here, so the
   filter is accepted and no earlier filter is handed back. Built as libOle32.so, the name Mono
   looks for when a DllImport names "Ole32.dll". */
int CoRegisterMessageFilter(void *newFilter, void **oldFilter)
{
    if (oldFilter)
        *oldFilter = 0;
    return 0; /* S_OK */
}
