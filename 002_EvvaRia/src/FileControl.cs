using System;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace EvvaRia
{
    /// <summary>
    /// Lectura y escritura de archivos de texto y nombres de archivo.
    /// </summary>
    public class FileControl
    {
        /// <summary>
        /// Regresa el texto sin el salto de línea final ni espacios externos, o "" si no se puede leer.
        /// </summary>
        public string AbrirFileTxt(string ruta, Encoding codificacion, bool mostrarErrores)
        {
            try
            {
                return File.Exists(ruta) ? File.ReadAllText(ruta, codificacion).TrimEnd('\r', '\n').Trim(' ') : "";
            }
            catch (Exception ex)
            {
                if (mostrarErrores)
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return "";
            }
        }

        /// <summary>
        /// Con añadirLinea el texto se agrega en una línea nueva al final; sin él reemplaza el archivo.
        /// </summary>
        public bool CreaArchivo(string ruta, string texto, bool añadirLinea, bool mostrarErrores)
        {
            try
            {
                string anterior = añadirLinea ? AbrirFileTxt(ruta, Encoding.UTF8, mostrarErrores) : "";
                File.WriteAllText(ruta, anterior == "" ? texto : anterior + "\r\n" + texto);
                return true;
            }
            catch (Exception ex)
            {
                if (mostrarErrores)
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
        }

        public string[] ListArchivos(string carpeta, string extension)
        {
            return Directory.GetFiles(carpeta, "*" + extension);
        }

        /// <summary>
        /// "C:\a\b.tar.gz" da "b", o "b.tar.gz" con extensión; un nombre sin punto da "".
        /// </summary>
        public string FileName(string ruta, bool conExtension)
        {
            string nombre = ruta.Substring(ruta.LastIndexOfAny(new[] { '\\', '/' }) + 1);
            int punto = nombre.IndexOf('.');
            if (punto < 0)
                return "";
            return conExtension ? nombre : nombre.Substring(0, punto);
        }
    }
}
