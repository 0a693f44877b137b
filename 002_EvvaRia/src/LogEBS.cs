/*
 * Appends one line per call to a log file chosen by the day, the entry type and the hour, and only
 * while LogEnable is true. LogInicio joins its seven arguments with " ; " and writes them as an
 * INFO entry through Log.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace EvvaRia
{
    /// <summary>
    /// Bitácora en &lt;inicio&gt;\&lt;NombreFileLog&gt;_Log\&lt;yymmdd&gt;\&lt;NombreFileLog&gt;_&lt;tipo&gt;&lt;hora&gt;.log;
    /// solo escribe cuando LogEnable está activo.
    /// </summary>
    public class LogEBS
    {
        /// <summary>
        /// Defaults to the product name. It is used both as the log folder prefix and as the file
        /// name prefix.
        /// </summary>
        public string NombreFileLog = Application.ProductName;
        public bool LogEnable = false;

        public void LogInicio(string version, string fecha, string autor, string empresa, string desarrollo, string revision, string aprobacion)
        {
            Log("Versión " + version + " ; " + fecha + " ; " + autor + " ; " + empresa + " ; " + desarrollo + " ; " + revision + " ; " + aprobacion, "INFO");
        }

        public bool Log(string textoLog, string tipoLog)
        {
            if (!LogEnable)
                return false;
            try
            {
                // The folder is created on demand. Example: prefix P, type ERROR, hour 14 gives
                // <startup>\P_Log\<yyMMdd>\P_ERROR14.log. Each type gets one file per hour, and
                // the hour has no leading zero.
                string carpeta = Path.Combine(Application.StartupPath, NombreFileLog + "_Log", DateTime.Today.ToString("yyMMdd"));
                Directory.CreateDirectory(carpeta);
                File.AppendAllText(Path.Combine(carpeta, NombreFileLog + "_" + tipoLog + DateTime.Now.Hour + ".log"),
                    tipoLog + ": " + textoLog + " ; " + DateTime.Today.ToShortDateString() + " ; " + DateTime.Now.ToString("HH:mm:ss") + "\r\n");
                return true;
            }
            catch
            {
                // Any I/O failure is swallowed and reported only by the false result.
                return false;
            }
        }
    }
}
