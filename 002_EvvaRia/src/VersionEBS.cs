/*
 * Compares a published version number with the running one. When the published one is newer, it
 * downloads an update package, starts an updater executable and ends the process.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Windows.Forms;

namespace EvvaRia
{
    /// <summary>
    /// Busca en &lt;url&gt;/version.txt una versión publicada; si es más nueva que la que corre, baja
    /// &lt;url&gt;/ua&lt;appid&gt;.zip a la carpeta de inicio, arranca el actualizador con "actualiza|&lt;appId&gt;" y termina.
    /// </summary>
    public class VersionEBS
    {
        public string Version = "";
        public string AppId = "";

        /// <summary>
        /// Must be called before ActualizaSistema. With Version still "", parsing fails and no
        /// update happens.
        /// </summary>
        public void VersionApp(string version, string appId)
        {
            Version = version;
            AppId = appId;
        }

        public bool ActualizaSistema(string url, string appId, string actualizador, bool mostrarErrores)
        {
            Version publicada, actual;
            // Text that does not parse as a version returns false without any message. The
            // comparison is field by field and numeric, so 1.2.10 is newer than 1.2.9.
            if (!System.Version.TryParse(new HttpPageCodeEBS().Code(url + "/version.txt").Trim(), out publicada)
                || !System.Version.TryParse(Version, out actual) || publicada <= actual)
                return false;

            // The app id is lower-cased only in the package file name. The updater argument keeps
            // the caller's casing.
            string paquete = "ua" + appId.ToLower() + ".zip";
            try
            {
                new WebClient().DownloadFile(url + "/" + paquete, Path.Combine(Application.StartupPath, paquete));
                Process.Start(new ProcessStartInfo(Path.Combine(Application.StartupPath, actualizador + ".exe"), "actualiza|" + appId) { UseShellExecute = false });
            }
            catch (Exception ex)
            {
                if (mostrarErrores)
                    MessageBox.Show(ex.Message, "Actualización", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            // Exit ends the process, so the following return is never reached. A caller therefore
            // sees either false or no return at all.
            Environment.Exit(0);
            return true;
        }
    }
}
