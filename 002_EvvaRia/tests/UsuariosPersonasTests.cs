/*
 * Exercises EvvaRia's user, permission and person classes, each test over a fresh data folder from
 * Ayuda.CarpetaNueva with the templates in Ayuda.Plantillas. The tests make changes through
 * AccesoEBS, PersonsEBS or FORM_Login. Where persistence matters, they then build a second
 * instance over the same folder, so the assertions see what was written to the folder and not what
 * the first object holds in memory.
 */
using System.IO;
using System.Linq;
using EvvaRia;
using Xunit;

public class UsuariosPersonasTests
{
    [Fact]
    public void AccesoEBS_CreaUsuariosValidaYCambiaContraseña()
    {
        string data = Ayuda.CarpetaNueva();
        AccesoEBS acceso = new AccesoEBS("Core", "Admin", data, Ayuda.Plantillas);

        // The constructor alone creates UV.ebsdb and seeds the Admin account with password
        // Admin2014, before any user is added.
        Assert.True(File.Exists(Path.Combine(data, "UV.ebsdb")));
        Assert.Equal("Admin", acceso.Login("Admin", "Admin2014").UserName);
        // A wrong password and an unknown user both give null from Login rather than an exception.
        Assert.Null(acceso.Login("Admin", "otra"));
        Assert.Null(acceso.Login("nadie", "Admin2014"));

        Assert.True(acceso.NuevoUsuario("ana", "clave1", "ana@correo.mx", null, null, null));
        Assert.True(acceso.ValidaUsuario("ana", "clave1"));
        Assert.True(acceso.CambiaContraseña("ana", "clave2"));
        // CambiaContraseña reports false for a user that does not exist instead of throwing.
        Assert.False(acceso.CambiaContraseña("nadie", "x"));

        AccesoEBS otra = new AccesoEBS("Core", "Admin", data, Ayuda.Plantillas);
        // The reloaded list keeps the seeded Admin first and the added user after it, and only the
        // changed password validates.
        Assert.Equal(new[] { "Admin", "ana" }, otra.Users.Select(u => u.UserName));
        Assert.True(otra.ValidaUsuario("ana", "clave2"));
        Assert.False(otra.ValidaUsuario("ana", "clave1"));
        Assert.Equal("ana@correo.mx", otra.Login("ana", "clave2").Email);
    }

    [Fact]
    public void AccesoEBS_ElLoginDeAdminRegistraSuRol()
    {
        AccesoEBS acceso = new AccesoEBS("Core", "Admin", Ayuda.CarpetaNueva(), Ayuda.Plantillas);
        // Before any login the application Core has no id yet, which reads as 0.
        Assert.Equal(0, acceso.ApplicationId("Core"));

        // Logging in as Admin is what registers the application, its Administrador permission set
        // and the matching role.
        acceso.Login("Admin", "Admin2014");

        int permisos = acceso.PermisosId(acceso.ApplicationId("Core"), "Administrador");
        Assert.NotEqual(0, permisos);
        Assert.NotEqual(0, acceso.RolId(permisos, "Administrador"));
        // Logging in again must not register the role a second time, so ROL_EBS still holds
        // exactly one row.
        acceso.Login("Admin", "Admin2014");
        Assert.Equal(1, new AccessControl().Access_CountRegistros(acceso.ConUserDB, "ROL_EBS"));
    }

    [Fact]
    public void PermisosEBS_ConsultaSoloLosPermisosAgregados()
    {
        AccesoEBS.PermisosEBS permisos = new AccesoEBS.PermisosEBS();
        permisos.AgregarPermiso("1", "Core", "Core", "Ventas", "Caja", "BOTON_Cobrar", "Enabled", "Click", "Permitir");
        Assert.True(permisos.ConsultaPermiso("1", "Core", "Core", "Ventas", "Caja", "BOTON_Cobrar", "Enabled", "Click", "Permitir"));
        // A lookup matches on all nine fields, so an entry that differs only in the last one,
        // Negar instead of Permitir, is not found.
        Assert.False(permisos.ConsultaPermiso("1", "Core", "Core", "Ventas", "Caja", "BOTON_Cobrar", "Enabled", "Click", "Negar"));
    }

    [Fact]
    public void FORM_Login_IniciarSesionEntregaElUsuario()
    {
        using (FORM_Login login = new FORM_Login("Core", Ayuda.CarpetaNueva(), Ayuda.Plantillas))
        {
            // PerformClick only raises Click on a control that can be selected, which needs the
            // form to be shown.
            login.Show();
            login.TEXTBOX_Usuario.Text = "Admin";
            login.TEXTBOX_Contraseña.Text = "Admin2014";
            login.BOTON_IniciarSesion.PerformClick();

            Assert.Equal("Admin", login.UsuarioPublico.UserName);
            // A successful sign-in hides the form and leaves the signed-in user in UsuarioPublico
            // for the caller.
            Assert.False(login.Visible);
        }
    }

    [Fact]
    public void PersonsEBS_SiembraCatalogosYGuardaPersonas()
    {
        string data = Ayuda.CarpetaNueva();
        PersonsEBS personas = new PersonsEBS("Core", "Admin", data, Ayuda.Plantillas);

        // A new PersonsEBS seeds the person types, the group types and one public group per group
        // type, in this order.
        Assert.Equal(new[] { "FISICA", "MORAL" }, personas.PersonsType.Select(t => t.TipoPersona));
        Assert.Equal(new[] { "CLIENTE", "PROVEEDOR" }, personas.GroupType.Select(t => t.TipoGrupo));
        Assert.Equal(new[] { "CLIENTE PUBLICO EN GENERAL", "PROVEEDOR PUBLICO EN GENERAL" }, personas.GroupsPersons.Select(g => g.Name));

        // A group is looked up by its name together with the ids of its person type and group
        // type.
        string grupo = personas.GrupoPersonaId("CLIENTE PUBLICO EN GENERAL", personas.TipoPersonaId("FISICA"), personas.TipoGrupoId("CLIENTE"));
        Assert.True(personas.NuevaPersona("Juan Pérez", grupo,
            new[] { personas.GeneraNombre("PILA", "Juan", null), personas.GeneraNombre("APELLIDO", "Pérez", null) },
            new[] { personas.GeneraCredencial("RFC", "PEJU800101", null) }));

        // A separate PersonsEBS reads the person back with its names and credential, and with the
        // group resolved down to its type names.
        PersonInfoEBS.PersonaEBS persona = new PersonsEBS("Core", "Admin", data, Ayuda.Plantillas).ConsultaPersona(personas.PersonaId("Juan Pérez", grupo));
        Assert.Equal("Pérez", persona.ConsultaNombre("APELLIDO"));
        Assert.Equal("PEJU800101", persona.Credencial.Single().Clave);
        Assert.Equal("CLIENTE", persona.GrupoPersona.TipoGrupo.TipoGrupo);
        Assert.Equal("FISICA", persona.GrupoPersona.TipoPersona.TipoPersona);
        // An id that matches no person gives null.
        Assert.Null(personas.ConsultaPersona("999"));

        // Credentials may be null, and the new person is the last one in Persons, with only the
        // one name given.
        Assert.True(personas.NuevaPersona("Ana López", grupo, new[] { personas.GeneraNombre("PILA", "Ana", null) }, null));
        Assert.Equal(new[] { "Ana" }, personas.Persons.Last().Nombre.Select(n => n.Nombre));
    }
}
