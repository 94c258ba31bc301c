/*
 * Asks the ODBC driver manager which SQL Server instances it can browse. It starts
 * SQLBrowseConnect with a driver-only connection string and parses the list the driver returns.
 * GetList allocates an environment handle, sets ODBC 3 behaviour, allocates a connection handle
 * and then browses. The finally block frees the connection handle before the environment handle
 * whatever the outcome.
 */
namespace WaterCost.Win {
    /// <summary>
    /// 列出系統上所有SQL Server，列出名稱
    /// </summary>
    public sealed class SqlServerList {
        const short SQL_HANDLE_ENV = 1;
        const short SQL_HANDLE_DBC = 2;
        const short SQL_ATTR_ODBC_VERSION = 200;
        const short SQL_OV_ODBC3 = 3;
        const short SQL_SUCCESS = 0;
        const short SQL_NEED_DATA = 99;
        const short MAX_RESULT_SIZE = 1024;
        const string SQL_DRIVER_STR = "DRIVER=SQL SERVER";

        [System.Runtime.InteropServices.DllImport("odbc32.dll", EntryPoint = "SQLAllocHandle")]
        private static extern short SQLAllocHandle(short handleType, System.IntPtr inputHandle, ref System.IntPtr outputHandle);
        [System.Runtime.InteropServices.DllImport("odbc32.dll", EntryPoint = "SQLSetEnvAttr")]
        private static extern short SQLSetEnvAttr(System.IntPtr environmentHandle, int attribute, System.IntPtr value, int stringLength);
        [System.Runtime.InteropServices.DllImport("odbc32.dll", EntryPoint = "SQLFreeHandle")]
        private static extern short SQLFreeHandle(short handleType, System.IntPtr handle);
        [System.Runtime.InteropServices.DllImport("odbc32.dll", EntryPoint = "SQLBrowseConnect")]
        private static extern short SQLBrowseConnect(System.IntPtr connectionHandle, System.Text.StringBuilder InConnectionString, short cbConnectionStringIn, System.Text.StringBuilder OutConnectionString, short cbConnectionStringOut, ref short cbConnectionStringOutTotal);

        private SqlServerList() {
        }
        /// <summary>
        /// 列出系統上所有SQL Server，列出名稱 
        /// </summary>
        /// <returns>SQL Server名稱</returns>
        public static string[] GetList() {
            System.IntPtr environmentHandle;
            System.IntPtr connectionHandle;
            System.Text.StringBuilder inConnection;
            short inLength;
            short outLength;
            System.Text.StringBuilder outConnection;
            string[] servers = null;
            string serverText = string.Empty;

            environmentHandle = System.IntPtr.Zero;
            connectionHandle = System.IntPtr.Zero;

            inConnection = new System.Text.StringBuilder(c.AAyrgOPWg.AGndvYpds("RABSAEkAVgBFAFIAPQBTAFEATAAgAFMARQBSAFYARQBSAA=="));
            outConnection = new System.Text.StringBuilder(1024);

            inLength = (short)inConnection.Length;
            outLength = 0;

            try {
                // Each call runs only if the previous one returned SQL_SUCCESS (0). The browse
                // must return SQL_NEED_DATA (99), which means the driver replied with the
                // attributes it still needs. Any other result skips parsing and leaves serverText
                // empty, so GetList returns null.
                if ((SQLAllocHandle(1, System.IntPtr.Zero, ref environmentHandle) == 0) && ((SQLSetEnvAttr(environmentHandle, 200, (System.IntPtr)3, 0) == 0) && ((SQLAllocHandle(2, environmentHandle, ref connectionHandle) == 0) && (SQLBrowseConnect(connectionHandle, inConnection, inLength, outConnection, 1024, ref outLength) == 99)))) {
                    // outLength reports the full length the driver needed. When that exceeds the
                    // 1024-character buffer, the builder is enlarged and the browse is repeated
                    // with that size. A result other than 99 then throws, and the catch turns the
                    // throw into an empty result.
                    if ((short)1024 < outLength) {
                        outConnection.Capacity = outLength;
                        if ((short)99 != SQLBrowseConnect(connectionHandle, inConnection, inLength, outConnection, outLength, ref outLength)) {
                            throw new System.ApplicationException(c.AAyrgOPWg.AGndvYpds("4GXVbEJs1lNwZW5jk14XUmiI"));
                        }
                    }

                    serverText = outConnection.ToString();
                    int length;
                    // Takes the text between the first opening marker and the first closing
                    // marker. For an opening marker at index 10 and a closing marker at 20, start
                    // is 11 and length is 9. A missing opening marker makes IndexOf return -1, so
                    // start is 0 and the test below produces an empty string.
                    int start = (int)(serverText.IndexOf(c.AAyrgOPWg.AGndvYpds("ewA=")) + 1);
                    {
                        var withBlock = serverText.IndexOf(c.AAyrgOPWg.AGndvYpds("fQA="));
                        length = (int)(withBlock - start);
                    }
                    if (((long)start > 0) & ((long)length > 0)) {
                        serverText = serverText.Substring(start, length);
                    } else {
                        serverText = string.Empty;
                    }
                }

            } catch (System.Exception) {
                serverText = string.Empty;
            } finally {
                if (!connectionHandle.Equals(System.IntPtr.Zero)) {
                    SQLFreeHandle(SQL_HANDLE_DBC, connectionHandle);
                }
                if (!environmentHandle.Equals(System.IntPtr.Zero)) {
                    SQLFreeHandle(SQL_HANDLE_ENV, environmentHandle);
                }
                // Splitting happens in the finally block, so the success path and the exception
                // path both end with servers null when no text was found.
                if (serverText.Length > 0) {
                    servers = serverText.Split(c.AAyrgOPWg.AGndvYpds("LAA=").ToCharArray());
                }
            }

            return servers;
        }
    }
}
