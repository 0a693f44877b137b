/*
 * Holds a nested Producto type with five private string fields describing one product.
 */
using System.Windows.Forms;

namespace EvvaRia
{
    class ProductInfoEBS
    {

        public class Producto
        {
            string Id;
            string ArticuloId;
            string CodigoBarra;
            string Nombre;
            string Descripcion;
        }
    }
}
