using System;

namespace EvvaRia
{
    public class PersonInfoEBS
    {
        public class TipoPersonaEBS
        {
            public string Id;
            public string TipoPersona;
        }

        public class TipoGrupoEBS
        {
            public string Id;
            public string TipoGrupo;
        }

        public class GrupoPersonaEBS
        {
            public string Id;
            public string Name;
            public TipoPersonaEBS TipoPersona;
            public TipoGrupoEBS TipoGrupo;
        }

        public class PersonaEBS
        {
            public string Id;
            public string Name;
            /// <summary>
            /// This stays null until the first AgregaNombre call.
            /// </summary>
            public NombrePersonaEBS[] Nombre;
            /// <summary>
            /// This stays null until the first AgregaCredencial call.
            /// </summary>
            public CredencialPersonaEBS[] Credencial;
            /// <summary>
            /// This is created with the person, so it is never null unless it is reassigned, but
            /// its type and group members start out null.
            /// </summary>
            public GrupoPersonaEBS GrupoPersona = new GrupoPersonaEBS();

            public bool AgregaNombre(NombrePersonaEBS nombre)
            {
                // Any exception during the resize is turned into a false return instead of being
                // thrown.
                try
                {
                    // Verifica los Nombres Actuales, para actualizar su Indice. 
                    if (Nombre == null)
                        Array.Resize(ref Nombre, 1);
                    else
                        Array.Resize(ref Nombre, Nombre.Length + 1);

                    // The stored element is the caller's object itself and may be null.
                    Nombre[Nombre.Length - 1] = nombre;

                    return true;
                }
                catch { return false; }
            }

            public bool AgregaCredencial(CredencialPersonaEBS credencial)
            {
                try
                {
                    // Verifica las Credenciales Actuales, para actualizar su Indice. 
                    if (Credencial == null)
                        Array.Resize(ref Credencial, 1);
                    else
                        Array.Resize(ref Credencial, Credencial.Length + 1);

                    // The stored element is the caller's object itself and may be null.
                    Credencial[Credencial.Length - 1] = credencial;

                    return true;
                }
                catch { return false; }
            }

            public string ConsultaNombre(string tipoNombre)
            {
                // The empty string is returned both when there are no names and when no name has
                // the requested kind, so callers cannot tell the two cases apart.
                string Nom = "";
                if (Nombre == null)
                    return Nom;
                for (int i = 0; i < Nombre.Length; i++)
                {
                    // Null slots are skipped. The kind is compared by exact string equality, which
                    // is case-sensitive.
                    if (Nombre[i] != null && Nombre[i].TipoNombre == tipoNombre)
                    {
                        // Later matches overwrite earlier ones, so when several names share the
                        // kind the last one in the array is returned.
                        Nom = Nombre[i].Nombre;
                    }
                }

                return Nom;
            }
        }

        /// <summary>
        /// PersonaEBS Persona : Informacion basica de la persona
        /// DireccionEBS Direccion : Informacion del Domicilio
        /// NumTelefonoEBS[] Telefonos : Telefonos de contacto
        /// string[] eMail : Correos electronicos
        /// </summary>
        public class ContactoEBS
        {
            public PersonaEBS Persona;
            public DireccionEBS Direccion;
            public NumTelefonoEBS[] NumerosTelefonicos;
            public string[] eMails;
        }

        /// <summary>
        /// Calle : Nombre de la calle
        /// NumExt : Numero exterior
        /// NumInt : Numero interior 
        /// Colonia : Colonia
        /// Referencia : Referencia para llegar
        /// Delegacion o Municipio : Delegacion o Municipio
        /// Estado : Estado de la Rep.
        /// Pais : Pais de proveniencia
        /// CP : Codigo postal (obligatorio si existe direccion)
        /// </summary>
        public class DireccionEBS
        {
            public string Calle;
            public string NumExt;
            public string NumInt;
            public string Colonia;
            public string Referencia;
            public string Localidad;
            public string DelegMunicipo;
            public string Estado;
            public string CP;
            public string Pais;
            public OtroDatoDireccion[] OtrosDatos;

            public class OtroDatoDireccion
            {
                public string Id;
                public string NombreDato;
                public string Dato;
            }
        }

        /// <summary>
        /// TipoNumTelefono Tipo : Tipo de Telefono
        /// String CodigoPais : Codigo del Pais
        /// String Lada : Codigo de larga distancia
        /// String Numero : Numero de telefono
        /// </summary>
        public class NumTelefonoEBS
        {
            public enum TipoNumTelefono
            {
                Local, Celular, Fax, Radio
            }

            public TipoNumTelefono Tipo;
            public string CodigoPais;
            public string Lada;
            public string Numero;
            public string Extencion;
            public string Id;
        }

        public class PuestoEBS
        {
            public string Departamento;
            public string UnidadOperativa;
            public string Empresa;
            public string GrupoEmpresarial;
        }

        public class CredencialPersonaEBS
        {
            public string Id;
            public string NombreCredencial;
            public string Clave;
            public string PersonaId;
        }

        public class NombrePersonaEBS
        {
            public string Id;
            public string TipoNombre;
            public string Nombre;
            public string PersonaId;
        }
    }
}
